/*
 * Gives the length of one degree of latitude and of one degree of longitude, in feet, at a given
 * latitude, using cosine series in meters that are then scaled by FeetPerMeter.
 */
using System;

namespace Dravotix.MADS.GeoCoordinates
{
    public class GeoCoordinateConverter
    {
        public GeoCoordinateConverter()
        {
        }

        public static double GetFeetPerDegreeLatitude(double atDegreesLatitude)
        {
            // Formula for Feet Per Degree Latitude was obtained from here:
            // http://www.csgnetwork.com/degreelenllavcalc.html
            double latRadians = DegreesToRadians(atDegreesLatitude);
            // At latitude 0 every cosine is 1, so the series sums to 110574.2727 meters before it
            // is converted to feet.
            return
                (111132.92 +
                 -559.82 * Math.Cos((2 * latRadians)) +
                 1.175 * Math.Cos((4 * latRadians)) +
                 -0.0023 * Math.Cos((6 * latRadians))) *
                FeetPerMeter;
        }

        public static double GetFeetPerDegreeLongitude(double atDegreesLatitude)
        {
            // Formula for Feet Per Degree Longitude was obtained from here:
            // http://www.csgnetwork.com/degreelenllavcalc.html
            double latRadians = DegreesToRadians(atDegreesLatitude);
            // The cosine terms shrink the result toward zero near the poles: at 90 degrees every
            // term is the cosine of an odd multiple of 90 degrees, so the result is about 0 feet.
            return
                (111412.84 * Math.Cos(latRadians) +
                 -93.5 * Math.Cos((3 * latRadians)) +
                 0.118 * Math.Cos((5 * latRadians))) *
                FeetPerMeter;
        }

        public const double FeetPerMeter = 3.2808399;

        private static double DegreesToRadians(double degrees)
        {
            return degrees * (Math.PI / 180);
        }
    }
}
