/*
 * Sets up a GridEx that is not placed on any form as a read-only table with striped rows. Callers
 * fill it and can pass its GridEx to PdfDocument.AddTable for rendering.
 */
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using LORDATIX.UI.Win;

namespace LORDATIX.Reports.PDF;

public sealed class PdfTable : System.IDisposable
{
  private bool disposedValue;

  /// <summary>
  /// Owned by this instance and disposed with it.
  /// </summary>
  public GridEx GridEx { get; }

  public PdfTable()
  {
    GridEx = new GridEx();
    // The grid has no parent form to inherit a BindingContext from, so it is given its own for
    // data binding to work.
    GridEx.BindingContext = new BindingContext();

    Reset();
  }

  public void Dispose()
  {
    Dispose(true);
    System.GC.SuppressFinalize(this);
  }

  private void Dispose(bool disposing)
  {
    if (!disposedValue)
    {
      if (disposing)
      {
        GridEx?.Dispose();
      }

      disposedValue = true;
    }
  }

  public void Reset()
  {
    // Redraw is suspended while the many style changes are made, and resumed at the end.
    GridEx.SuspendRedraw();

    // Clears all content and styles, so Reset can be called again to reuse the grid for another
    // table.
    GridEx.Clear(ClearFlags.All);

    // Operational attributes
    GridEx.AllowDragging = AllowDraggingEnum.None;
    GridEx.AllowEditing = false;
    GridEx.AllowSorting = AllowSortingEnum.None;
    // Columns are not created from a data source, so the caller has to define them.
    GridEx.AutoGenerateColumns = false;

    // Appearance attributes
    GridEx.BackColor = Color.LightGray;
    GridEx.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
    GridEx.HighLight = HighLightEnum.Never;
    GridEx.ScrollBars = ScrollBars.None;

    // Fixed style
    CellStyle fixedStyle = GridEx.Styles.Fixed;
    // Header (fixed) cells are mid grey, with flat black borders in both directions.
    fixedStyle.BackColor = Color.FromArgb(255, 204, 204, 204);
    CellBorder fixedBorder = fixedStyle.Border;
    fixedBorder.Color = Color.Black;
    fixedBorder.Direction = BorderDirEnum.Both;
    fixedBorder.Style = BorderStyleEnum.Flat;
    fixedBorder.Width = 1;

    // Alternate style
    CellStyle alternateStyle = GridEx.Styles.Alternate;
    // Alternate rows are white and normal rows light grey, giving striped rows with vertical black
    // lines and wrapped text.
    alternateStyle.BackColor = Color.White;
    CellBorder alternateBorder = alternateStyle.Border;
    alternateBorder.Color = Color.Black;
    alternateBorder.Direction = BorderDirEnum.Vertical;
    alternateBorder.Width = 1;
    alternateStyle.WordWrap = true;

    // Normal style
    CellStyle normalStyle = GridEx.Styles.Normal;
    normalStyle.BackColor = Color.FromArgb(255, 237, 237, 237);
    CellBorder normalBorder = normalStyle.Border;
    normalBorder.Color = Color.Black;
    normalBorder.Direction = BorderDirEnum.Vertical;
    normalBorder.Width = 1;
    normalStyle.WordWrap = true;

    // Clears any previous data binding before the caller fills rows and columns.
    GridEx.DataSource = null;
    GridEx.ResumeRedraw();
  }
}
