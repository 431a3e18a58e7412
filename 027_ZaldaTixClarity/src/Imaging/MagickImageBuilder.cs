/*
 * Renders ImageData samples into a WPF BitmapSource with Magick.NET, in one of four modes chosen
 * by ShowValidPixels and HighlightInvalidPixels. Invalid pixels are found by exact match against a
 * gray colour built from the invalid-data marker. Depending on the mode, they are made
 * transparent, or every other pixel is painted black. The constructors build SourceImage once,
 * with an alpha channel and a vertical stretch for pixel aspect. Each render works on a clone,
 * except the valid-pixels mode without normalization.
 */
using ImageMagick;
using ZaldaTix.Clarity.Api;
using System;
using System.Windows.Media.Imaging;

namespace ZaldaTix.Clarity.Imaging;
public class MagickImageBuilder : IImageBuilder
{
    #region Private Fields
    private bool disposedValue;
    #endregion

    #region Private Properties
    /// <summary>
    /// Gray colour whose three channels all equal the invalid marker; rendering compares pixels
    /// against it exactly.
    /// </summary>
    private MagickColor SourceInvalidColor { get; }
    private IMagickImage<byte> SourceImage { get; }
    private MagickQ16ImageFactory ImageFactory { get; }
    #endregion

    #region Public Properties
    public bool ShowValidPixels { get; set; }
    public bool HighlightInvalidPixels { get; set; }
    public bool UseNormalization { get; set; }
    public double NormalizationMin { get; set; }
    public double NormalizationMax { get; set; }
    #endregion

    #region IImageBuilder Implementation    
    public IImageData SourceData { get; }
    #endregion

    public MagickImageBuilder(ImageData<byte> sourceData, byte invalidDataValue, MagickQ16ImageFactory imageFactory)
    {
        SourceData = sourceData;
        ImageFactory = imageFactory;
        SourceInvalidColor = MagickColor.FromRgb(invalidDataValue, invalidDataValue, invalidDataValue);

        SourceImage = ImageFactory.Create(sourceData);
        // The alpha channel lets Transparent clear invalid pixels later.
        SourceImage.Alpha(AlphaOption.Set);
        // Stretches rows by the ratio of column to row resolution so pixels show with the right
        // aspect: ColumnResolution 10 and RowResolution 5 give 200% height. A zero resolution
        // skips the step and so avoids dividing by zero.
        if (sourceData.ColumnResolution != 0 && sourceData.RowResolution != 0)
        {
            SourceImage.Scale(new Percentage(100),
                new Percentage(100 * sourceData.ColumnResolution / sourceData.RowResolution));
        }
    }
    public MagickImageBuilder(ImageData<ushort> sourceData, ushort invalidDataValue, MagickQ16ImageFactory imageFactory)
    {
        SourceData = sourceData;
        ImageFactory = imageFactory;
        // The Q8 image holds the 16-bit samples as 8-bit levels, so the invalid value is scaled alike.
        byte invalidLevel = MagickQ16ImageFactory.ToQuantum(invalidDataValue);
        SourceInvalidColor = new MagickColor(invalidLevel, invalidLevel, invalidLevel);

        SourceImage = ImageFactory.Create(sourceData);
        SourceImage.Alpha(AlphaOption.Set);
        if (sourceData.ColumnResolution != 0 && sourceData.RowResolution != 0)
        {
            SourceImage.Scale(new Percentage(100),
                new Percentage(100 * sourceData.ColumnResolution / sourceData.RowResolution));
        }
    }

    protected virtual void Dispose(bool disposing)
    {
        // The flag makes repeated Dispose calls do nothing.
        if (!disposedValue)
        {
            if (disposing)
            {
                SourceImage?.Dispose();
            }

            disposedValue = true;
        }
    }
    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }

    public BitmapSource? CreateBitmapSource()
    {
        BitmapSource? imgSrc = null;
        // Both flags on: invalid pixels become transparent, so whatever lies behind the image
        // shows through, and the rest is optionally normalized.
        if (ShowValidPixels && HighlightInvalidPixels)
        {
            using var image = SourceImage.Clone();
            image.Transparent(SourceInvalidColor);
            if (UseNormalization)
            {
                Normalize(image);
            }
            imgSrc = CreateBitmapSource(image);
        }
        else if (!ShowValidPixels && !HighlightInvalidPixels)
        {
            using var image = SourceImage.Clone();
            image.InverseOpaque(SourceInvalidColor, MagickColors.Black);
            imgSrc = CreateBitmapSource(image);
        }
        else if (ShowValidPixels && !HighlightInvalidPixels)
        {
            if (UseNormalization)
            {
                using var image = SourceImage.Clone();
                Normalize(image);
                imgSrc = CreateBitmapSource(image);
            }
            else
            {
                // The only branch that renders and alters SourceImage itself instead of a clone;
                // alpha is switched off so the output is opaque.
                SourceImage.Alpha(AlphaOption.Off);
                imgSrc = CreateBitmapSource(SourceImage);
            }
        }
        else if (!ShowValidPixels && HighlightInvalidPixels)
        {
            using var image = SourceImage.Clone();
            image.InverseOpaque(SourceInvalidColor, MagickColors.Black);
            image.Transparent(SourceInvalidColor);
            imgSrc = CreateBitmapSource(image);
        }
        return imgSrc;
    }

    private static void Normalize(IMagickImage<byte> image)
    {
        image.Normalize();
    }

    private static BitmapSource? CreateBitmapSource(IMagickImage<byte> image)
    {
        return image.ToBitmapSource();
    }
}
