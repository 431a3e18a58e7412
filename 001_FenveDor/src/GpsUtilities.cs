/*
 * Static geodesy and checksum helpers that keep no mutable state, only constants. Text checksums
 * are computed over the ASCII bytes of a string and returned as lowercase hex. Haversine distance,
 * the destination point and UTM projection all rest on the equatorial and polar radii defined
 * here, while the Vincenty distance iterates on an ellipsoid built from those same radii.
 * BearingRad, Midpoint and DestinationPointRadians work in radians; the degree-based wrappers
 * convert their inputs to radians, delegate, and convert back. The NMEA conversions move between
 * degrees-and-decimal-minutes numbers and decimal degrees.
 */
using System;
using System.Text;
using UnitsLib;

namespace FenveDor
{
    /// <summary>
    /// Utilities to help with GPS / Positional Calculations
    /// </summary>
    public class GpsUtilities
    {
        #region CRC Methods
        /// <summary>
        /// This is the polynomial for the 32 bit Cyclical Redundancy Check.  It is standard across all computers.
        /// </summary>
        private const UInt32 CRC32_POLYNOMIAL = 0xEDB88320;

        /// <summary>
        /// XORs every byte together, the checksum form used by NMEA sentences; for example "AB"
        /// gives 0x41 ^ 0x42 = 0x03, returned as "03", and an empty string gives "00".
        /// </summary>
        public static string Crc8(string s)
        {
            // Characters outside ASCII are encoded as '?', so they contribute that byte to the
            // checksum.
            byte[] bytes = Encoding.ASCII.GetBytes(s);
            byte checksum = 0;

            foreach (byte b in bytes)
            {
                checksum ^= b;
            }

            return $"{checksum:x2}";
        }

        /// <summary>
        /// Used to calculate the 32 bit CRC value for a string.  Useful for GPS
        /// sentences.  Returns an 8 character string that is compatible with the format 
        /// used in the Navcom Reference Guide for GPS CRC values
        /// </summary>
        public static string Crc32(string s)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(s);
            int length = bytes.Length;
            // The running CRC starts at zero and the loop applies no final inversion, so the hex
            // string reflects exactly this register after the last byte.
            UInt32 crc = 0;

            for (int i = 0; i < length; ++i)
            {
                // Shifting right by 8 discards the low byte, which the table lookup below has just
                // consumed.
                UInt32 temp1 = (crc >> 8) & 0x00FFFFFF;
                // The low byte of the register XORed with the input byte gives an index from 0 to
                // 255, and its table entry is computed on demand instead of read from a
                // precomputed table.
                UInt32 temp2 = CRC32Value(((int)crc ^ bytes[i]) & 0xFF);
                crc = temp1 ^ temp2;
            }

            // Formats the value as exactly 8 lowercase hex digits, padding with leading zeros.
            return $"{crc:x8}";
        }

        /// <summary>
        /// Builds one entry of the reflected CRC table: eight rounds that shift right and, whenever
        /// the bit shifted out is 1, XOR in the polynomial.
        /// </summary>
        private static UInt32 CRC32Value(int i)
        {
            UInt32 ret = (UInt32)i;
            for (int j = 8; j > 0; --j)
            {
                if ((ret & 1) != 0)
                {
                    ret = (ret >> 1) ^ CRC32_POLYNOMIAL;
                }
                else
                {
                    ret >>= 1;
                }
            }
            return ret;
        }
        #endregion

        #region Convert Units

        /// <summary>
        /// Equatorial Radius of the earth.
        /// </summary>
        private static readonly double EarthRadiusEquator = 6378137; //6,378,137.000 m
        private static readonly double EarthRadiusPoles = 6356752.0; //6,356,752.3 m

        public static double DegreesToRadians(double deg)
        {
            return (Math.PI / 180.00) * deg;
        }

        public static double RadiansToDegrees(double rad)
        {
            return rad * (180.00 / Math.PI);
        }


        /// <summary>
        /// Geocentric radius of the ellipsoid at a latitude given in degrees, plus Elevation in
        /// meters; at 0 degrees it reduces to sqrt(re^4 / re^2) = 6378137 and at 90 degrees to the
        /// polar radius.
        /// </summary>
        private static double EarthRadiusByLatitude(double Latitude, double Elevation = 0)
        {


            double ltrad = DegreesToRadians(Latitude);
            double CosLat = Math.Cos(ltrad);
            double SinLat = Math.Sin(ltrad);

            double re = EarthRadiusEquator;
            double rp = EarthRadiusPoles;


            return Math.Sqrt((Math.Pow(re * re * CosLat, 2) + Math.Pow(rp * rp * SinLat, 2)) / (Math.Pow(re * CosLat, 2) + Math.Pow(rp * SinLat, 2))) + Elevation;
        }

