using System;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.Runtime {
    /// <summary>
    /// Static helpers that turn angles and distances into text and back. The one-argument overloads
    /// use the current unit format and pass -1 as precision.
    /// </summary>
    public sealed class Converter {
        // Methods
        private Converter() {
        }

        public static string AngleToString(double value) {
            return Converter.AngleToString(value, AngularUnitFormat.Current, -1);
        }

        public static string DistanceToString(double value) {
            return Converter.DistanceToString(value, DistanceUnitFormat.Current, -1);
        }

        public static string RawAngleToString(double value) {
            return Converter.RawAngleToString(value, AngularUnitFormat.Current, -1);
        }

        public static double StringToAngle(string value) {
            return Converter.StringToAngle(value, AngularUnitFormat.Current);
        }

        public static double StringToDistance(string value) {
            return Converter.StringToDistance(value, DistanceUnitFormat.Current);
        }

        public static double StringToRawAngle(string value, AngularUnitFormat units) {
            return 0d;
        }

        public static double StringToRawAngle(string value) {
            return Converter.StringToRawAngle(value, AngularUnitFormat.Current);
        }
    }
}
