using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using LORDATIX.Reports.PDF;
using LORDATIX.UI.Win;
using PdfSharp.Pdf.IO;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Charts, grids and PDF reports of LORDATIX.UI.Win (016) and LORDATIX.Reports.PDF (036), drawn
    /// through the stand-in for the ComponentOne controls.
    /// </summary>
    public class C1AndPdfTests
    {
        private static DataTable MakeTable(int rows)
        {
            var table = new DataTable();
            table.Columns.Add("Station", typeof(string));
            table.Columns.Add("IRI", typeof(double));
            for (int i = 0; i < rows; i++) table.Rows.Add("S" + i, 1.5 + i);
            return table;
        }

        private static int CountPixels(Bitmap image, Func<Color, bool> match)
        {
            int count = 0;
            for (int x = 0; x < image.Width; x++)
                for (int y = 0; y < image.Height; y++)
                    if (match(image.GetPixel(x, y))) count++;
            return count;
        }

        [Fact]
        public void ChartWithTwoTemplateSeriesDrawsBothLinesIntoItsImage()
        {
            using (var template = new ChartTemplate { BackgroundColor = Color.White })
            using (var chart = new ChartEx { Size = new Size(400, 300) })
            {
                template.SetAxisFont("DejaVu Sans", 8, 0);
                template.SetLegendFont("DejaVu Sans", 8, 0);
                template.AddLineStyle(Color.Red, eChartLinePattern.Solid, 3);
                template.AddLineStyle(Color.Blue, eChartLinePattern.Solid, 3);
                chart.Initialize(true, template);
                foreach (double level in new[] { 1.5, 2.5 })
                {
                    var series = chart.AddSeriesWithStyle();
                    series.X.CopyDataIn(new[] { 0.0, 5.0, 10.0 });
                    series.Y.CopyDataIn(new[] { level, level, level });
                }

                using (var image = (Bitmap)chart.GetImage())
                {
                    // Each line crosses most of the plot width, three pixels thick.
                    Assert.True(CountPixels(image, c => c.R > 200 && c.G < 60 && c.B < 60) > 300);
                    Assert.True(CountPixels(image, c => c.B > 200 && c.R < 60 && c.G < 60) > 300);
                }
                // Drawing filled in the automatic Y range around both levels.
                Assert.True(chart.ChartArea.AxisY.Min < 1.5 && chart.ChartArea.AxisY.Max > 2.5);
            }
        }

        [Fact]
        public void GridBoundToATableCopiesItsRowsWithCaptions()
        {
            using (var grid = new GridEx())
            {
                grid.BindingContext = new BindingContext();
                grid.DataSource = MakeTable(2);
                grid.CopyToClipboard(true);

                Assert.Equal("Station\tIRI\r\nS0\t1.5\r\nS1\t2.5", Clipboard.GetText());
                Assert.Equal(3, grid.Rows.Count);
            }
        }

        [Fact]
        public void PdfReportWithHeadingParagraphTableAndImageSavesARealPdf()
        {
            string file = Path.Combine(Path.GetTempPath(), "C1AndPdfTests.pdf");
            using (var doc = new PdfDocument(0.5f, "DejaVu Sans", 9f))
            using (var table = new PdfTable())
            using (var image = new Bitmap(200, 100))
            {
                doc.Title = "Report";
                doc.AddPage();
                doc.AddParagraph("Ride Quality", eStyle.Heading1, true);
                doc.MoveDown();
                doc.AddParagraph("Results by section", eStyle.Normal);
                doc.MoveDown();

                var grid = table.GridEx;
                grid.AutoGenerateColumns = true;
                grid.DataSource = MakeTable(80);
                grid.SetWidth(4f);
                grid.AutoSizeCols();
                doc.AddTable(grid);
                doc.MoveDown();
                using (var g = Graphics.FromImage(image)) g.Clear(Color.Green);
                image.SetResolution(96, 96);
                doc.AddImage(image, true);
                doc.AddFooters();
                doc.Save(file);
            }

            // The 80 rows do not fit on one page, so the table goes on to a second.
            using (var pdf = PdfReader.Open(file, PdfDocumentOpenMode.Import))
            {
                Assert.Equal(2, pdf.PageCount);
                Assert.Equal("Report", pdf.Info.Title);
                Assert.Equal("Ride Quality", pdf.Outlines[0].Title);
                // Without the owner password the file may not be changed.
                Assert.False(pdf.SecuritySettings.PermitModifyDocument);
                var content = new StringBuilder();
                foreach (var item in pdf.Pages[1].Contents.Elements)
                    content.Append(Encoding.ASCII.GetString(((PdfSharp.Pdf.PdfDictionary)((PdfSharp.Pdf.Advanced.PdfReference)item).Value).Stream.UnfilteredValue));
                Assert.Contains("(Page 2 of 2) Tj", content.ToString());
                Assert.Contains("Do", content.ToString());
            }
        }
    }
}