        /// <summary>
        /// Great-circle distance between two degree positions, scaled by the radius at lat1 only;
        /// the elevation in meters is added to that radius.
        /// </summary>
        public static double DistanceHaversineMeters(double lat1, double lon1, double lat2, double lon2, double elev = 0)
        {
            double dLat = DegreesToRadians(lat2 - lat1);
            double dLon = DegreesToRadians(lon2 - lon1);

            // a is the squared half-chord, which lies between 0 and 1; for example, one degree of
            // latitude along the equator gives a of about 7.615e-5.
            double a =
                Math.Sin(dLat / 2) * Math.Sin(dLat / 2) +
                Math.Cos(DegreesToRadians(lat1)) * Math.Cos(DegreesToRadians(lat2)) *
                Math.Sin(dLon / 2) * Math.Sin(dLon / 2);

            // c is the central angle in radians; in the one-degree example it comes to about
            // 0.017453, which is about 111319 m once multiplied by 6378137.
            double c = 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a));

            return EarthRadiusByLatitude(lat1, elev) * c; // Distance in meters
        }

        public static double DistanceHaversineFeet(double lat1, double lon1, double lat2, double lon2, double elev = 0)
        {
            // elev is passed through unchanged, so it is still in meters even though the result is
            // in feet.
            double dist = DistanceHaversineMeters(lat1, lon1, lat2, lon2, elev);
            return dist * UnitsLib.Conversions.METERS_TO_FEET;
        }

        /// <summary>
        /// Use this method for much more accurate distances
        /// </summary>
        public static double DistanceVincentyEllipsoidalMeters(double lat1, double lon1, double lat2, double lon2, double elev = 0)
        {
            // Both semi-axes are raised by elev, so the flattening and the result describe an
            // ellipsoid lifted to that height.
            double semimajorAxis = EarthRadiusEquator + elev;
            double semiminorAxis = EarthRadiusPoles + elev;
            double flattening = (semimajorAxis - semiminorAxis) / semimajorAxis;
            double delta_lon = DegreesToRadians(lon2 - lon1);
            double reduced_lat1 = Math.Atan((1 - flattening) * Math.Tan(DegreesToRadians(lat1)));
            double reduced_lat2 = Math.Atan((1 - flattening) * Math.Tan(DegreesToRadians(lat2)));
            double sin_reduced1 = Math.Sin(reduced_lat1);
            double cos_reduced1 = Math.Cos(reduced_lat1);
            double sin_reduced2 = Math.Sin(reduced_lat2);
            double cos_reduced2 = Math.Cos(reduced_lat2);
            double lambda = delta_lon;
            double lambda_prime;
            double iter_limit = 100;
            double sigma = 0;
            double sin_sigma = 0;
            double cos_sigma = 0;
            double alpha = 0;
            double tgt_2 = 0;
            double delta_sigma, squared_u2, A, B;

            // Iterates on lambda, the longitude difference on the auxiliary sphere, until it
            // changes by no more than 1e-12 or 100 passes have run.
            do
            {
                double sin_lambda = Math.Sin(lambda);
                double cos_lambda = Math.Cos(lambda);
                sin_sigma = Math.Sqrt((cos_reduced2 * sin_lambda * (cos_reduced2 * sin_lambda)) +
                                      (cos_reduced1 * sin_reduced2 - sin_reduced1 * cos_reduced2 * cos_lambda) *
                                      (cos_reduced1 * sin_reduced2 -
                                       sin_reduced1 * cos_reduced2 * cos_lambda));

                // Zero means the two points coincide, so the distance is 0 and the division by
                // sin_sigma below is never reached.
                if (sin_sigma == 0)
                {
                    return 0;
                }

                cos_sigma = sin_reduced1 * sin_reduced2 + cos_reduced1 * cos_reduced2 * cos_lambda;
                sigma = Math.Atan2(sin_sigma, cos_sigma);

                double sin_alpha = (cos_reduced1 * cos_reduced2 * sin_lambda) / sin_sigma;
                // alpha holds cos squared of the azimuth at the equator, not the azimuth itself,
                // and it is 0 when both points lie on the equator.
                alpha = 1 - sin_alpha * sin_alpha;
                tgt_2 = cos_sigma - 2 * sin_reduced1 * sin_reduced2 / alpha;

                // When alpha is 0 and both reduced latitudes are 0, the division gives 0/0; the
                // term is set to 0 so that the equatorial case still converges.
                if (double.IsNaN(tgt_2))
                {
                    tgt_2 = 0;
                }

                double C = flattening / 16 * alpha * (4 + flattening * (4 - 3 * alpha));
                lambda_prime = lambda;
                lambda = delta_lon + (1 - C) * flattening * sin_alpha * (sigma + C * sin_sigma * (tgt_2 + C * cos_sigma * (-1 + 2 * tgt_2 * tgt_2)));

                if (!(Math.Abs(lambda - lambda_prime) > 1E-12))
                {
                    break;
                }
            }
            while (--iter_limit > 0);

            // Reached only when the loop ran out of passes without converging, which can happen
            // for nearly antipodal points; the caller receives NaN rather than a distance.
            if (iter_limit == 0)
            {
                return double.NaN;
            }

            squared_u2 = alpha * (semimajorAxis * semimajorAxis - semiminorAxis * semiminorAxis) / (semiminorAxis * semiminorAxis);
            A = 1 + (squared_u2 / 16384) * (4096 + squared_u2 * (-768 + squared_u2 * (320 - 175 * squared_u2)));
            B = (squared_u2 / 1024) * (256 + squared_u2 * (-128 + squared_u2 * (74 - 47 * squared_u2)));
            delta_sigma = B * sin_sigma * (tgt_2 + B / 4 *
                                           (cos_sigma * (-1 + 2 * tgt_2 * tgt_2) - B / 6 * tgt_2 *
                                            (-3 + 4 * sin_sigma * sin_sigma) * (-3 + 4 * tgt_2 * tgt_2)));

            // The result is in meters, measured along the ellipsoid.
            return semiminorAxis * A * (sigma - delta_sigma);
        }

        /// <summary>
        /// Initial bearing from A to B with all arguments in radians, measured clockwise from
        /// north, in the range -pi to pi; for example, a point due east on the equator gives
        /// atan2(sin dLon, 0) = pi/2.
        /// </summary>
        public static double BearingRad(double latA, double lonA, double latB, double lonB)
        {
            double d_Lon = lonB - lonA;
            double x = Math.Sin(d_Lon) * Math.Cos(latB);
            double y = Math.Cos(latA) * Math.Sin(latB) - Math.Sin(latA) * Math.Cos(latB) * Math.Cos(d_Lon);
            return Math.Atan2(x, y);
        }

        /// <summary>
        /// Degree-based form of BearingRad; westward bearings come back negative, for example -90
        /// rather than 270.
        /// </summary>
        public static double BearingDeg(double latA, double lonA, double latB, double lonB)
        {
            double latInRadA = DegreesToRadians(latA);
            double lonInRadA = DegreesToRadians(lonA);
            double latInRadB = DegreesToRadians(latB);
            double lonInRadB = DegreesToRadians(lonB);
            return RadiansToDegrees(BearingRad(latInRadA, lonInRadA, latInRadB, lonInRadB));

        }
        /// <summary>
        /// Great-circle midpoint with inputs and outputs in radians; lonC is not wrapped, so it can
        /// fall outside -pi to pi.
        /// </summary>
        public static void Midpoint(double latA, double lonA, double latB, double lonB, out double latC, out double lonC)
        {
            double d_Lon = lonB - lonA;
            double Bx = Math.Cos(latB) * Math.Cos(d_Lon);
            double By = Math.Cos(latB) * Math.Sin(d_Lon);
            latC = Math.Atan2(Math.Sin(latA) + Math.Sin(latB), Math.Sqrt((Math.Cos(latA) + Bx) * (Math.Cos(latA) + Bx) + By * By));
            lonC = lonA + Math.Atan2(By, Math.Cos(latA) + Bx);
        }

        public static void DestinationPointRadians(double lat1, double lon1, double bearing, double distance, LengthUnits units, out double lat2, out double lon2)
        {
            // The radius is converted from meters into the caller's distance units, so distance /
            // R is the angular distance in radians.
            double R = UnitConverter.Convert(EarthRadiusByLatitude(lat1), LengthUnits.Meters, units);

            lat2 = Math.Asin(Math.Sin(lat1) * Math.Cos(distance / R) + Math.Cos(lat1) * Math.Sin(distance / R) * Math.Cos(bearing));

            // The returned longitude is not normalized to -pi to pi.
            lon2 = lon1 + Math.Atan2(Math.Sin(bearing) * Math.Sin(distance / R) * Math.Cos(lat1),
                                     Math.Cos(distance / R) - Math.Sin(lat1) * Math.Sin(lat2));
        }

        /// <summary>
        /// Takes the position and bearing in degrees, converts them to radians, delegates, and
        /// converts the result back; distance stays in the given units.
        /// </summary>
        public static void DestinationPointDegrees(double lat1, double lon1, double bearing, double distance, LengthUnits units, out double lat2, out double lon2)
        {
            double latInRad1 = DegreesToRadians(lat1);
            double lonInRad1 = DegreesToRadians(lon1);
            double bearingRad = DegreesToRadians(bearing);
            double latInRad2;
            double lonInRad2;


            DestinationPointRadians(latInRad1, lonInRad1, bearingRad, distance, units, out latInRad2, out lonInRad2);

            lat2 = RadiansToDegrees(latInRad2);
            lon2 = RadiansToDegrees(lonInRad2);

        }
        #endregion

        #region Convert From Gps Sentence To Degrese/UTM
        /// <summary>
        /// Convert from NMEA Style Degrees-Decimal Minutes to Decimal Degress
        /// <para> Example: 4807.038,N is equal to 48.1173</para>
        /// <para> Degrees and Decimal Minute Combined are usually the second input parameter in NMEA sentences</para>
        /// </summary>
        public static double DegreesDecimalMinutesToDecimalDegrees(double DegreesAndDecimalMinutes)
        {
            // The cast truncates before the integer division, so 4807.038 gives 48 whole degrees.
            int integerPart = (int)DegreesAndDecimalMinutes / 100;
            // Rebuilds the minutes from the whole-number remainder and the fractional part: 7 +
            // 0.038 = 7.038, which divided by 60 is 0.1173, giving 48.1173. A negative input keeps
            // its sign in every part, so -4807.038 yields -48.1173.
            double fractionalPart = ((int)DegreesAndDecimalMinutes % 100) + (DegreesAndDecimalMinutes % 1.0);

            return integerPart + (fractionalPart / 60.00);
        }

        /// <summary>
        /// Convert from Decimal Degrees to DegreesDecimalMinutes.
        /// <para>Example: Decimal Degree 48.1173 is equal to NMEA Sentence Style of 4807.038. </para>
        /// </summary>
        public static double DecimalDegreesToDegreesMinutes(double decimaldegrees)
        {
            // The cast applies before the multiplication, so 48.1173 gives 4800; the minutes are
            // then added as 0.1173 * 60 = 7.038, giving 4807.038.
            int integerPart = (int)decimaldegrees * 100; //The Degree
            double fractionalPart = decimaldegrees % 1.0; //The Minutes

            return integerPart + (fractionalPart * 60.00);
        }

        /// <summary>
        /// Lat/Long to UTM conversion (TMercFwd) to go between GPS (Lat/Long) and UTM (Northings/Eastings)
        /// </summary>
        /// <param name="Lat">Decimal Degrees Latitude Position</param>
        /// <param name="Long">Decimal Degrees Longitude Position</param>
        /// <param name="UTMNorthing">UTM Northings in Meters</param>
        /// <param name="UTMEasting">UTM Eastings in Meters</param>
        /// <param name="Zone">UTM Zone Number</param>
        public static void LatLongtoUTM(double Lat, double Long, out double UTMNorthing, out double UTMEasting, out string Zone)
        {
            // WGS84 equatorial radius, WGS84 eccentricity squared and the standard UTM
            // central-meridian scale factor.
            double EquatRadius = 6378137;
            double EccSquared = 0.00669438;
            double k0 = 0.9996;

            //Make sure longitude is between -180d/180d
            Long = Long + 180 - (int)((Long + 180) / 360) * 360 - 180; // -180.00 .. 179.9;

            //Convert to Radians
            double LatRad = Lat * (Math.PI / 180.00);
            // Example: a longitude of 190 becomes 370 - 360 - 180 = -170 on the previous line
            // before it is converted here.
            double LongRad = Long * (Math.PI / 180.00);
            // Zones are 6 degrees wide starting at -180; for example, -97 gives (int)(83 / 6) + 1
            // = 14.
            int ZoneNumber = (int)((Long + 180) / 6) + 1;

            // Standard UTM exception that widens zone 32 over part of southern Norway.
            if (Lat >= 56.0 && Lat < 64.0 && Long >= 3.0 && Long < 12.0)
            {
                ZoneNumber = 32;
            }

            // Special zones for Svalbard
            if (Lat >= 72.0 && Lat < 84.0)
            {
                if (Long >= 0.0 && Long < 9.0)
                {
                    ZoneNumber = 31;
                }
                else if (Long >= 9.0 && Long < 21.0)
                {
                    ZoneNumber = 33;
                }
                else if (Long >= 21.0 && Long < 33.0)
                {
                    ZoneNumber = 35;
                }
                else if (Long >= 33.0 && Long < 42.0)
                {
                    ZoneNumber = 37;
                }
            }
            // For zone 14 this gives 13 * 6 - 180 + 3 = -99, the zone's central meridian.
            double LongOrigin = (ZoneNumber - 1) * 6 - 180 + 3;  //+3 puts origin in middle of zone
            double LongOriginRad = LongOrigin * (Math.PI / 180.00);

            //compute the UTM Zone from the latitude and longitude
            Zone = ZoneNumber.ToString() + UTMLetterDesignator(Lat);

            double EccPrimeSquared = (EccSquared) / (1 - EccSquared);
            // N is the radius of curvature in the prime vertical; T, C and A are the usual series
            // terms, with A being the longitude offset from the central meridian scaled by
            // cos(lat).
            double N = EquatRadius / Math.Sqrt(1 - EccSquared * Math.Sin(LatRad) * Math.Sin(LatRad));
            double T = Math.Tan(LatRad) * Math.Tan(LatRad);
            double C = EccPrimeSquared * Math.Cos(LatRad) * Math.Cos(LatRad);
            double A = Math.Cos(LatRad) * (LongRad - LongOriginRad);

            // M is the meridional arc length from the equator to this latitude, computed as a
            // series in the eccentricity.
            double M = EquatRadius * ((1 - EccSquared / 4 - 3 * EccSquared * EccSquared / 64 - 5 * EccSquared * EccSquared * EccSquared / 256) * LatRad - (3 * EccSquared / 8 + 3 * EccSquared * EccSquared / 32 + 45 * EccSquared * EccSquared * EccSquared / 1024) * Math.Sin(2 * LatRad) + (15 * EccSquared * EccSquared / 256 + 45 * EccSquared * EccSquared * EccSquared / 1024) * Math.Sin(4 * LatRad) - (35 * EccSquared * EccSquared * EccSquared / 3072) * Math.Sin(6 * LatRad));

            // Adds a false easting of 500000 m so that eastings stay positive west of the central
            // meridian.
            UTMEasting = (k0 * N * (A + (1 - T + C) * A * A * A / 6 + (5 - 18 * T + T * T + 72 * C - 58 * EccPrimeSquared) * A * A * A * A * A / 120) + 500000.0);
            UTMNorthing = (k0 * (M + N * Math.Tan(LatRad) * (A * A / 2 + (5 - T + 9 * C + 4 * C * C) * A * A * A * A / 24 + (61 - 58 * T + T * T + 600 * C - 330 * EccPrimeSquared) * A * A * A * A * A * A / 720)));

            // In the southern hemisphere the standard false northing of 10,000,000 m keeps
            // northings positive.
            if (Lat < 0)
            {
                UTMNorthing = UTMNorthing + 10000000.0;
            }
        }

        private static char UTMLetterDesignator(double Lat)
        {
            return (84 >= Lat && Lat >= 72) ? 'X' :
                (72 > Lat && Lat >= 64) ? 'W' :
                (64 > Lat && Lat >= 56) ? 'V' :
                (56 > Lat && Lat >= 48) ? 'U' :
                (48 > Lat && Lat >= 40) ? 'T' :
                (40 > Lat && Lat >= 32) ? 'S' :
                (32 > Lat && Lat >= 24) ? 'R' :
                (24 > Lat && Lat >= 16) ? 'Q' :
                (16 > Lat && Lat >= 8) ? 'P' :
                (8 > Lat && Lat >= 0) ? 'N' :
                (0 > Lat && Lat >= -8) ? 'M' :
                (-8 > Lat && Lat >= -16) ? 'L' :
                (-16 > Lat && Lat >= -24) ? 'K' :
                (-24 > Lat && Lat >= -32) ? 'J' :
                (-32 > Lat && Lat >= -40) ? 'H' :
                (-40 > Lat && Lat >= -48) ? 'G' :
                (-48 > Lat && Lat >= -56) ? 'F' :
                (-56 > Lat && Lat >= -64) ? 'E' :
                (-64 > Lat && Lat >= -72) ? 'D' :
                (-72 > Lat && Lat >= -80) ? 'C' : 'Z'; // This is error flag to show that the Latitude is outside UTM limits	
        }
        #endregion


    }
}
