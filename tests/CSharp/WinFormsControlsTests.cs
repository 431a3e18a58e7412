using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using LORDATIX.UI.Win;
using ZaldaTix.WinForms;
using ZaldaTix.Wpf.Charts;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// The grid, number box, drop-down list and grinder panel of ZaldaTix.WinForms (013), shown on a
    /// form through the stand-in for the DevExpress controls, with the chart templates and chart
    /// print pages behind them.
    /// </summary>
    public class WinFormsControlsTests
    {
        private static void Pump()
        {
            for (int i = 0; i < 10; i++) Application.DoEvents();
        }

        private static Form ShowOn(params Control[] controls)
        {
            var form = new Form { Size = new Size(600, 400), ShowInTaskbar = false };
            form.Controls.AddRange(controls);
            form.Show();
            Pump();
            return form;
        }

        [Fact]
        public void GridBoundToATableShowsItsRowsAndReportsTheFocusedRow()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("IRI", typeof(double));
            for (int i = 0; i < 4; i++) table.Rows.Add("Section " + i, 1.5 + i);
            var grid = new DXGridEx { Dock = DockStyle.Fill };
            var view = new GridView();
            grid.MainView = view;
            var moves = new List<FocusedRowChangedEventArgs>();
            view.FocusedRowChanged += (s, e) => moves.Add(e);
            grid.DataSource = table;
            using (ShowOn(grid))
            {
                Assert.Equal(4, view.RowCount);
                Assert.Equal(new[] { "Name", "IRI" }, view.Columns.Select(c => c.FieldName));
                Assert.Equal("Section 2", view.GetRowCellValue(2, "Name"));

                view.FocusedRowHandle = 3;
                Pump();

                Assert.Equal(3, moves.Last().FocusedRowHandle);
                Assert.Equal(3, view.FocusedRowHandle);
            }
        }

        [Fact]
        public void ReadOnlyGridColumnIsShadedAndEditableOneIsNot()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("IRI", typeof(double));
            table.Rows.Add("A", 1.0);
            var grid = new DXGridEx { Dock = DockStyle.Fill };
            var view = new GridView();
            grid.MainView = view;
            grid.DataSource = table;
            view.Columns["Name"].OptionsColumn.ReadOnly = true;
            var shades = new Dictionary<string, Color>();
            view.RowCellStyle += (s, e) => shades[e.Column.FieldName] = e.Appearance.BackColor;
            using (ShowOn(grid))
            {
                grid.Refresh();
                Pump();

                Assert.Equal(grid.ReadOnlyColor, shades["Name"]);
                Assert.NotEqual(grid.ReadOnlyColor, shades["IRI"]);
            }
        }

        [Fact]
        public void NumberTypedByTheUserRaisesEditValueChangedAndReadsBack()
        {
            var box = new DxNumericTextBox();
            int changes = 0;
            box.EditValueChanged += (s, e) => changes++;
            using (ShowOn(box))
            {
                // The user types into the box's text field.
                box.Controls.OfType<TextBox>().Single().Text = 12.5.ToString(System.Globalization.CultureInfo.CurrentCulture);
                Pump();

                Assert.Equal(1, changes);
                Assert.Equal(12.5f, box.GetSingle());
            }
        }

        [Fact]
        public void DropDownListPicksByValueAndClearsWhenTheValueIsMissing()
        {
            var list = new DXComboBox3();
            int picks = 0;
            list.SelectedIndexChanged += (s, e) => picks++;
            using (ShowOn(list))
            {
                list.AddItem("Left", 1);
                list.AddItem("Right", 2);

                list.SetCurrentItem(2);
                Assert.Equal(1, picks);
                Assert.Equal(2, list.SelectedInt32Item().Value);

                list.SetCurrentItem(7);
                Assert.Equal(-1, list.SelectedIndex);
                Assert.Null(list.SelectedInt32Item());
            }
        }

        [Fact]
        public void GrinderBoxTypedIntoWithNoGrinderSelectedIsIgnored()
        {
            // The grinders options page with no grinder selected, as after deleting the last one.
            var panel = new GrinderV { DataSource = null };
            using (ShowOn(panel))
            {
                var box = (TextBox)panel.Controls.Find("txtHeadPosition", true).Single();
                Assert.Null(Record.Exception(() => box.Text = "12"));
                Assert.Equal("12", box.Text);
            }
        }

        [Fact]
        public void ChartTemplateSavedWithCustomColoursReadsThemBack()
        {
            var template = new ChartTemplate { Key = "k", Name = "Mine", BackgroundColor = Color.FromArgb(255, 250, 240, 200) };
            template.SetAxisFont("DejaVu Sans", 8, 0);
            template.SetLegendFont("DejaVu Sans", 8, 0);
            template.AddLineStyle(Color.FromArgb(255, 18, 52, 86), eChartLinePattern.Solid, 2);
            var serializer = new XmlSerializer(typeof(ChartTemplate));
            var writer = new StringWriter();
            serializer.Serialize(writer, template);

            var loaded = (ChartTemplate)serializer.Deserialize(new StringReader(writer.ToString()));

            Assert.Equal(template.BackgroundColor.ToArgb(), loaded.BackgroundColor.ToArgb());
            Assert.Equal(Color.FromArgb(255, 18, 52, 86).ToArgb(), loaded.LineStyles.Single().Color.ToArgb());
        }

        [Fact]
        public void ChartPrintedByPageSizeGetsAPageForTheRestOfTheData()
        {
            var model = new PrintByPageSizeModel { DataWidth = 250, DataHeight = 40 };
            model.DataWidthPerPage = 100;

            Assert.Equal(3, model.HorizontalPageCount);
            Assert.Equal(1, model.VerticalPageCount);
        }
    }
}
