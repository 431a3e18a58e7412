using System;
using System.IO;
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
    }
}
