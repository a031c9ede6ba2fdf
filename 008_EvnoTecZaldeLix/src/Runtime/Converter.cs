/*
 * Converts angles and distances between doubles and text using the drawing's unit settings.
 * Format, precision and angle base come from system variables read through
 * Application.GetSystemVariable, with a fixed fallback whenever a variable returns null. An angle
 * is either raw, meaning radians counter-clockwise from east, or drawing-relative, meaning
 * measured from ANGBASE in the ANGDIR direction; FromRaw and ToRaw convert between the two around
 * FormatAngle and ParseAngle. Distances are in drawing units, which the feet-and-inches formats
 * treat as inches.
 */
using System;
using System.Globalization;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.Runtime {
    public sealed class Converter {
        // Methods
        private Converter() {
        }

        public static string AngleToString(double value) {
            // The Current format and a precision of -1 make the full overload take both values
            // from the drawing.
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
            // Unlike StringToAngle, the parsed value is returned without ToRaw, so ANGBASE and
            // ANGDIR are not applied.
            return ParseAngle(value, Resolve(units));
        }

        /// <summary>
        /// An angle as text: measured from the base angle (ANGBASE) in the drawing's direction
        /// (ANGDIR), in the format and with the precision given (Current and -1 take the drawing's).
        /// </summary>
        public static string AngleToString(double value, AngularUnitFormat format, int precision) {
            // FromRaw is applied first, so FormatAngle always receives the drawing-relative angle.
            return RawAngleToString(FromRaw(value), format, precision);
        }

        /// <summary>An angle as text, taken as it is: 0 is east, counter-clockwise.</summary>
        public static string RawAngleToString(double value, AngularUnitFormat format, int precision) {
            format = Resolve(format);
            // A negative precision means the drawing's AUPREC, or 0 when that variable is
            // unavailable.
            if (precision < 0)
                precision = Variable("AUPREC", 0);
            return FormatAngle(value, format, precision);
        }

        public static double StringToAngle(string value, AngularUnitFormat format) {
            // The text is read as a drawing-relative angle and then turned back into a raw one.
            return ToRaw(ParseAngle(value, Resolve(format)));
        }

        public static string DistanceToString(double value, DistanceUnitFormat format, int precision) {
            if (format == DistanceUnitFormat.Current)
                format = (DistanceUnitFormat)Variable("LUNITS", (int)DistanceUnitFormat.Decimal);
            if (precision < 0)
                precision = Variable("LUPREC", 4);
            CultureInfo ci = CultureInfo.InvariantCulture;
            switch (format) {
                case DistanceUnitFormat.Scientific:
                    // Precision 2 builds the pattern "0.00E+00", so 1234.5 becomes "1.23E+03".
                    return value.ToString("0." + new string('0', precision) + "E+00", ci).Replace("0.E", "0E");
                case DistanceUnitFormat.Engineering: {
                    string sign = value < 0 ? "-" : "";
                    // The value is rounded before it is split, so 15.5 at precision 2 gives 1 foot
                    // and 3.50 inches, written 1'-3.50", and 11.999 rounds up to 12 and prints as
                    // 1 foot.
                    double v = Math.Round(Math.Abs(value), precision);
                    double feet = Math.Floor(v / 12);
                    return sign + feet.ToString(ci) + "'-" + (v - feet * 12).ToString("F" + precision, ci) + "\"";
                }
                case DistanceUnitFormat.Architectural: {
                    string sign = value < 0 ? "-" : "";
                    // Precision 4 means sixteenths: 15.5 becomes 248 sixteenths, 1 foot uses 192
                    // of them, and the 56 left reduce to 3 1/2, giving 1'-3 1/2". Rounding first
                    // turns 11.99 into 192 sixteenths, written 1'-0".
                    int den = 1 << precision;
                    long units = (long)Math.Round(Math.Abs(value) * den);
                    long feet = units / (12L * den);
                    return sign + feet.ToString(ci) + "'-" + Fraction(units - feet * 12 * den, den) + "\"";
                }
                case DistanceUnitFormat.Fractional: {
                    int den = 1 << precision;
                    long units = (long)Math.Round(Math.Abs(value) * den);
                    // The sign is applied to the text, and the count of 1/den units comes from the
                    // absolute value; 3.75 at precision 2 gives 15 quarters, written 3 3/4.
                    return (value < 0 ? "-" : "") + Fraction(units, den);
                }
                default:
                    // Decimal and any other value print as fixed-point with precision digits.
                    return value.ToString("F" + precision, ci);
            }
        }

        /// <summary>
        /// Reads a distance written in any of the unit formats: decimal or scientific numbers,
        /// feet and inches (1'-3.5" or 1'-3 1/2"), and whole-and-fraction numbers (3 1/2).
        /// </summary>
        public static double StringToDistance(string value, DistanceUnitFormat format) {
            // The format argument does not affect parsing. For -1'-3 1/2", the leading minus is
            // taken off, the 1 before the quote gives 12, and the inch part 3 1/2 adds 3.5, so the
            // result is -15.5.
            string text = value.Trim();
            bool negative = text.StartsWith("-", StringComparison.Ordinal);
            if (negative)
                text = text.Substring(1).Trim();
            double result;
            int foot = text.IndexOf('\'');
            if (foot >= 0) {
                result = 12 * ParseNumber(text.Substring(0, foot));
                // The hyphen that separates feet from inches and the closing inch mark are both
                // stripped, so 1' and 1'-0" both read as 12.
                string inches = text.Substring(foot + 1).Trim().TrimStart('-').Trim().TrimEnd('"').Trim();
                if (inches.Length > 0)
                    result += ParseFraction(inches);
            } else {
                result = ParseFraction(text.TrimEnd('"'));
            }
            return negative ? -result : result;
        }

        private static int Variable(string name, int fallback) {
            object v = EvnoTec.ZaldeLix.ApplicationServices.Application.GetSystemVariable(name);
            // A value that is present but cannot be turned into an int makes Convert.ToInt32 throw
            // instead of using the fallback.
            return v == null ? fallback : Convert.ToInt32(v, CultureInfo.InvariantCulture);
        }

        private static AngularUnitFormat Resolve(AngularUnitFormat format) {
            return format == AngularUnitFormat.Current ? (AngularUnitFormat)Variable("AUNITS", 0) : format;
        }

        private static double Normalize(double a) {
            // The C# remainder keeps the sign of its input, so negatives are shifted up by one
            // turn: -π/2 becomes 3π/2, and 5π/2 and 2π become π/2 and 0.
            a %= 2 * Math.PI;
            return a < 0 ? a + 2 * Math.PI : a;
        }

        private static double AngBase() {
            object b = EvnoTec.ZaldeLix.ApplicationServices.Application.GetSystemVariable("ANGBASE");
            return b == null ? 0 : Convert.ToDouble(b, CultureInfo.InvariantCulture);
        }

        private static double FromRaw(double raw) {
            // With ANGBASE π/2 and ANGDIR 1 (clockwise), raw 0 gives -π/2, which is negated to
            // π/2, so east reads as 90° clockwise from the base. ToRaw reverses this: -π/2 plus
            // the base gives 0.
            double a = raw - AngBase();
            return Normalize(Variable("ANGDIR", 0) == 1 ? -a : a);
        }

        private static double ToRaw(double angle) {
            return Normalize(AngBase() + (Variable("ANGDIR", 0) == 1 ? -angle : angle));
        }

        private static string FormatAngle(double radians, AngularUnitFormat format, int precision) {
            CultureInfo ci = CultureInfo.InvariantCulture;
            // Input is normalized first, so every format prints an angle in the range 0 up to but
            // not including one full turn.
            double a = Normalize(radians);
            switch (format) {
                case AngularUnitFormat.Radians:
                    return a.ToString("F" + precision, ci) + "r";
                case AngularUnitFormat.Grads:
                    return (a * 200 / Math.PI).ToString("F" + precision, ci) + "g";
                case AngularUnitFormat.DegreesMinutesSeconds:
                    return Dms(a * 180 / Math.PI, precision);
                case AngularUnitFormat.Surveyor: {
                    // A bearing: the angle away from north or south, toward east or west.
                    double deg = a * 180 / Math.PI;
                    // Angles within 1e-9 degrees of a cardinal direction print as a single letter.
                    if (Math.Abs(deg) < 1e-9 || Math.Abs(deg - 360) < 1e-9) return "E";
                    if (Math.Abs(deg - 90) < 1e-9) return "N";
                    if (Math.Abs(deg - 180) < 1e-9) return "W";
                    if (Math.Abs(deg - 270) < 1e-9) return "S";
                    // The offset is measured from north (90°) or south (270°): 30° gives N 60d E,
                    // 200° gives S 70d W, and 350° gives S 80d E.
                    string ns = deg < 180 ? "N" : "S";
                    double from = deg < 180 ? 90 : 270;
                    string ew = (deg < 90 || deg > 270) ? "E" : "W";
                    return ns + " " + Dms(Math.Abs(deg - from), precision) + " " + ew;
                }
                default:
                    return (a * 180 / Math.PI).ToString("F" + precision, ci);
            }
        }

        /// <summary>Degrees, minutes and seconds: precision 0 gives degrees, 1-2 minutes, 3-4 seconds, more gives decimals of seconds.</summary>
        private static string Dms(double degrees, int precision) {
            CultureInfo ci = CultureInfo.InvariantCulture;
            if (precision <= 0)
                return Math.Round(degrees).ToString(ci) + "d";
            if (precision <= 2) {
                // Rounding to whole minutes before splitting means 45.5 gives 2730 minutes,
                // written 45d30', and a value that rounds up never prints 60'.
                long minutes = (long)Math.Round(degrees * 60);
                return (minutes / 60).ToString(ci) + "d" + (minutes % 60).ToString(ci) + "'";
            }
            // Precision 3 or 4 gives whole seconds, and each step above 4 adds one decimal;
            // 45.5041667° at precision 4 becomes 163815 seconds, written 45d30'15".
            int decimals = Math.Max(0, precision - 4);
            double scale = Math.Pow(10, decimals);
            double totalSeconds = Math.Round(degrees * 3600 * scale) / scale;
            // The tiny offset stops a total that sits just below an exact degree or minute
            // boundary from flooring one unit short.
            long d = (long)Math.Floor(totalSeconds / 3600 + 1e-12);
            double rest = totalSeconds - d * 3600;
            long m = (long)Math.Floor(rest / 60 + 1e-12);
            double sec = rest - m * 60;
            return d.ToString(ci) + "d" + m.ToString(ci) + "'" + sec.ToString("F" + decimals, ci) + "\"";
        }

        /// <summary>Reads an angle in any format: 45, 45d30'15", 50g, 0.78r, N 45d E; a bare number is in the given format's unit.</summary>
        private static double ParseAngle(string value, AngularUnitFormat format) {
            // Upper-casing lets "n 45d e" and "0.5r" parse the same as their capitalized forms.
            string text = value.Trim().ToUpperInvariant();
            if (text.Length == 0)
                throw new FormatException("empty angle");
            if (text == "N") return Math.PI / 2;
            if (text == "S") return 3 * Math.PI / 2;
            if (text == "E") return 0;
            if (text == "W") return Math.PI;
            if ((text[0] == 'N' || text[0] == 'S') && (text.EndsWith("E", StringComparison.Ordinal) || text.EndsWith("W", StringComparison.Ordinal))) {
                // The text between the leading N or S and the trailing E or W is read as degrees;
                // for N 45D E the offset 45 gives 90 - 45 = 45°, and S 30D W gives 270 - 30 =
                // 240°, both as raw radians.
                double off = ParseAngle(text.Substring(1, text.Length - 2), AngularUnitFormat.Degrees) * 180 / Math.PI;
                bool north = text[0] == 'N', east = text[text.Length - 1] == 'E';
                double deg = north ? (east ? 90 - off : 90 + off) : (east ? 270 + off : 270 - off);
                return Normalize(deg * Math.PI / 180);
            }
            if (text.EndsWith("R", StringComparison.Ordinal))
                return ParseNumber(text.TrimEnd('R'));
            if (text.EndsWith("G", StringComparison.Ordinal))
                return ParseNumber(text.TrimEnd('G')) * Math.PI / 200;
            // Degrees come before D, minutes before ', and whatever remains is seconds; 45D30'15"
            // gives 45 + 30/60 + 15/3600. Any part that is absent counts as zero.
            if (text.IndexOf('D') >= 0 || text.IndexOf('\'') >= 0 || text.IndexOf('"') >= 0) {
                double deg = 0;
                int d = text.IndexOf('D');
                if (d >= 0) { deg = ParseNumber(text.Substring(0, d)); text = text.Substring(d + 1); }
                int m = text.IndexOf('\'');
                if (m >= 0) { deg += ParseNumber(text.Substring(0, m)) / 60; text = text.Substring(m + 1); }
                text = text.TrimEnd('"');
                if (text.Length > 0) deg += ParseNumber(text) / 3600;
                return deg * Math.PI / 180;
            }
            double n = ParseNumber(text);
            // A bare number follows the given format; Degrees, DMS and Surveyor all fall to the
            // degrees case.
            switch (format) {
                case AngularUnitFormat.Radians: return n;
                case AngularUnitFormat.Grads: return n * Math.PI / 200;
                default: return n * Math.PI / 180;
            }
        }

        private static double ParseNumber(string text) {
            // Invariant culture means only "." works as the decimal mark; bad text throws
            // FormatException.
            return double.Parse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>"3", "3.5", "1/2" or "3 1/2" (also "3-1/2").</summary>
        private static double ParseFraction(string text) {
            text = text.Trim();
            int slash = text.IndexOf('/');
            if (slash < 0)
                return ParseNumber(text);
            // Each hyphen becomes a space, one character for one, so the slash index stays valid;
            // "3-1/2" then splits into whole 3 and numerator 1, giving 3.5, while "1/2" has a
            // single part and gives 0.5.
            text = text.Replace('-', ' ');
            string[] parts = text.Substring(0, slash).Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            double whole = parts.Length > 1 ? ParseNumber(parts[0]) : 0;
            double numerator = ParseNumber(parts[parts.Length - 1]);
            return whole + numerator / ParseNumber(text.Substring(slash + 1));
        }

        /// <summary>A count of 1/den units as "whole num/den", reduced; "0" for none.</summary>
        private static string Fraction(long units, int den) {
            long whole = units / den, num = units % den;
            if (num == 0)
                return whole.ToString(CultureInfo.InvariantCulture);
            // Halving is the only reduction done, which fits callers whose den is always a power
            // of two: 8/16 reduces to 1/2.
            while (num % 2 == 0 && den % 2 == 0) { num /= 2; den /= 2; }
            return (whole != 0 ? whole.ToString(CultureInfo.InvariantCulture) + " " : "") + num + "/" + den;
        }

        public static double StringToRawAngle(string value) {
            // The Current format resolves through AUNITS, and the result is raw, with no angle
            // base or direction applied.
            return Converter.StringToRawAngle(value, AngularUnitFormat.Current);
        }
    }
}
