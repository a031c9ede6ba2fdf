// Stand-in for the drawing-database API's geometry library (the CAD's, not shipped here): points,
// vectors and matrices with real maths, only the members the parts call.
using System;
using System.Collections.ObjectModel;
using System.Globalization;

namespace EvnoTec.ZaldeLix.Geometry
{
    /// <summary>
    /// Imitates the drawing-database API's geometry types: 2D and 3D points and vectors, 4x4 affine
    /// matrices, planes and a point collection, all with real arithmetic. The == of points, 3D
    /// vectors and matrices compares within a tolerance and reads the static Tolerance.Global on
    /// each call, so changing that property changes all those comparisons at once. Transforms,
    /// rotations and coordinate-system alignment are built by multiplying matrices, with points
    /// treated as column vectors.
    /// </summary>
    public sealed class Tolerance
    {
        public Tolerance(double equalVector, double equalPoint)
        {
            EqualVector = equalVector;
            EqualPoint = equalPoint;
        }

        public static Tolerance Global { get; set; } = new Tolerance(1e-12, 1e-10);
        public double EqualPoint { get; }
        public double EqualVector { get; }
    }

    public struct Point2d
    {
        public Point2d(double x, double y) { X = x; Y = y; }

        public double X { get; }
        public double Y { get; }
        public static Point2d Origin => new Point2d(0, 0);

        public Vector2d GetVectorTo(Point2d point) => new Vector2d(point.X - X, point.Y - Y);
        public double GetDistanceTo(Point2d point) => GetVectorTo(point).Length;
        public bool IsEqualTo(Point2d a) => IsEqualTo(a, Tolerance.Global);
        public bool IsEqualTo(Point2d a, Tolerance tolerance) => GetDistanceTo(a) <= tolerance.EqualPoint;

        public static bool operator ==(Point2d a, Point2d b) => a.IsEqualTo(b);
        public static bool operator !=(Point2d a, Point2d b) => !a.IsEqualTo(b);
        public static Point2d operator +(Point2d p, Vector2d v) => new Point2d(p.X + v.X, p.Y + v.Y);
        public static Point2d operator -(Point2d p, Vector2d v) => new Point2d(p.X - v.X, p.Y - v.Y);
        public override bool Equals(object obj) => obj is Point2d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode();
        public override string ToString() => ToString(CultureInfo.InvariantCulture);
        public string ToString(IFormatProvider provider) => "(" + X.ToString(provider) + "," + Y.ToString(provider) + ")";
    }

    public struct Vector2d
    {
        public Vector2d(double x, double y) { X = x; Y = y; }

        public double X { get; }
        public double Y { get; }
        public double Length => Math.Sqrt(X * X + Y * Y);

        /// <summary>Angle from the X axis, counter-clockwise, in [0, 2π).</summary>
        public double Angle
        {
            get
            {
                double a = Math.Atan2(Y, X);
                return a < 0 ? a + 2 * Math.PI : a;
            }
        }

        /// <summary>The unsigned angle between the two vectors, in [0, π].</summary>
        public double GetAngleTo(Vector2d vector)
        {
            double len = Length * vector.Length;
            if (len == 0)
                return 0;
            double c = (X * vector.X + Y * vector.Y) / len;
            return Math.Acos(Math.Max(-1, Math.Min(1, c)));
        }

        public static Vector2d operator *(Vector2d v, double f) => new Vector2d(v.X * f, v.Y * f);
        public override string ToString() => "(" + X.ToString(CultureInfo.InvariantCulture) + "," + Y.ToString(CultureInfo.InvariantCulture) + ")";
    }

    public struct Point3d
    {
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public Point3d(double[] xyz) : this(xyz[0], xyz[1], xyz.Length > 2 ? xyz[2] : 0) { }

        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public static Point3d Origin => new Point3d(0, 0, 0);

        public Vector3d GetVectorTo(Point3d point) => new Vector3d(point.X - X, point.Y - Y, point.Z - Z);
        public double DistanceTo(Point3d point) => GetVectorTo(point).Length;
        public Vector3d GetAsVector() => new Vector3d(X, Y, Z);
        public double[] ToArray() => new[] { X, Y, Z };

