// Ignore Spelling: Mins

namespace ZaldaTix.Wpf;

/// <summary>
/// Defines a view into the data set that will be displayed in the chart
/// </summary>
public sealed class ZoomLevel
{
    /// <summary>
    /// Gets or sets the minimum x position on the top bar.
    /// </summary>
    /// <value>The minimum x position on the top bar.</value>
    public double MinX { get; set; }

    /// <summary>
    /// Gets or sets the maximum x position on the top bar.
    /// </summary>
    /// <value>The maximum x position on the top bar.</value>
    public double MaxX { get; set; }

    /// <summary>
    /// Gets or sets the minimum y position on the left side.
    /// </summary>
    /// <value>The minimum y position on the left side.</value>
    public double MinY { get; set; }

    /// <summary>
    /// Gets or sets the maximum y position on the left side.
    /// </summary>
    /// <value>The maximum y position on the left side.</value>
    public double MaxY { get; set; }

    /// <summary>
    /// Gets or sets the distance between the minX and maxX marks.
    /// </summary>
    public double RangeX { get; set; }

    /// <summary>
    /// Gets or sets the distance between the minY and maxY marks.
    /// </summary>
    public double RangeY { get; set; }

    /// <summary>
    /// Initializes a new instance of the <see cref="ZoomLevel"/> class.
    /// </summary>
    /// <param name="afMinX">The minimum X value for the zoom level.</param>
    /// <param name="afMaxX">The maximum X value for the zoom level.</param>
    /// <param name="afMinY">The minimum Y value for the zoom level.</param>
    /// <param name="afMaxY">The maximum Y value for the zoom level.</param>
    public ZoomLevel(double afMinX, double afMaxX, double afMinY, double afMaxY)
    {
        MinX = afMinX;
        MaxX = afMaxX;
        MinY = afMinY;
        MaxY = afMaxY;
        // The ranges are worked out once here; later changes to the min or max properties do not
        // update them. For example, x from 10 to 50 gives a RangeX of 40.
        RangeX = afMaxX - afMinX;
        RangeY = afMaxY - afMinY;
    }
}
