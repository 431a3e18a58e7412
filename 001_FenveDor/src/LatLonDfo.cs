/*
 * Internal value triple holding latitude, longitude and a Dfo value together.
 */
namespace FenveDor
{
    internal struct LatLonDfo
    {
        internal double Latitude;
        internal double Longitude;
        internal double Dfo;
    }
}
