// Stand-in for Workflow Foundation, its Visual Basic expressions and the workbook activities.
using System.Activities;
using System.Data;
using System.Reflection;
using ClosedXML.Excel;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.VisualBasic;
using Microsoft.VisualBasic.Activities;
using Scope = System.Collections.Generic.Dictionary<string, System.Activities.LocationReference>;

namespace System.Activities
{
    public abstract class Activity
    {
        public string DisplayName;
        public Func<Activity> Implementation;
        internal virtual void Run(Scope scope) => Implementation().Run(scope);
    }

    public class LocationReference(string name, Type type)
    {
        internal readonly string Name = name, Declaration = $"[{name}] As {type.FullName}";
        internal object Value;
    }

    public class Variable<T>(string name) : LocationReference(name, typeof(T));

    public class DelegateInArgument<T>(string name) : LocationReference(name, typeof(T));

    public class InArgument<T>
    {
        internal readonly Func<Scope, T> Get;
        public InArgument(T value) => Get = _ => value;
        public InArgument(VisualBasicValue<T> value) => Get = value.Evaluate;
    }

    public class OutArgument<T>(VisualBasicReference<T> reference)
    {
        internal void Set(Scope scope, T value) => scope[reference.Expression].Value = value;
    }

    public class ActivityAction<T>
    {
        public DelegateInArgument<T> Argument;
        public Activity Handler;
        internal void Invoke(Scope scope, T value)
        {
            Argument.Value = value;
            Handler.Run(new(scope) { [Argument.Name] = Argument });
        }
    }

    public static class WorkflowInvoker
    {
        public static void Invoke(Activity workflow) => workflow.Run(new());
    }
}

namespace System.Activities.Statements
{
    public class Sequence : Activity
    {
        public readonly List<LocationReference> Variables = new();
        public readonly List<Activity> Activities = new();
        internal override void Run(Scope scope)
        {
            // Variables are written into the caller's dictionary, so they stay visible after the
            // sequence ends, unlike Workflow Foundation, which scopes them to the sequence's child
            // activities only.
            Variables.ForEach(variable => scope[variable.Name] = variable);
            Activities.ForEach(activity => activity.Run(scope));
        }
    }
}

namespace Microsoft.VisualBasic.Activities
{
    public record VisualBasicReference<T>(string Expression);

    public class VisualBasicValue<T>(string expression)
    {
        MethodInfo evaluate;

        internal T Evaluate(Scope scope) => (T)(evaluate ??= Compile(scope)).Invoke(null, scope.Values.Select(v => v.Value).ToArray());

        MethodInfo Compile(Scope scope)
        {
            var source = $"Module Expression\nFunction Evaluate({string.Join(",", scope.Values.Select(v => v.Declaration))}) As "
                + $"{typeof(T).FullName}\nReturn {expression}\nEnd Function\nEnd Module";
            using var stream = new MemoryStream();
            var result = VisualBasicCompilation.Create("Expression", [VisualBasicSyntaxTree.ParseText(source)],
                ((string)AppContext.GetData("TRUSTED_PLATFORM_ASSEMBLIES")).Split(Path.PathSeparator)
                .Select(path => MetadataReference.CreateFromFile(path)), new(OutputKind.DynamicallyLinkedLibrary)).Emit(stream);
            return result.Success ? Assembly.Load(stream.ToArray()).GetType("Expression").GetMethod("Evaluate")
                : throw new InvalidOperationException(string.Join("\n", result.Diagnostics));
        }
    }
}

namespace UiPath.Core.Activities
{
    public class ForEachRow : Activity
    {
        public InArgument<DataTable> DataTable;
        public OutArgument<int> CurrentIndex;
        public string[] ColumnNames;
        public int ColumnCount;
        public ActivityAction<DataRow> Body;
        internal override void Run(Scope scope)
        {
            var index = 0;
            foreach (DataRow row in DataTable.Get(scope).Rows)
            {
                CurrentIndex.Set(scope, index++);
                Body.Invoke(scope, row);
            }
        }
    }
}

namespace UiPath.Excel.Activities
{
    public abstract class WorkbookActivity : Activity
    {
        public InArgument<string> WorkbookPath, SheetName;
    }

    public class ReadRange : WorkbookActivity
    {
        public InArgument<string> Range;
        public bool AddHeaders, PreserveFormat;
        public OutArgument<DataTable> DataTable;
        internal override void Run(Scope scope)
        {
            using var workbook = new XLWorkbook(WorkbookPath.Get(scope));
            // This stub ignores Range and PreserveFormat and always reads the sheet's whole used
            // range, unlike UiPath, which reads only the given range when one is set.
            var rows = workbook.Worksheet(SheetName.Get(scope)).RangeUsed().Rows()
                .Select(row => row.Cells().Select(cell => cell.GetString()).ToArray()).ToList();
            var table = new DataTable();
            foreach (var name in rows[0]) table.Columns.Add(AddHeaders ? name : null);
            foreach (var row in rows.Skip(AddHeaders ? 1 : 0)) table.Rows.Add(row);
            DataTable.Set(scope, table);
        }
    }

    public class WriteCell : WorkbookActivity
    {
        public InArgument<string> Cell, Text;
        internal override void Run(Scope scope)
        {
            using var workbook = new XLWorkbook(WorkbookPath.Get(scope));
            workbook.Worksheet(SheetName.Get(scope)).Cell(Cell.Get(scope)).Value = Text.Get(scope);
            workbook.Save();
        }
    }
}
