/*
 * Lays out a PDF report from top to bottom using a C1PdfDocument. It tracks a cursor rectangle
 * (moCurrentArea) inside the margin-shrunk content box of the current page (moCurrentPage).
 * Content methods draw at the cursor and start a new page when the item would cross the content
 * bottom. They leave the cursor on the drawn item, so callers advance with MoveDown or Move
 * between items. AddPage must be called before any content, because the constructor clears all
 * pages and both rectangles start empty. Most header and footer methods loop over the pages that
 * already exist, so they belong after the body is complete and before Save.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using C1.C1Pdf;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using LORDATIX.UI.Win;

namespace LORDATIX.Reports.PDF;

public sealed class PdfDocument : IDisposable
{
  /// <summary>
  /// Guards Dispose so that the PDF and the style fonts are released only once.
  /// </summary>
  private bool mbDisposedValue;

  /// <summary>
  /// PDF units are points: inches times this gives points, and pixels divided by DPI times this
  /// also gives points.
  /// </summary>
  private const float mcfPointsPerInch = 72f;

  /// <summary>
  /// The owned C1 document; all drawing, bookmarks and saving go through it, and Dispose releases
  /// it.
  /// </summary>
  private readonly C1PdfDocument moPDF;

  /// <summary>
  /// The page rectangle shrunk by the margin on every side; AddPage sets it, and it is empty until
  /// the first call.
  /// </summary>
  private RectangleF moCurrentPage;

  /// <summary>
  /// The layout cursor: its location is where the next item is drawn, and after each item it holds
  /// that item's bounds so MoveDown can step past it.
  /// </summary>
  private RectangleF moCurrentArea;

  /// <summary>
  /// Stored as a negative value in points, so RectangleF.Inflate in AddPage shrinks the page, and X
  /// = Margin or -Margin offsets header and footer boxes.
  /// </summary>
  private float Margin { get; }

  /// <summary>
  /// Fonts and spacing for each eStyle, filled in the constructor; eStyle.None has no entry, so
  /// looking it up throws KeyNotFoundException.
  /// </summary>
  private Dictionary<eStyle, Style> Styles { get; }

  /// <summary>
  /// Points from the cursor top to the content bottom. With Margin -36 on a 792-point page,
  /// moCurrentPage spans 36 to 756, so at Top 100 this is 720 - 100 + 36 = 656.
  /// </summary>
  private float AvailableHeight => moCurrentPage.Height - moCurrentArea.Top - Margin;

  public RectangleF CurrentArea => moCurrentArea;

  public string Title
  {
    get => moPDF.DocumentInfo.Title;
    set => moPDF.DocumentInfo.Title = value;
  }

  public bool UseFastTextOutput
  {
    get => moPDF.UseFastTextOut;
    set => moPDF.UseFastTextOut = value;
  }

  public PdfDocument(float afMarginInches)
    : this(afMarginInches, "Verdana", 9f)
  {
  }

  public PdfDocument(float afMarginInches, string asFontName, float afNormalFontSize)
  {
    // For example, 0.5 inches becomes -36 points.
    Margin = afMarginInches * -mcfPointsPerInch;
    Styles = new Dictionary<eStyle, Style>();
    // Headings get 16, 14, 12 and 10 point fonts and outline levels 0 to 3; Heading1 has no top
    // spacing, and the others have 12 points.
    Styles.Add(eStyle.Heading1, new Style(asFontName, 16f, 0f, 12f, 0));
    Styles.Add(eStyle.Heading2, new Style(asFontName, 14f, 12f, 12f, 1));
    Styles.Add(eStyle.Heading3, new Style(asFontName, 12f, 12f, 12f, 2));
    Styles.Add(eStyle.Heading4, new Style(asFontName, 10f, 12f, 12f, 3));
    // Outline level -1 keeps Normal and Warning paragraphs out of the bookmarks.
    Styles.Add(eStyle.Normal, new Style(asFontName, afNormalFontSize, 0f, 0f, -1));
    Styles.Add(eStyle.Warning, new Style(asFontName, afNormalFontSize, 0f, 0f, -1));
    moPDF = new C1PdfDocument();
    moPDF.Compression = CompressionEnum.BestCompression;
    moPDF.FontType = FontTypeEnum.Embedded;
    moPDF.ImageQuality = ImageQualityEnum.High;
    // The document starts with no pages, so the caller's first AddPage creates page one.
    moPDF.Pages.Clear();
    moPDF.Security.AllowEditContent = false;
    // Content editing is locked with a random owner password that this class does not keep.
    moPDF.Security.OwnerPassword = Guid.NewGuid().ToString();
    moPDF.UseFastTextOut = true;
  }

  public void Dispose()
  {
    Dispose(disposing: true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Releases managed resources only when called from Dispose; any later call does nothing.
  /// </summary>
  private void Dispose(bool disposing)
  {
    if (mbDisposedValue)
    {
      return;
    }

    if (disposing)
    {
      moPDF.Dispose();
      foreach (Style oStyle in Styles.Values)
      {
        oStyle.Dispose();
      }
    }

    mbDisposedValue = true;
  }

  public void AddParagraph(string asText, eStyle aiStyle)
  {
    AddParagraph(asText, aiStyle, abCreateBookmark: false);
  }

  public void AddParagraph(string asText, eStyle aiStyle, bool abCreateBookmark)
  {
    Style style = Styles[aiStyle];
    // The width runs from the cursor's left edge to the content width, and the height is that of
    // the text wrapped to this width.
    moCurrentArea.Width = moCurrentPage.Width - moCurrentArea.Left;
    moCurrentArea.Height = moPDF.MeasureString(asText, style.Font, moCurrentArea.Width).Height;
    // The top spacing counts in the fit test. If text plus spacing would cross the content bottom,
    // the paragraph goes to the top of a new page without the spacing and is measured again at the
    // new width.
    if (style.MarginTop + moCurrentArea.Bottom > moCurrentPage.Bottom)
    {
      AddPage();
      moCurrentArea.Height = moPDF.MeasureString(asText, style.Font, moCurrentArea.Width).Height;
    }
    else
    {
      moCurrentArea.Y += style.MarginTop;
    }

    // The cursor is not advanced here; the caller's MoveDown steps past the paragraph's measured
    // height.
    moPDF.DrawString(asText, style.Font, Brushes.Black, moCurrentArea);
    // Only heading styles produce bookmarks, because Normal and Warning have level -1.
    if (abCreateBookmark && style.OutlineLevel != -1)
    {
      moPDF.AddBookmark(asText, style.OutlineLevel, moCurrentArea.Y);
    }
  }

  public void AddParagraph(string asText, Font aoFont)
  {
    AddParagraph(asText, aoFont, abOutline: false, abLinkTarget: false);
  }

  public void AddParagraph(string asText, Font aoFont, bool abOutline)
  {
    AddParagraph(asText, aoFont, abOutline, abLinkTarget: false);
  }

  public void AddParagraph(string asText, Font aoFont, bool abOutline, bool abLinkTarget)
  {
    // Unlike the style overload, this one adds no top spacing, and a page break puts the text at
    // the content top.
    moCurrentArea.Width = moCurrentPage.Width - moCurrentArea.Left;
    moCurrentArea.Height = moPDF.MeasureString(asText, aoFont, moCurrentArea.Width).Height;
    if (moCurrentArea.Bottom > moCurrentPage.Bottom)
    {
      AddPage();
      moCurrentArea.Y = moCurrentPage.Top;
    }

    moPDF.DrawString(asText, aoFont, Brushes.Black, moCurrentArea);
    if (abOutline)
    {
      // Every bookmark from this overload is at the top outline level.
      moPDF.AddBookmark(asText, 0, moCurrentArea.Y);
    }

    if (abLinkTarget)
    {
      // The text itself is used as the target's name.
      moPDF.AddTarget(asText, moCurrentArea);
    }
  }

  public void AddAttachment(string asFile, AttachmentIcon aiIcon, Color aiColor)
  {
    // The attachment takes the cursor's position and width, with one inch (72 points) of height.
    RectangleF location = moCurrentArea;
    location.Height = mcfPointsPerInch;

    // Ensure all of the icon will fit
    if (location.Bottom > moCurrentPage.Bottom)
    {
      AddPage();
      // Only the location moves to the new page; the width from the previous cursor is kept.
      location.Location = moCurrentArea.Location;
    }

    // Clear background
    moPDF.FillRectangle(Brushes.White, location);

    // The cast maps by underlying numeric value, so the order of the AttachmentIcon members
    // decides which C1 icon is used.
    moPDF.AddAttachment(asFile, location, (AttachmentIconEnum)aiIcon, aiColor);

    // Update current area
    moCurrentArea = location;
  }

  /// <summary>
  /// Draws the same text on every existing page, so call it after the body is laid out.
  /// </summary>
  public void AddFooter(string asText, StringAlignment aiAlignment)
  {
    using StringFormat stringFormat = new StringFormat();
    stringFormat.Alignment = aiAlignment;

    for (int i = 0; i <= moPDF.Pages.Count - 1; i++)
    {
      moPDF.CurrentPage = i;
      // Uses the full page rectangle rather than the content box, so the margin offsets below are
      // measured from the paper edge.
      RectangleF pageRectangle = moPDF.PageRectangle;
      if (aiAlignment == StringAlignment.Far)
      {
        // With a 0.5-inch margin, Far gives X = -36 on a full-width box, so right-aligned text
        // ends 36 points in from the right edge; other alignments get X = 36 and start 36 points
        // from the left.
        pageRectangle.X = Margin;
      }
      else
      {
        pageRectangle.X = -Margin;
      }

      // The text's top sits 36 points (half an inch) above the bottom edge of the paper.
      pageRectangle.Y = pageRectangle.Bottom - 36f;
      moPDF.DrawString(asText, Styles[eStyle.Normal].Font, Brushes.Black, pageRectangle, stringFormat);
    }
  }

  public void AddFooters()
  {
    using StringFormat stringFormat = new StringFormat();
    stringFormat.Alignment = StringAlignment.Center;

    for (int i = 0; i <= moPDF.Pages.Count - 1; i++)
    {
      moPDF.CurrentPage = i;
      RectangleF pageRectangle = moPDF.PageRectangle;
      pageRectangle.Y = pageRectangle.Bottom - 36f;
      // Page numbers are 1-based, and the total is the page count at call time, so pages added
      // later are not counted.
      string pageText = string.Format(CultureInfo.CurrentCulture, "Page {0} of {1}", i + 1, moPDF.Pages.Count);
      moPDF.DrawString(pageText, Styles[eStyle.Normal].Font, Brushes.Black, pageRectangle, stringFormat);
    }
  }

  public void AddHeader(string asText, StringAlignment aiAlignment)
  {
    using StringFormat stringFormat = new StringFormat();
    stringFormat.Alignment = aiAlignment;

    for (int i = 0; i <= moPDF.Pages.Count - 1; i++)
    {
      moPDF.CurrentPage = i;
      RectangleF pageRectangle = moPDF.PageRectangle;
      if (aiAlignment == StringAlignment.Far)
      {
        pageRectangle.X = Margin;
      }
      else
      {
        pageRectangle.X = -Margin;
      }

      // The text starts 12 points below the top edge of the paper, whatever the margin.
      pageRectangle.Y = pageRectangle.Top + 12f;
      moPDF.DrawString(asText, Styles[eStyle.Normal].Font, Brushes.Black, pageRectangle, stringFormat);
    }
  }

  public void AddHeaderImage(Image aoImage, StringAlignment aiAlignment)
  {
    if (aoImage == null)
    {
      throw new ArgumentNullException("aoImage");
    }

    // Drawn on the first page only.
    moPDF.CurrentPage = 0;
    RectangleF pageRectangle = moPDF.PageRectangle;
    // Natural size in points: a 300-pixel-high image at 150 DPI is 2 inches, which is 144 points.
    pageRectangle.Height = aoImage.Height / aoImage.VerticalResolution * mcfPointsPerInch;
    pageRectangle.Width = aoImage.Width / aoImage.HorizontalResolution * mcfPointsPerInch;
    if (aiAlignment == StringAlignment.Far)
    {
      pageRectangle.X = Margin;
    }
    else
    {
      pageRectangle.X = -Margin;
    }

    pageRectangle.Y = pageRectangle.Top + 12f;
    moPDF.DrawImage(aoImage, pageRectangle, ContentAlignment.TopCenter, ImageSizeModeEnum.Scale);
  }

  public void AddHeaderImage(Image aoImage, StringAlignment aiAlignment, float afHeight, bool abFirstPageOnly)
  {
    if (aoImage == null)
    {
      throw new ArgumentNullException("aoImage");
    }

    RectangleF pageRectangle;
    float imageHeightInches = aoImage.Height / aoImage.VerticalResolution;
    // afHeight is in inches. A 1-inch-high image with afHeight 0.5 gives scale 0.5, so the box is
    // 36 points high and half the natural width.
    float scale = afHeight / imageHeightInches;
    int lastPage;
    // abFirstPageOnly limits drawing to page 0; otherwise every existing page gets the image.
    if (abFirstPageOnly)
    {
      lastPage = 0;
    }
    else
    {
      lastPage = moPDF.Pages.Count - 1;
    }

    for (int i = 0; i <= lastPage; i++)
    {
      moPDF.CurrentPage = i;
      pageRectangle = moPDF.PageRectangle;
      pageRectangle.Height = scale * imageHeightInches * mcfPointsPerInch;
      pageRectangle.Width = scale * (aoImage.Width / aoImage.HorizontalResolution) * mcfPointsPerInch;
      if (aiAlignment == StringAlignment.Far)
      {
        pageRectangle.X = Margin;
      }
      else
      {
        pageRectangle.X = -Margin;
      }

      pageRectangle.Y = pageRectangle.Top + 12f;
      moPDF.DrawImage(aoImage, pageRectangle, ContentAlignment.TopCenter, ImageSizeModeEnum.Scale);
    }
  }

  public void AddFooterImage(Image aoImage, StringAlignment aiAlignment, bool abFirstPageOnly)
  {
    if (aoImage == null)
    {
      throw new ArgumentNullException("aoImage");
    }

    RectangleF pageRectangle;
    int lastPage;
    if (abFirstPageOnly)
    {
      lastPage = 0;
    }
    else
    {
      lastPage = moPDF.Pages.Count - 1;
    }

    for (int i = 0; i <= lastPage; i++)
    {
      moPDF.CurrentPage = i;
      pageRectangle = moPDF.PageRectangle;
      pageRectangle.Width = aoImage.Width / aoImage.HorizontalResolution * mcfPointsPerInch;
      pageRectangle.Height = aoImage.Height / aoImage.VerticalResolution * mcfPointsPerInch;
      if (aiAlignment == StringAlignment.Far)
      {
        pageRectangle.X = Margin;
      }
      else
      {
        pageRectangle.X = -Margin;
      }

      // Puts the image's bottom edge 36 points above the paper bottom, the same line where
      // AddFooter text starts.
      pageRectangle.Y = moPDF.PageRectangle.Bottom - 36f - pageRectangle.Height;
      moPDF.DrawImage(aoImage, pageRectangle, ContentAlignment.TopCenter, ImageSizeModeEnum.Scale);
    }
  }

  public void AddFooterImage(Image aoImage, StringAlignment aiAlignment, float afHeight)
  {
    if (aoImage == null)
    {
      throw new ArgumentNullException("aoImage");
    }

    moPDF.CurrentPage = 0;
    RectangleF pageRectangle = moPDF.PageRectangle;
    float imageHeightInches = aoImage.Height / aoImage.VerticalResolution;
    // Uses the same inch-based scaling as the scaled header overload, but only page 0 gets the
    // image.
    float scale = afHeight / imageHeightInches;
    pageRectangle.Height = scale * imageHeightInches * mcfPointsPerInch;
    pageRectangle.Width = scale * (aoImage.Width / aoImage.HorizontalResolution) * mcfPointsPerInch;
    if (aiAlignment == StringAlignment.Far)
    {
      pageRectangle.X = Margin;
    }
    else
    {
      pageRectangle.X = -Margin;
    }

    pageRectangle.Y = moPDF.PageRectangle.Bottom - 36f - pageRectangle.Height;
    moPDF.DrawImage(aoImage, pageRectangle, ContentAlignment.TopCenter, ImageSizeModeEnum.Scale);
  }

  public void AddImage(Image aoImage, bool abBorder)
  {
    RectangleF rectF = default(RectangleF);
    if (aoImage == null)
    {
      throw new ArgumentNullException("aoImage");
    }

    // The image starts at the cursor at natural size; if its bottom crosses the content bottom, it
    // moves to the top-left of a new page.
    rectF.Location = moCurrentArea.Location;
    rectF.Height = aoImage.Height / aoImage.VerticalResolution * mcfPointsPerInch;
    rectF.Width = aoImage.Width / aoImage.HorizontalResolution * mcfPointsPerInch;
    if (rectF.Bottom > moCurrentPage.Bottom)
    {
      AddPage();
      rectF.Location = moCurrentArea.Location;
    }

    moPDF.DrawImage(aoImage, rectF, ContentAlignment.TopCenter, ImageSizeModeEnum.Scale);
    if (abBorder)
    {
      using Pen pen = new Pen(Color.Black);
      moPDF.DrawRectangle(pen, rectF);
    }

    // The cursor becomes the image box, so MoveDown steps below the image.
    moCurrentArea = rectF;
  }

  public void AddImage(Metafile aoMetafile, bool abBorder, SizeF aoSizeF)
  {
    AddImage(aoMetafile, abBorder, aoSizeF.Width, aoSizeF.Height);
  }

  /// <summary>
  /// The size is given in inches rather than read from the metafile: 4 by 3 inches becomes a 288 by
  /// 216 point box, with the metafile aligned top-left in it.
  /// </summary>
  public void AddImage(Metafile aoMetafile, bool abBorder, float afWidthInches, float afHeightInches)
  {
    RectangleF rectF = default(RectangleF);
    rectF.Location = moCurrentArea.Location;
    rectF.Width = afWidthInches * mcfPointsPerInch;
    rectF.Height = afHeightInches * mcfPointsPerInch;
    if (rectF.Bottom > moCurrentPage.Bottom)
    {
      AddPage();
      rectF.Location = moCurrentArea.Location;
    }

    moPDF.DrawImage(aoMetafile, rectF, ContentAlignment.TopLeft, ImageSizeModeEnum.Scale);
    if (abBorder)
    {
      using Pen pen = new Pen(Color.Black);
      moPDF.DrawRectangle(pen, rectF);
    }

    moCurrentArea = rectF;
  }

  public void AddListItem(string asText, ListStyle aiStyle)
  {
    // ListStyle.None leaves the prefix empty, so the text still gets a leading space.
    string prefix = "";
    if (aiStyle == ListStyle.Bullet)
    {
      prefix = "•";
    }

    float left = moCurrentArea.X;
    // Indents by half the margin, for example 18 points for a 0.5-inch margin.
    Move(-Margin * 0.5f, 0f);
    AddParagraph(prefix + " " + asText, eStyle.Normal);
    // X is restored as a difference from the current X rather than by undoing the indent, because
    // a page break inside AddParagraph has already reset X to the content left.
    Move(left - moCurrentArea.X, 0f);
  }

  public void AddPage()
  {
    // The new page keeps the orientation currently set on the document.
    AddPage(moPDF.Landscape);
  }

  public void AddPage(bool abLandscape)
  {
    moPDF.NewPage();
    // Orientation is set before the page rectangle is read, so moCurrentPage reflects it.
    moPDF.Landscape = abLandscape;
    moCurrentPage = moPDF.PageRectangle;
    // The negative Margin shrinks all four sides: a 612 by 792 page with Margin -36 becomes a box
    // at 36,36 of size 540 by 720.
    moCurrentPage.Inflate(Margin, Margin);
    // The cursor restarts at the content top-left with the full content size.
    moCurrentArea = moCurrentPage;
  }

  /// <summary>
  /// Renders the grid as metafile slices, one per page, by resizing the grid control to the space
  /// left and letting it report which rows are visible; the grid's Height and TopRow stay changed
  /// afterwards.
  /// </summary>
  public void AddTable(GridEx aoTable)
  {
    int topRow;
    int bottomRowIndex = 0;
    RectangleF rectF = default(RectangleF);
    if (aoTable == null)
    {
      throw new ArgumentNullException("aoTable");
    }

    Graphics graphics = aoTable.CreateGraphics();
    Metafile metafile = null;
    try
    {
    rectF.Location = moCurrentArea.Location;
    // Table width in points from the control's pixel width; for example, 960 pixels at 96 DPI
    // gives 720 points.
    rectF.Width = aoTable.Width / graphics.DpiX * mcfPointsPerInch;

    // Account for the fixed row
    if (aoTable.Rows.Fixed == 0)
    {
      // Starting at -1 makes the first slice begin at row 0; with a fixed row, the first slice
      // begins at row 1.
      bottomRowIndex = -1;
    }

    while (bottomRowIndex < aoTable.LastRow)
    {
      topRow = bottomRowIndex + 1;
      // Grid height in pixels for the space left on the page: 720 points at 96 DPI gives 960
      // pixels after flooring.
      aoTable.Height = Convert.ToInt32(Math.Floor(AvailableHeight / mcfPointsPerInch * graphics.DpiY));

      // Measure Image
      aoTable.TopRow = topRow;
      // BottomRow is the last row the resized grid shows, and it may be only partly visible.
      if (aoTable.BottomRow < aoTable.LastRow)
      {
        bottomRowIndex = aoTable.BottomRow;
      }
      else
      {
        bottomRowIndex = aoTable.LastRow;
      }

      CellRange cr = aoTable.GetCellRange(topRow, 0, bottomRowIndex, aoTable.LastCol);
      metafile = (Metafile)aoTable.CreateImage(cr);
      rectF.Height = metafile.Height / graphics.DpiY * mcfPointsPerInch;

      // A partly visible last row makes the slice taller than the space left on the page.
      if (rectF.Height > AvailableHeight)
      {
        // A single row that does not fit is retried on a fresh page; lowering bottomRowIndex makes
        // the next pass start at that same row.
        if (topRow == bottomRowIndex)
        {
          bottomRowIndex--;
          AddPage();
          rectF = moCurrentArea;
          rectF.Width = aoTable.Width / graphics.DpiX * mcfPointsPerInch;
          continue;
        }

        // Otherwise the last row is dropped and the slice is rebuilt, so it ends on a row that
        // fits completely.
        bottomRowIndex--;

        // Rebuild image
        cr = aoTable.GetCellRange(topRow, 0, bottomRowIndex, aoTable.LastCol);
        metafile.Dispose();
        metafile = (Metafile)aoTable.CreateImage(cr);
        rectF.Height = metafile.Height / graphics.DpiY * mcfPointsPerInch;
      }

      moPDF.DrawImage(metafile, rectF, ContentAlignment.TopLeft, ImageSizeModeEnum.Scale);
      // Rows remain, so the next slice starts on a new page at the content top-left.
      if (bottomRowIndex != aoTable.LastRow)
      {
        AddPage();
        rectF = moCurrentArea;
        rectF.Width = aoTable.Width / graphics.DpiX * mcfPointsPerInch;
      }

      metafile?.Dispose();
    }
    // The cursor ends on the last slice's box, so MoveDown steps below the table.
    moCurrentArea = rectF;
    }
    finally
    {
      metafile?.Dispose();
      graphics?.Dispose();
    }
  }

  /// <summary>
  /// Deletes leftover temp-folder files named as the prefix plus two characters plus .pdf, then
  /// returns the first free name from prefix00.pdf to prefix99.pdf.
  /// </summary>
  public static bool GetTempFile(string asPrefix, ref string asFile)
  {
    string path;

    // Remove any old files
    foreach (string sOldFile in Directory.GetFiles(Path.GetTempPath(), asPrefix + "??.pdf"))
    {
      try
      {
        // Failures are ignored; a file that stays behind just makes the loop below pick a later
        // number.
        File.Delete(sOldFile);
      }
      catch
      {
      }
    }

    path = Path.GetTempPath();
    for (int i = 0; i <= 99; i++)
    {
      // For example, with prefix "Report" and Report00.pdf still present, the result is
      // Report01.pdf.
      if (!File.Exists(Path.Combine(path, asPrefix + i.ToString("00", CultureInfo.InvariantCulture) + ".pdf")))
      {
        path = Path.Combine(path, asPrefix + i.ToString("00", CultureInfo.InvariantCulture) + ".pdf");
        break;
      }
    }

    // If all 100 names exist, path is still the temp folder, so the method returns false and
    // asFile is left unchanged.
    if (path.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase))
    {
      asFile = path;
      return true;
    }

    return false;
  }

  /// <summary>
  /// Shifts the cursor without changing its size; negative values move it left or up.
  /// </summary>
  public void Move(float afX, float afY)
  {
    moCurrentArea.X += afX;
    moCurrentArea.Y += afY;
  }

  public void MoveDown()
  {
    // Steps below the last item, whose bounds the content methods leave in the cursor.
    moCurrentArea.Y += moCurrentArea.Height;
  }

  public void Save(string asFile)
  {
    moPDF.Save(asFile);
  }
}
