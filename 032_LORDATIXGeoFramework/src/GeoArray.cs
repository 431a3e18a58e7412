/*
 * Pairs X and Y coordinate arrays with a spatial reference system.
 */
namespace LORDATIX.GeoFramework
{
    public sealed class GeoArray
    {
        /// <summary>
        /// The shared empty instance keeps X and Y null, with zero points.
        /// </summary>
        private static GeoArray _empty { get; } = new GeoArray();
        public static GeoArray Empty => _empty;

        public readonly double[] X;

        public readonly double[] Y;

        public int NumPoints { get; }

        public SpatialReferenceSystem SpatialReference { get; }

        private GeoArray() { }
        /// <summary>
        /// Initializes a new instance of the <see cref="GeoArray"/> class.
        /// </summary>
        public GeoArray(double[] afX, double[] afY, SpatialReferenceSystem aoSRS)
        {
            // The arrays are kept by reference, not copied.
            X = afX;
            Y = afY;
            // The count comes from X alone; a null afX throws here.
            NumPoints = X.Length;
            SpatialReference = aoSRS;
        }
    }
}
