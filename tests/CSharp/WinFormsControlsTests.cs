using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using ZaldaTix.WinForms;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// The grid, number box and drop-down list of ZaldaTix.WinForms (013), shown on a form through
    /// the stand-in for the DevExpress controls.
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
    }
}
