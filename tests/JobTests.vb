''' <summary>
''' The first test saves a three-row workbook beside the binaries and runs the program from the temp
''' directory. It then expects the working directory to be restored, column C to read 0A, 1A and 2A
''' below its header, and row five to be blank. The second test expects Main.xaml to map to a Main
''' activity and Other.xaml to none.
''' </summary>
Public Class JobTests
	<Fact>
	Sub MainLabelsColumnCOfEachDataRow()
		Dim path = IO.Path.Combine(AppContext.BaseDirectory, "TestingData.xlsx")
		Using book As New ClosedXML.Excel.XLWorkbook()
			book.AddWorksheet("Sheet1").Cell("A1").InsertData({({"Name", "City", "Label"}), ({"a", "x"}), ({"b", "y"}), ({"c", "z"})})
			book.SaveAs(path)
		End Using
		Environment.CurrentDirectory = IO.Path.GetTempPath()
		Dim elsewhere = Environment.CurrentDirectory
		__Forum_ADDindex.Main__.Program.Main()
		Assert.Equal(elsewhere, Environment.CurrentDirectory)
		Using book As New ClosedXML.Excel.XLWorkbook(path)
			Assert.Equal({"Label", "0A", "1A", "2A", ""}, Enumerable.Range(1, 5).Select(Function(row) book.Worksheet("Sheet1").Cell(row, 3).GetString()))
		End Using
	End Sub

	<Fact>
	Sub MapFilePathToActivityHandsOutMainXamlOnly()
		Assert.IsType(Of Forum_ADDindex.Main)(MapFilePathToActivity("Main.xaml"))
		Assert.Null(MapFilePathToActivity("Other.xaml"))
	End Sub
End Class
