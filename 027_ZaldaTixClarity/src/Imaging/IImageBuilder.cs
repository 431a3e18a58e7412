/*
 * Contract for a disposable builder that renders its IImageData into a WPF BitmapSource, with
 * flags for valid and invalid pixel display and normalization bounds.
 */
using System;
using System.Windows.Media.Imaging;
using ZaldaTix.Clarity.Api;

namespace ZaldaTix.Clarity.Imaging
{
    public interface IImageBuilder : IDisposable
    {
        bool ShowValidPixels { get; set; }
        bool HighlightInvalidPixels { get; set; }
        bool UseNormalization { get; set; }
        double NormalizationMin { get; set; }
        double NormalizationMax { get; set; }
        IImageData SourceData { get; }
        BitmapSource CreateBitmapSource();
    }
}
