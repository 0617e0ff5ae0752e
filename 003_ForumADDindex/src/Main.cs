/*
 * Reads Sheet1 of a workbook into a table, then writes a label into column C of that sheet for
 * each table row. The read fills the workflow variable DT_Input. The loop reads DT_Input and
 * publishes each row's zero-based position to CurrentIndex, which the cell write uses, so the read
 * must run before the loop.
 */
using System;
using System.Activities;
using System.Activities.Statements;
using System.ComponentModel;
using System.Data;
using Microsoft.VisualBasic.Activities;
using UiPath.Core.Activities;
using UiPath.Excel.Activities;

namespace Forum_ADDindex
{
    [Browsable(true)]
    [Category("Forum_ADDindex")]
    public class Main : Activity
    {
        public Main()
        {
            // The runtime calls this delegate to get the activity tree when it prepares the
            // workflow.
            Implementation = GetImplementation;
        }

        private Activity GetImplementation()
        {
            // The VB expressions below find these variables by these string names, so renaming one
            // means editing the matching expression text.
            Variable<DataTable> DT_Input = new Variable<DataTable>("DT_Input");
            Variable<int> CurrentIndex = new Variable<int>("CurrentIndex");
            DelegateInArgument<DataRow> CurrentRow = new DelegateInArgument<DataRow>("CurrentRow");

            ReadRange readRange = new ReadRange
            {
                DisplayName = "Read Range Workbook",
                WorkbookPath = new InArgument<string>("TestingData.xlsx"),
                SheetName = new InArgument<string>("Sheet1"),
                Range = null,
                AddHeaders = true,
                PreserveFormat = false,
                DataTable = new OutArgument<DataTable>(new VisualBasicReference<DataTable>("DT_Input"))
            };

            WriteCell writeCell = new WriteCell
            {
                DisplayName = "Write Cell Workbook",
                WorkbookPath = new InArgument<string>("TestingData.xlsx"),
                SheetName = new InArgument<string>("Sheet1"),
                Cell = new InArgument<string>(new VisualBasicValue<string>("\"C\"+(CurrentIndex+2).ToString")),
                Text = new InArgument<string>(new VisualBasicValue<string>("CurrentIndex.ToString+\"A\""))
            };

            ForEachRow forEachRow = new ForEachRow
            {
                DisplayName = "For Each Row in Data Table",
                DataTable = new InArgument<DataTable>(new VisualBasicValue<DataTable>("DT_Input")),
                CurrentIndex = new OutArgument<int>(new VisualBasicReference<int>("CurrentIndex")),
                ColumnNames = null,
                ColumnCount = 9,
                Body = new ActivityAction<DataRow>
                {
                    Argument = CurrentRow,
                    Handler = new Sequence
                    {
                        DisplayName = "Body",
                        Activities = { writeCell }
                    }
                }
            };

            return new Sequence
            {
                DisplayName = "Main Sequence",
                Variables = { DT_Input, CurrentIndex },
                Activities = { readRange, forEachRow }
            };
        }
    }
}
