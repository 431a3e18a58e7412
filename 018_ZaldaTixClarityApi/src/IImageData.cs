namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// The shape of a scan grid. A row runs across the road (transverse) and a column along it;
    /// resolutions are in millimetres between neighbouring samples.
    /// </summary>
    public interface IImageData
    {
        /// <summary>Millimetres between two samples of a row (transverse spacing).</summary>
        float RowResolution { get; }

        /// <summary>Millimetres between two rows (longitudinal spacing).</summary>
        float ColumnResolution { get; }

        /// <summary>Samples in one row, the image width.</summary>
        int RowWidth { get; }

        /// <summary>Rows, the image length.</summary>
        int ColumnLength { get; }
    }
}
