/*
 * Describes a rectangular latitude/longitude area by its southwest and northeast corners and
 * converts its extents in degrees into feet. The constructor gets the feet-per-degree factors from
 * the converter once, at the box's midpoint latitude, so every later size in feet uses that single
 * scale. The width in degrees wraps across the 180 degree longitude line, but the height does not.
 * CloneWithBuffer builds a larger box, and that box recomputes its own factors.
 */
namespace Dravotix.MADS.GeoCoordinates
{
    public class GeoCoordinateBox
    {
        private GeoCoordinate _SouthwestCorner;
        private GeoCoordinate _NorthEastCorner;

        private double _FeetPerDegreeLatitude;
        private double _FeetPerDegreeLongitude;

        public GeoCoordinateBox(GeoCoordinate southWestCorner, GeoCoordinate northEastCorner)
        {
            _SouthwestCorner = southWestCorner;
            _NorthEastCorner = northEastCorner;
            // MidpointLatitude reads the corner fields, so the corners must be assigned before
            // these two calls, and the stored factors never change afterward.
            _FeetPerDegreeLatitude = GeoCoordinateConverter.GetFeetPerDegreeLatitude(MidpointLatitude);
            _FeetPerDegreeLongitude = GeoCoordinateConverter.GetFeetPerDegreeLongitude(MidpointLatitude);
        }

        public GeoCoordinate SouthwestCorner
        {
            get
            {
                return _SouthwestCorner;
            }
        }

        public GeoCoordinate NorthEastCorner
        {
            get
            {
                return _NorthEastCorner;
            }
        }

        public double FeetPerDegreeLatitude
        {
            get
            {
                return _FeetPerDegreeLatitude;
            }
        }

        public double FeetPerDegreeLongitude
        {
            get
            {
                return _FeetPerDegreeLongitude;
            }
        }

        public double EastMostLongitude
        {
            get { return NorthEastCorner.Longitude; }
        }

        public double WestMostLongitude
        {
            get { return SouthwestCorner.Longitude; }
        }

        public double NorthMostLatitude
        {
            get { return NorthEastCorner.Latitude; }
        }

        public double SouthMostLatitude
        {
            get { return SouthwestCorner.Latitude; }
        }

        /// <summary>
        /// Width entile Box in Degrees of Longitude
        /// </summary>
        public double WidthInDegreesLongitude
        {
            get
            {
                double result = NorthEastCorner.Longitude - SouthwestCorner.Longitude;
                // This handles a box that crosses the 180th meridian: with west at 170 and east at
                // -170 the difference is -340, and adding 360 gives 20 degrees.
                if (result < 0)
                {
                    result += 360;
                }
                return result;
            }
        }

        /// <summary>
        /// Height entire Box in Degrees of Latitude
        /// </summary>
        public double HeightInDegreesLatitude
        {
            // There is no wrap correction here, so swapped corners give a negative height and
            // therefore a negative HeightInFeet.
            get { return NorthEastCorner.Latitude - SouthwestCorner.Latitude; }
        }

        /// <summary>
        /// Midpoint Latitude of entire Box, used for determining its width
        /// and height in feet
        /// </summary>
        public double MidpointLatitude
        {
            get
            {
                return (NorthEastCorner.Latitude + SouthwestCorner.Latitude) / 2;
            }
        }

        public double WidthInFeet
        {
            get
            {
                // This uses the longitude factor taken at the midpoint latitude, so in a tall box
                // the edge nearer a pole is really narrower in feet than this value.
                return WidthInDegreesLongitude * FeetPerDegreeLongitude;
            }
        }

        public double HeightInFeet
        {
            get
            {
                return HeightInDegreesLatitude * FeetPerDegreeLatitude;
            }
        }

        public GeoCoordinateBox CloneWithBuffer(double heightBufferDegreesLatitude, double widthBufferDegreesLongitude)
        {
            // Each buffer is applied on both sides, so latitude 10..20 with a buffer of 1 becomes
            // 9..21 and the midpoint stays at 15. Longitudes are not normalized back into the
            // -180..180 range.
            GeoCoordinate newSouthWest = new GeoCoordinate(
                SouthwestCorner.Latitude - heightBufferDegreesLatitude,
                SouthwestCorner.Longitude - widthBufferDegreesLongitude);
            GeoCoordinate newNorthEast = new GeoCoordinate(
                NorthEastCorner.Latitude + heightBufferDegreesLatitude,
                NorthEastCorner.Longitude + widthBufferDegreesLongitude);
            return new GeoCoordinateBox(newSouthWest, newNorthEast);
        }
    }
}
