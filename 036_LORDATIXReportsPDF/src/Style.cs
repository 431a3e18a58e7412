/*
 * Bundles the font, vertical spacing and bookmark outline level that PdfDocument uses for each
 * eStyle, and owns the font it creates.
 */
using System;
using System.Drawing;

namespace LORDATIX.Reports.PDF;

internal sealed class Style : IDisposable
{
  private bool disposedValue;

  public Font Font { get; }

  public float MarginBottom { get; }

  public float MarginTop { get; }

  /// <summary>
  /// -1 means no bookmark; PdfDocument gives headings levels 0 to 3.
  /// </summary>
  public int OutlineLevel { get; }

  public Style(string asFontName, float afFontSize, float afMarginTop, float afMarginBottom, int aiOutlineLevel)
  {
    Font = new Font(asFontName, afFontSize);
    MarginTop = afMarginTop;
    MarginBottom = afMarginBottom;
    OutlineLevel = aiOutlineLevel;
  }

  public void Dispose()
  {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  private void Dispose(bool disposing)
  {
    if (!disposedValue)
    {
      if (disposing)
      {
        // Each Style creates its own Font, so disposing it here does not affect other styles.
        Font?.Dispose();
      }

      disposedValue = true;
    }
  }
}