        public Point3d TransformBy(Matrix3d m)
        {
            return new Point3d(
                m[0, 0] * X + m[0, 1] * Y + m[0, 2] * Z + m[0, 3],
                m[1, 0] * X + m[1, 1] * Y + m[1, 2] * Z + m[1, 3],
                m[2, 0] * X + m[2, 1] * Y + m[2, 2] * Z + m[2, 3]);
        }

        /// <summary>The point's coordinates in the plane's own 2D system.</summary>
        public Point2d Convert2d(Plane plane)
        {
            Vector3d d = plane.PointOnPlane.GetVectorTo(this);
            return new Point2d(d.DotProduct(plane.XAxis), d.DotProduct(plane.YAxis));
        }

        public bool IsEqualTo(Point3d a) => IsEqualTo(a, Tolerance.Global);
        public bool IsEqualTo(Point3d a, Tolerance tolerance) => DistanceTo(a) <= tolerance.EqualPoint;

        public static bool operator ==(Point3d a, Point3d b) => a.IsEqualTo(b);
        public static bool operator !=(Point3d a, Point3d b) => !a.IsEqualTo(b);
        public static Point3d operator +(Point3d p, Vector3d v) => new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);
        public static Point3d operator -(Point3d p, Vector3d v) => new Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z);
        public static Vector3d operator -(Point3d a, Point3d b) => b.GetVectorTo(a);
        public override bool Equals(object obj) => obj is Point3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        public override string ToString() => ToString(CultureInfo.InvariantCulture);
        public string ToString(IFormatProvider provider) =>
            "(" + X.ToString(provider) + "," + Y.ToString(provider) + "," + Z.ToString(provider) + ")";
    }

    public struct Vector3d
    {
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }

        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public static Vector3d XAxis => new Vector3d(1, 0, 0);
        public static Vector3d YAxis => new Vector3d(0, 1, 0);
        public static Vector3d ZAxis => new Vector3d(0, 0, 1);
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);

        public double DotProduct(Vector3d v) => X * v.X + Y * v.Y + Z * v.Z;
        public Vector3d CrossProduct(Vector3d v) => new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);

        public Vector3d GetNormal()
        {
            double len = Length;
            return len == 0 ? this : new Vector3d(X / len, Y / len, Z / len);
        }

        public Vector3d Negate() => new Vector3d(-X, -Y, -Z);

        public Vector3d TransformBy(Matrix3d m)
        {
            return new Vector3d(
                m[0, 0] * X + m[0, 1] * Y + m[0, 2] * Z,
                m[1, 0] * X + m[1, 1] * Y + m[1, 2] * Z,
                m[2, 0] * X + m[2, 1] * Y + m[2, 2] * Z);
        }

        public bool IsEqualTo(Vector3d a) => IsEqualTo(a, Tolerance.Global);
        public bool IsEqualTo(Vector3d a, Tolerance tolerance) =>
            new Vector3d(X - a.X, Y - a.Y, Z - a.Z).Length <= tolerance.EqualVector;

        public static Vector3d operator +(Vector3d a, Vector3d b) => new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static Vector3d operator -(Vector3d a, Vector3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Vector3d operator -(Vector3d a) => a.Negate();
        public static Vector3d operator *(Vector3d v, double f) => new Vector3d(v.X * f, v.Y * f, v.Z * f);
        public static Vector3d operator *(double f, Vector3d v) => v * f;
        public static bool operator ==(Vector3d a, Vector3d b) => a.IsEqualTo(b);
        public static bool operator !=(Vector3d a, Vector3d b) => !a.IsEqualTo(b);
        public override bool Equals(object obj) => obj is Vector3d v && v == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        public override string ToString() => ToString(CultureInfo.InvariantCulture);
        public string ToString(IFormatProvider provider) =>
            "(" + X.ToString(provider) + "," + Y.ToString(provider) + "," + Z.ToString(provider) + ")";
    }

    /// <summary>A 4x4 affine matrix, row-major; a point is a column vector (p' = M p).</summary>
    public unsafe struct Matrix3d
    {
        private fixed double m_data[16];
        private bool m_set;

        public Matrix3d(double[] data)
        {
            m_set = true;
            for (int i = 0; i < 16; i++)
                m_data[i] = data[i];
        }

        public double this[int row, int column]
        {
            get
            {
                // A default(Matrix3d) reads as the identity.
                if (!m_set)
                    return row == column ? 1 : 0;
                return m_data[row * 4 + column];
            }
        }

        public static Matrix3d Identity => new Matrix3d(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 });

        public double[] ToArray()
        {
            double[] a = new double[16];
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++)
                    a[r * 4 + c] = this[r, c];
            return a;
        }

        public static Matrix3d Displacement(Vector3d v) =>
            new Matrix3d(new double[] { 1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z, 0, 0, 0, 1 });

        public static Matrix3d Scaling(double f, Point3d center)
        {
            return new Matrix3d(new double[] {
                f, 0, 0, center.X * (1 - f), 0, f, 0, center.Y * (1 - f), 0, 0, f, center.Z * (1 - f), 0, 0, 0, 1 });
        }

        /// <summary>Rotation by an angle (right hand) about an axis through a center point.</summary>
        public static Matrix3d Rotation(double angle, Vector3d axis, Point3d center)
        {
            Vector3d u = axis.GetNormal();
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            double[] r = {
                t * u.X * u.X + c, t * u.X * u.Y - s * u.Z, t * u.X * u.Z + s * u.Y, 0,
                t * u.X * u.Y + s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z - s * u.X, 0,
                t * u.X * u.Z - s * u.Y, t * u.Y * u.Z + s * u.X, t * u.Z * u.Z + c, 0,
                0, 0, 0, 1 };
            Matrix3d rot = new Matrix3d(r);
            return Displacement(center.GetAsVector()) * rot * Displacement(center.GetAsVector().Negate());
        }

        /// <summary>The matrix whose columns are the axes and whose translation is the origin.</summary>
        private static Matrix3d FromAxes(Point3d o, Vector3d x, Vector3d y, Vector3d z) =>
            new Matrix3d(new double[] { x.X, y.X, z.X, o.X, x.Y, y.Y, z.Y, o.Y, x.Z, y.Z, z.Z, o.Z, 0, 0, 0, 1 });

        /// <summary>Maps the first coordinate system onto the second.</summary>
        public static Matrix3d AlignCoordinateSystem(Point3d fromOrigin, Vector3d fromXAxis, Vector3d fromYAxis, Vector3d fromZAxis,
                                                     Point3d toOrigin, Vector3d toXAxis, Vector3d toYAxis, Vector3d toZAxis)
        {
            return FromAxes(toOrigin, toXAxis, toYAxis, toZAxis) * FromAxes(fromOrigin, fromXAxis, fromYAxis, fromZAxis).Inverse();
        }

        public CoordinateSystem3d CoordinateSystem3d =>
            new CoordinateSystem3d(new Point3d(this[0, 3], this[1, 3], this[2, 3]),
                new Vector3d(this[0, 0], this[1, 0], this[2, 0]), new Vector3d(this[0, 1], this[1, 1], this[2, 1]));

        public static Matrix3d operator *(Matrix3d a, Matrix3d b)
        {
            double[] r = new double[16];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                {
                    double sum = 0;
                    for (int k = 0; k < 4; k++)
                        sum += a[i, k] * b[k, j];
                    r[i * 4 + j] = sum;
                }
            return new Matrix3d(r);
        }

        public Matrix3d PreMultiplyBy(Matrix3d left) => left * this;
        public Matrix3d PostMultiplyBy(Matrix3d right) => this * right;

        /// <summary>The inverse by Gauss-Jordan elimination; a singular matrix throws.</summary>
        public Matrix3d Inverse()
        {
            double[,] a = new double[4, 8];
            for (int r = 0; r < 4; r++)
            {
                for (int c = 0; c < 4; c++)
                    a[r, c] = this[r, c];
                a[r, r + 4] = 1;
            }
            for (int col = 0; col < 4; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < 4; r++)
                    if (Math.Abs(a[r, col]) > Math.Abs(a[pivot, col]))
                        pivot = r;
                if (Math.Abs(a[pivot, col]) < 1e-300)
                    throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable, "singular matrix");
                for (int c = 0; c < 8; c++)
                {
                    double t = a[col, c]; a[col, c] = a[pivot, c]; a[pivot, c] = t;
                }
                double p = a[col, col];
                for (int c = 0; c < 8; c++)
                    a[col, c] /= p;
                for (int r = 0; r < 4; r++)
                {
                    if (r == col || a[r, col] == 0)
                        continue;
                    double f = a[r, col];
                    for (int c = 0; c < 8; c++)
                        a[r, c] -= f * a[col, c];
                }
            }
            double[] inv = new double[16];
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++)
                    inv[r * 4 + c] = a[r, c + 4];
            return new Matrix3d(inv);
        }

        public bool IsEqualTo(Matrix3d b, Tolerance tolerance)
        {
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++)
                    if (Math.Abs(this[r, c] - b[r, c]) > tolerance.EqualVector * 1e3)
                        return false;
            return true;
        }

        public static bool operator ==(Matrix3d a, Matrix3d b) => a.IsEqualTo(b, Tolerance.Global);
        public static bool operator !=(Matrix3d a, Matrix3d b) => !(a == b);
        public override bool Equals(object obj) => obj is Matrix3d m && m == this;
        public override int GetHashCode() => this[0, 3].GetHashCode() ^ this[1, 3].GetHashCode();
        public override string ToString() => ToString(CultureInfo.InvariantCulture);

        public string ToString(IFormatProvider provider)
        {
            var sb = new System.Text.StringBuilder("(");
            for (int r = 0; r < 4; r++)
            {
                sb.Append(r == 0 ? "(" : ",(");
                for (int c = 0; c < 4; c++)
                    sb.Append(c == 0 ? "" : ",").Append(this[r, c].ToString(provider));
                sb.Append(")");
            }
            return sb.Append(")").ToString();
        }
    }

    public struct CoordinateSystem3d
    {
        public CoordinateSystem3d(Point3d origin, Vector3d xAxis, Vector3d yAxis)
        {
            Origin = origin;
            Xaxis = xAxis;
            Yaxis = yAxis;
        }

        public Point3d Origin { get; }
        public Vector3d Xaxis { get; }
        public Vector3d Yaxis { get; }
        public Vector3d Zaxis => Xaxis.CrossProduct(Yaxis);
    }

    public class Plane
    {
        /// <summary>The world XY plane.</summary>
        public Plane() : this(Point3d.Origin, Vector3d.ZAxis) { }

        public Plane(Point3d origin, Vector3d normal)
        {
            PointOnPlane = origin;
            Normal = normal.GetNormal();
            Vector3d refAxis = Math.Abs(Normal.X) < 0.015625 && Math.Abs(Normal.Y) < 0.015625 ? Vector3d.YAxis : Vector3d.ZAxis;
            XAxis = refAxis.CrossProduct(Normal).GetNormal();
            YAxis = Normal.CrossProduct(XAxis).GetNormal();
        }

        public Point3d PointOnPlane { get; }
        public Vector3d Normal { get; }
        internal Vector3d XAxis { get; }
        internal Vector3d YAxis { get; }
    }

    public class Point3dCollection : Collection<Point3d>
    {
        public Point3dCollection() { }
        public Point3dCollection(Point3d[] points) { foreach (Point3d p in points) Add(p); }
        public Point3d[] ToArray() { Point3d[] a = new Point3d[Count]; CopyTo(a, 0); return a; }
    }

    /// <summary>
    /// Empty in this stub, unlike the library's Curve3d, which has members of its own for working
    /// with curves.
    /// </summary>
    public abstract class Curve3d
    {
    }
}
