''' <summary>
''' Runs the Main.xaml workflow synchronously, optionally from the application's base directory, and
''' restores the caller's current directory afterwards, even when the workflow throws.
''' </summary>
Public Module Program
	Sub Main()
		Dim previous = Environment.CurrentDirectory
		If EnableCurrentDirectoryWrapper Then Environment.CurrentDirectory = AppContext.BaseDirectory
		Try
			WorkflowInvoker.Invoke(MapFilePathToActivity_93063903935340c8aab522ec692cb083.MapFilePathToActivity("Main.xaml"))
		Finally
			Environment.CurrentDirectory = previous
		End Try
	End Sub
End Module
