/*
 * Holds a latitude/longitude pair in degrees, fixed when it is constructed, and measures the
 * great-circle distance in feet between two points with the haversine formula.
 */
using System;
using System.Diagnostics;

namespace Dravotix.MADS.GeoCoordinates
{
    [DebuggerDisplay("Latitude: {Latitude}, Longitude: {Longitude}")]
    public struct GeoCoordinate
    {
        private double _Latitude;
        private double _Longitude;

        public double Latitude
        {
            get { return _Latitude; }
        }

        public double Longitude
        {
            get { return _Longitude; }
        }

        public double DistanceToCoordinateInFeet(GeoCoordinate coord)
        {
            double lat1 = ((coord.Latitude) * (Math.PI)) / 180; //latitude 2
            double lat2 = ((Latitude) * (Math.PI)) / 180; //latitude 1
            // These are half-differences in radians, and the sign of dLat and dLon does not matter
            // because both are squared through Sin below.
            double dLat = (lat2 - lat1) / 2; //latitude equation
            double dLon = ((Longitude - coord.Longitude) * Math.PI) / 180 / 2; //longitude equation
            double a = (Math.Pow(Math.Sin(dLat), 2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Pow(Math.Sin(dLon), 2));
            // c is the central angle in radians between the two points, and multiplying it by
            // 20902260 below, which serves as the sphere radius in feet, gives the arc length in
            // feet.
            double c = 2 * Math.Asin(Math.Sqrt(a));

            // Convert result into feet and return
            return 20902260 * c;
        }

        public GeoCoordinate(double lat, double lon)
        {
            this = new GeoCoordinate();
            this._Latitude = lat;
            this._Longitude = lon;
        }

        public override string ToString()
        {
            return string.Format("{0}, {1}", Latitude, Longitude);
        }
    }
}
