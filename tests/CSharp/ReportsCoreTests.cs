using System;
using System.IO;
using System.Linq;
using Xunit;
using ZaldaTix.Reports;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// The chart tables of ZaldaTix.Reports (020) as the text reports write them.
    /// </summary>
    public class ReportsCoreTests
    {
        [Fact]
        public void ShortColumnLeavesItsCellsEmptyInTheTextTable()
        {
            // A location column and two profiles, the first one shorter than the others.
            var table = new ChartTable();
            var table2 = new ChartTable2();
            foreach (var title in new[] { "Location", "A", "B" })
            {
                table.Titles.Add(title);
                table2.Titles.Add(title);
            }
            foreach (var column in new[] { new[] { 0, 1, 2 }, new[] { 10 }, new[] { 20, 21, 22 } })
            {
                table.Values.Add(column);
                table2.Values.Add(column);
            }
            var text = new StringWriter();
            var text2 = new StringWriter();

            table.ToTextWriter(text);
            table2.ToTextWriter(text2);

            string expected = string.Join(Environment.NewLine, "Location\tA\tB", "0\t10\t20", "1\t\t21", "2\t\t22", "");
            Assert.Equal(expected, text.ToString());
            Assert.Equal(expected, text2.ToString());
        }

        [Fact]
        public void ColumnsOfOtherLengthsAreWrittenWholeToTheExcelSheet()
        {
            // A location column shorter than the last profile, a profile shorter than both, and the third row left out.
            var table = new ChartTable();
            foreach (var title in new[] { "Location", "A", "B" })
                table.Titles.Add(title);
            foreach (var column in new[] { new[] { 0, 1 }, new[] { 10 }, new[] { 20, 21, 22, 23 } })
                table.Values.Add(column);
            table.LeaveOutStatus = new[] { 0, 0, 1, 0 };
            using (var package = new OfficeOpenXml.ExcelPackage())
            {
                var sheet = package.Workbook.Worksheets.Add("Profile");

                ExcelHelpers.ChartTableToExcel2(table, sheet);

                Assert.Equal(new object[] { 0, 10, 20, 1, null, 21, null, null, 23 }, Enumerable.Range(2, 3).SelectMany(row => Enumerable.Range(1, 3).Select(column => sheet.Cells[row, column].Value)));
            }
        }
    }
}
