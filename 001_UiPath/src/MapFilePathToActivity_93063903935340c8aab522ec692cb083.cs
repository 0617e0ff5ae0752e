/*
 * Returns a newly created activity for the relative path "Main.xaml", and null for any other path,
 * including null.
 */
using System.Activities;

namespace UiPath
{
    public static class MapFilePathToActivity_93063903935340c8aab522ec692cb083
    {
        public static Activity MapFilePathToActivity(string relativePath)
        {
            if (relativePath == "Main.xaml")
            {
                // Activator.CreateInstance loads the type by assembly and type name and returns an
                // ObjectHandle, which Unwrap turns into the object before the cast.
                return (Activity)System.Activator.CreateInstance("Forum_ADDindex_Main", "Forum_ADDindex.Main").Unwrap();
            }

            return null;
        }
    }
}
