// Stand-in for the drawing database's curve entities (the CAD's, not shipped here): lines, circles
// and lightweight polylines with bulge arcs, with real geometry, kept in the plain drawing file.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using EvnoTec.ZaldeLix.Geometry;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    internal static class EntityFileTypes
    {
        /// <summary>Registers the readers of the curve entities when the database library loads.</summary>
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            DrawingFile.Register("LINE", w => new Line(DrawingFile.ParsePoint(w[0]), DrawingFile.ParsePoint(w[1])));
            DrawingFile.Register("CIRCLE", w => new Circle(DrawingFile.ParsePoint(w[0]), Vector3d.ZAxis, Number(w[1])));
            DrawingFile.Register("LWPOLYLINE", Polyline.Read);
        }

        internal static double Number(string text) => double.Parse(text, CultureInfo.InvariantCulture);
        internal static string Text(double value) => value.ToString("R", CultureInfo.InvariantCulture);
    }

    public abstract class Curve : Entity
    {
        public virtual Point3d StartPoint
        {
            get => GetPointAtParameter(StartParam);
            set => throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable);
        }

        public virtual Point3d EndPoint
        {
            get => GetPointAtParameter(EndParam);
            set => throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable);
        }

        public abstract double StartParam { get; }
        public abstract double EndParam { get; }
        public bool Closed => IsClosedCurve;
        protected virtual bool IsClosedCurve => false;

        public abstract Point3d GetPointAtParameter(double value);

        /// <summary>The length along the curve from its start to the parameter.</summary>
        public abstract double GetDistanceAtParameter(double value);

        /// <summary>The parameter at a length along the curve from its start.</summary>
        public abstract double GetParameterAtDistance(double dist);

        /// <summary>The curve as a new spline; a curve that has no spline form throws.</summary>
        public Spline Spline => SplineForm();

        protected virtual Spline SplineForm() => throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable, "no spline form");

        /// <summary>Throws unless the parameter lies on the curve.</summary>
        internal void CheckParameter(double value)
        {
            if (value < StartParam - 1e-9 || value > EndParam + 1e-9)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
        }

        /// <summary>Throws unless the length lies on the curve.</summary>
        internal double CheckDistance(double dist, double length)
        {
            if (dist < -1e-9 || dist > length + 1e-9)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            return Math.Max(0, Math.Min(length, dist));
        }

        /// <summary>The point of the curve nearest to the given one (the curve is not extended).</summary>
        public abstract Point3d GetClosestPointTo(Point3d givenPoint, bool extend);

        internal static Point3d ClosestOnSegment(Point3d a, Point3d b, Point3d p)
        {
            Vector3d d = a.GetVectorTo(b);
            double len2 = d.DotProduct(d);
            if (len2 == 0)
                return a;
            double t = Math.Max(0, Math.Min(1, a.GetVectorTo(p).DotProduct(d) / len2));
            return a + d * t;
        }
    }

    public sealed class Line : Curve, IFileEntity
    {
        private Point3d m_start, m_end;

        public Line() { }

        public Line(Point3d pointer1, Point3d pointer2)
        {
            m_start = pointer1;
            m_end = pointer2;
        }

        public override Point3d StartPoint { get => m_start; set => m_start = value; }
        public override Point3d EndPoint { get => m_end; set => m_end = value; }
        public double Length => m_start.DistanceTo(m_end);
        public override double StartParam => 0;
        public override double EndParam => Length;

        public override Point3d GetPointAtParameter(double value)
        {
            double len = Length;
            return len == 0 ? m_start : m_start + m_start.GetVectorTo(m_end) * (value / len);
        }

        /// <summary>
        /// extend is ignored, so a point past either end gives that end. The real method projects
        /// onto the unbounded line when extend is true.
        /// </summary>
        public override Point3d GetClosestPointTo(Point3d givenPoint, bool extend) => ClosestOnSegment(m_start, m_end, givenPoint);

        /// <summary>A line's parameter is the length from its start.</summary>
        public override double GetDistanceAtParameter(double value)
        {
            CheckParameter(value);
            return value;
        }

        public override double GetParameterAtDistance(double dist) => CheckDistance(dist, Length);

        public override Extents3d? Bounds
        {
            get
            {
                Extents3d e = new Extents3d(m_start, m_start);
                e.AddPoint(m_end);
                return e;
            }
        }

        public override void TransformBy(Matrix3d transform)
        {
            m_start = m_start.TransformBy(transform);
            m_end = m_end.TransformBy(transform);
        }

        protected override void CopyStateFrom(DBObject snapshot)
        {
            base.CopyStateFrom(snapshot);
            m_start = ((Line)snapshot).m_start;
            m_end = ((Line)snapshot).m_end;
        }

        public string FileType => "LINE";
        public IEnumerable<string> FileData() => new[] { DrawingFile.FormatPoint(m_start), DrawingFile.FormatPoint(m_end) };
    }

    public sealed class Circle : Curve, IFileEntity
    {
        public Circle() { Normal = Vector3d.ZAxis; }

        public Circle(Point3d center, Vector3d normal, double radius)
        {
            Center = center;
            Normal = normal;
            Radius = radius;
        }

        public Point3d Center { get; set; }
        public Vector3d Normal { get; set; }
        public double Radius { get; set; }
        public override double StartParam => 0;
        public override double EndParam => 2 * Math.PI;
        protected override bool IsClosedCurve => true;

        /// <summary>
        /// The point is worked out in the XY plane at the center's Z, and Normal is not used,
        /// unlike a real circle, which lies in the plane of its normal.
        /// </summary>
        public override Point3d GetPointAtParameter(double value) =>
            new Point3d(Center.X + Radius * Math.Cos(value), Center.Y + Radius * Math.Sin(value), Center.Z);

        public override Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            Vector3d d = new Vector3d(givenPoint.X - Center.X, givenPoint.Y - Center.Y, 0);
            return d.Length == 0 ? GetPointAtParameter(0) : Center + d * (Radius / d.Length);
        }

        /// <summary>A circle's parameter is the angle from its X axis.</summary>
        public override double GetDistanceAtParameter(double value)
        {
            CheckParameter(value);
            return Radius * value;
        }

        public override double GetParameterAtDistance(double dist) => CheckDistance(dist, 2 * Math.PI * Radius) / Radius;

        public override Extents3d? Bounds =>
            new Extents3d(new Point3d(Center.X - Radius, Center.Y - Radius, Center.Z), new Point3d(Center.X + Radius, Center.Y + Radius, Center.Z));

        /// <summary>
        /// Normal is left as it is and the radius scales by the transformed X axis only, where a
        /// real circle's normal turns with the transform.
        /// </summary>
        public override void TransformBy(Matrix3d transform)
        {
            Radius *= Vector3d.XAxis.TransformBy(transform).Length;
            Center = Center.TransformBy(transform);
        }

        protected override void CopyStateFrom(DBObject snapshot)
        {
            base.CopyStateFrom(snapshot);
            Circle s = (Circle)snapshot;
            Center = s.Center;
            Normal = s.Normal;
            Radius = s.Radius;
        }

        public string FileType => "CIRCLE";
        public IEnumerable<string> FileData() => new[] { DrawingFile.FormatPoint(Center), EntityFileTypes.Text(Radius) };
    }

    /// <summary>A lightweight polyline in the XY plane at an elevation; a segment with a bulge is an arc.</summary>
    public sealed class Polyline : Curve, IFileEntity
    {
        private struct Vertex
        {
            public Point2d Point;
            public double Bulge, StartWidth, EndWidth;
        }

        private List<Vertex> m_vertices = new List<Vertex>();
        private bool m_closed;

        public Polyline() { }
        public Polyline(int vertices) { m_vertices.Capacity = vertices; }

        public int NumberOfVertices => m_vertices.Count;
        public double Elevation { get; set; }
        public new bool Closed { get => m_closed; set => m_closed = value; }
        protected override bool IsClosedCurve => m_closed;
        public override double StartParam => 0;
        public override double EndParam => Math.Max(0, m_closed ? m_vertices.Count : m_vertices.Count - 1);

        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            if (index < 0 || index > m_vertices.Count)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidIndex);
            m_vertices.Insert(index, new Vertex { Point = pt, Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth });
        }

        public void RemoveVertexAt(int index) { m_vertices.RemoveAt(Index(index)); }
        public Point2d GetPoint2dAt(int index) => m_vertices[Index(index)].Point;
        public Point3d GetPoint3dAt(int index) => To3d(GetPoint2dAt(index));
        public double GetBulgeAt(int index) => m_vertices[Index(index)].Bulge;

        public void SetBulgeAt(int index, double bulge)
        {
            Vertex v = m_vertices[Index(index)];
            v.Bulge = bulge;
            m_vertices[index] = v;
        }

        private int Index(int index)
        {
            if (index < 0 || index >= m_vertices.Count)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidIndex);
            return index;
        }

        private Point3d To3d(Point2d p) => new Point3d(p.X, p.Y, Elevation);

        /// <summary>The arc of a bulged segment: center, radius, start angle and signed sweep.</summary>
        private void Arc(int segment, out Point2d center, out double radius, out double start, out double sweep)
        {
            Point2d a = m_vertices[segment].Point, b = m_vertices[(segment + 1) % m_vertices.Count].Point;
            double bulge = m_vertices[segment].Bulge;
            sweep = 4 * Math.Atan(bulge);
            double chord = a.GetDistanceTo(b);
            radius = chord / (2 * Math.Abs(Math.Sin(sweep / 2)));
            // The center lies on the chord's perpendicular, on the left of a->b for a positive bulge.
            double h = radius * Math.Cos(sweep / 2) * Math.Sign(bulge);
            Point2d mid = new Point2d((a.X + b.X) / 2, (a.Y + b.Y) / 2);
            center = new Point2d(mid.X - h * (b.Y - a.Y) / chord, mid.Y + h * (b.X - a.X) / chord);
            start = Math.Atan2(a.Y - center.Y, a.X - center.X);
        }

        public override Point3d GetPointAtParameter(double value)
        {
            if (m_vertices.Count == 0)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            if (value < StartParam || value > EndParam)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            int seg = Math.Min((int)Math.Floor(value), m_vertices.Count - (m_closed ? 1 : 2));
            if (seg < 0)
                return GetPoint3dAt(0);
            double t = value - seg;
            Point2d a = m_vertices[seg].Point, b = m_vertices[(seg + 1) % m_vertices.Count].Point;
            if (m_vertices[seg].Bulge == 0 || a.GetDistanceTo(b) == 0)
                return To3d(new Point2d(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t));
            Arc(seg, out Point2d c, out double r, out double start, out double sweep);
            double ang = start + sweep * t;
            return To3d(new Point2d(c.X + r * Math.Cos(ang), c.Y + r * Math.Sin(ang)));
        }

        private int Segments => m_vertices.Count < 2 ? 0 : (m_closed ? m_vertices.Count : m_vertices.Count - 1);

        private double SegmentLength(int segment)
        {
            Point2d a = m_vertices[segment].Point, b = m_vertices[(segment + 1) % m_vertices.Count].Point;
            if (m_vertices[segment].Bulge == 0 || a.GetDistanceTo(b) == 0)
                return a.GetDistanceTo(b);
            Arc(segment, out Point2d c, out double r, out double start, out double sweep);
            return r * Math.Abs(sweep);
        }

        /// <summary>Parameter i + t is the point t of the way along segment i (by angle on an arc, so by length).</summary>
        public override double GetDistanceAtParameter(double value)
        {
            CheckParameter(value);
            double dist = 0;
            for (int i = 0; i < Segments && i < value; i++)
                dist += SegmentLength(i) * Math.Min(1, value - i);
            return dist;
        }

        public override double GetParameterAtDistance(double dist)
        {
            double left = CheckDistance(dist, Enumerable.Range(0, Segments).Sum(SegmentLength));
            for (int i = 0; i < Segments; i++)
            {
                double len = SegmentLength(i);
                if (left <= len)
                    return i + (len == 0 ? 0 : left / len);
                left -= len;
            }
            return EndParam;
        }

        /// <summary>A polyline of straight segments is a spline of degree 1 through its vertices.</summary>
        protected override Spline SplineForm()
        {
            if (Enumerable.Range(0, Segments).Any(i => m_vertices[i].Bulge != 0))
                return base.SplineForm();
            IEnumerable<Point3d> points = m_vertices.Select(v => To3d(v.Point));
            return new Spline(m_closed && m_vertices.Count > 0 ? points.Concat(new[] { GetPoint3dAt(0) }) : points);
        }

        /// <summary>Each segment as a new line, or a new arc (counter-clockwise) where it bulges.</summary>
        public override void Explode(DBObjectCollection entitySet)
        {
            for (int i = 0; i < Segments; i++)
            {
                Point3d a = GetPoint3dAt(i), b = GetPoint3dAt((i + 1) % m_vertices.Count);
                Curve piece;
                if (m_vertices[i].Bulge == 0 || a.DistanceTo(b) == 0)
                    piece = new Line(a, b);
                else
                {
                    Arc(i, out Point2d c, out double r, out double start, out double sweep);
                    piece = sweep > 0 ? new Arc(To3d(c), r, start, start + sweep) : new Arc(To3d(c), r, start + sweep, start);
                }
                piece.Layer = Layer;
                entitySet.Add(piece);
            }
        }

        /// <summary>Whether an angle lies within the sweep that starts at start (either direction).</summary>
        private static bool OnSweep(double angle, double start, double sweep)
        {
            double d = sweep >= 0 ? angle - start : start - angle;
            d %= 2 * Math.PI;
            if (d < 0)
                d += 2 * Math.PI;
            return d <= Math.Abs(sweep);
        }

        public override Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            if (m_vertices.Count == 1 || Segments == 0)
                return GetPoint3dAt(0);
            Point3d best = GetPoint3dAt(0);
            Point3d p = new Point3d(givenPoint.X, givenPoint.Y, Elevation);
            for (int i = 0; i < Segments; i++)
            {
                Point3d a = GetPoint3dAt(i), b = GetPoint3dAt((i + 1) % m_vertices.Count);
                Point3d q;
                if (m_vertices[i].Bulge == 0 || a.DistanceTo(b) == 0)
                    q = ClosestOnSegment(a, b, p);
                else
                {
                    Arc(i, out Point2d c, out double r, out double start, out double sweep);
                    double ang = Math.Atan2(p.Y - c.Y, p.X - c.X);
                    q = OnSweep(ang, start, sweep) ? To3d(new Point2d(c.X + r * Math.Cos(ang), c.Y + r * Math.Sin(ang)))
                        : (p.DistanceTo(a) < p.DistanceTo(b) ? a : b);
                }
                if (q.DistanceTo(p) < best.DistanceTo(p))
                    best = q;
            }
            return best;
        }

        public override Extents3d? Bounds
        {
            get
            {
                if (m_vertices.Count == 0)
                    return null;
                Extents3d e = new Extents3d(GetPoint3dAt(0), GetPoint3dAt(0));
                for (int i = 0; i < m_vertices.Count; i++)
                    e.AddPoint(GetPoint3dAt(i));
                for (int i = 0; i < Segments; i++)
                {
                    if (m_vertices[i].Bulge == 0)
                        continue;
                    Arc(i, out Point2d c, out double r, out double start, out double sweep);
                    // The arc's extreme points on the axes widen the box where the arc passes them.
                    for (int k = 0; k < 4; k++)
                        if (OnSweep(k * Math.PI / 2, start, sweep))
                            e.AddPoint(To3d(new Point2d(c.X + r * Math.Cos(k * Math.PI / 2), c.Y + r * Math.Sin(k * Math.PI / 2))));
                }
                return e;
            }
        }

        public override void TransformBy(Matrix3d transform)
        {
            bool mirrored = Vector3d.XAxis.TransformBy(transform).CrossProduct(Vector3d.YAxis.TransformBy(transform)).Z < 0;
            for (int i = 0; i < m_vertices.Count; i++)
            {
                Vertex v = m_vertices[i];
                Point3d p = To3d(v.Point).TransformBy(transform);
                v.Point = new Point2d(p.X, p.Y);
                if (mirrored)
                    v.Bulge = -v.Bulge;
                m_vertices[i] = v;
            }
            Elevation = new Point3d(0, 0, Elevation).TransformBy(transform).Z;
        }

        protected override void CopyFrom(DBObject source)
        {
            m_vertices = new List<Vertex>(((Polyline)source).m_vertices);
        }

        protected override void CopyStateFrom(DBObject snapshot)
        {
            base.CopyStateFrom(snapshot);
            Polyline s = (Polyline)snapshot;
            m_vertices = new List<Vertex>(s.m_vertices);
            m_closed = s.m_closed;
            Elevation = s.Elevation;
        }

        public string FileType => "LWPOLYLINE";

        /// <summary>Data words: "open" or "closed", the elevation, then x,y,bulge per vertex.</summary>
        public IEnumerable<string> FileData() =>
            new[] { m_closed ? "closed" : "open", EntityFileTypes.Text(Elevation) }.Concat(m_vertices.Select(v =>
                EntityFileTypes.Text(v.Point.X) + "," + EntityFileTypes.Text(v.Point.Y) + "," + EntityFileTypes.Text(v.Bulge)));

        internal static Entity Read(string[] words)
        {
            Polyline pl = new Polyline { Closed = words[0] == "closed", Elevation = EntityFileTypes.Number(words[1]) };
            for (int i = 2; i < words.Length; i++)
            {
                string[] v = words[i].Split(',');
                pl.AddVertexAt(pl.NumberOfVertices, new Point2d(EntityFileTypes.Number(v[0]), EntityFileTypes.Number(v[1])), EntityFileTypes.Number(v[2]), 0, 0);
            }
            return pl;
        }
    }

    /// <summary>A counter-clockwise arc in the XY plane; its parameter is the angle from the X axis.</summary>
    public sealed class Arc : Curve
    {
        /// <summary>
        /// Neither Arc nor Spline is an IFileEntity, so SaveAs leaves arcs and splines out of the
        /// file, while a real drawing keeps them.
        /// </summary>
        public Arc() { }

        public Arc(Point3d center, double radius, double startAngle, double endAngle)
        {
            Center = center;
            Radius = radius;
            StartAngle = startAngle;
            EndAngle = endAngle;
        }

        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        /// <summary>The end angle, taken above the start angle.</summary>
        public double EndAngle { get; set; }
        public override double StartParam => StartAngle;
        public override double EndParam => StartAngle + Sweep;

        private double Sweep
        {
            get
            {
                double sweep = (EndAngle - StartAngle) % (2 * Math.PI);
                return sweep <= 0 ? sweep + 2 * Math.PI : sweep;
            }
        }

        public override Point3d GetPointAtParameter(double value) =>
            new Point3d(Center.X + Radius * Math.Cos(value), Center.Y + Radius * Math.Sin(value), Center.Z);

        /// <summary>
        /// extend is ignored, while the real method with extend true takes the whole circle.
        /// </summary>
        public override Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            double ang = Math.Atan2(givenPoint.Y - Center.Y, givenPoint.X - Center.X);
            double d = (ang - StartAngle) % (2 * Math.PI);
            if (d < 0)
                d += 2 * Math.PI;
            if (d <= Sweep)
                return GetPointAtParameter(StartAngle + d);
            return givenPoint.DistanceTo(StartPoint) < givenPoint.DistanceTo(EndPoint) ? StartPoint : EndPoint;
        }

        public override double GetDistanceAtParameter(double value)
        {
            CheckParameter(value);
            return Radius * (value - StartParam);
        }

        public override double GetParameterAtDistance(double dist) => StartParam + CheckDistance(dist, Radius * Sweep) / Radius;

        public override Extents3d? Bounds
        {
            get
            {
                Extents3d e = new Extents3d(StartPoint, StartPoint);
                e.AddPoint(EndPoint);
                // The points where the arc crosses the axes through its center widen the box.
                for (int k = 1; k <= 4; k++)
                {
                    double ang = StartAngle + ((k * Math.PI / 2 - StartAngle) % (2 * Math.PI) + 2 * Math.PI) % (2 * Math.PI);
                    if (ang - StartAngle <= Sweep)
                        e.AddPoint(GetPointAtParameter(ang));
                }
                return e;
            }
        }

        public override void TransformBy(Matrix3d transform)
        {
            bool mirrored = Vector3d.XAxis.TransformBy(transform).CrossProduct(Vector3d.YAxis.TransformBy(transform)).Z < 0;
            Point3d start = StartPoint.TransformBy(transform), end = EndPoint.TransformBy(transform);
            Center = Center.TransformBy(transform);
            Radius = Center.DistanceTo(start);
            double a = Math.Atan2(start.Y - Center.Y, start.X - Center.X), b = Math.Atan2(end.Y - Center.Y, end.X - Center.X);
            // A mirror turns the arc clockwise, so its ends trade places.
            StartAngle = mirrored ? b : a;
            EndAngle = mirrored ? a : b;
        }

        protected override void CopyStateFrom(DBObject snapshot)
        {
            base.CopyStateFrom(snapshot);
            Arc s = (Arc)snapshot;
            Center = s.Center;
            Radius = s.Radius;
            StartAngle = s.StartAngle;
            EndAngle = s.EndAngle;
        }
    }

    /// <summary>A spline of degree 1 through its control points: the spline form of straight curves.</summary>
    public sealed class Spline : Curve
    {
        private List<Point3d> m_points;

        internal Spline(IEnumerable<Point3d> controlPoints) { m_points = controlPoints.ToList(); }

        public override double StartParam => 0;
        public override double EndParam => Math.Max(0, m_points.Count - 1);
        protected override Spline SplineForm() => (Spline)Clone();

        public override Point3d GetPointAtParameter(double value)
        {
            CheckParameter(value);
            int i = Math.Max(0, Math.Min((int)Math.Floor(value), m_points.Count - 2));
            return m_points.Count == 1 ? m_points[0] : m_points[i] + m_points[i].GetVectorTo(m_points[i + 1]) * (value - i);
        }

        public override Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            Point3d best = m_points[0];
            for (int i = 0; i + 1 < m_points.Count; i++)
            {
                Point3d q = ClosestOnSegment(m_points[i], m_points[i + 1], givenPoint);
                if (q.DistanceTo(givenPoint) < best.DistanceTo(givenPoint))
                    best = q;
            }
            return best;
        }

        public override double GetDistanceAtParameter(double value)
        {
            CheckParameter(value);
            double dist = 0;
            for (int i = 0; i + 1 < m_points.Count && i < value; i++)
                dist += m_points[i].DistanceTo(m_points[i + 1]) * Math.Min(1, value - i);
            return dist;
        }

        public override double GetParameterAtDistance(double dist)
        {
            double left = CheckDistance(dist, Enumerable.Range(0, m_points.Count - 1).Sum(i => m_points[i].DistanceTo(m_points[i + 1])));
            for (int i = 0; i + 1 < m_points.Count; i++)
            {
                double len = m_points[i].DistanceTo(m_points[i + 1]);
                if (left <= len)
                    return i + (len == 0 ? 0 : left / len);
                left -= len;
            }
            return EndParam;
        }

        public override Extents3d? Bounds
        {
            get
            {
                if (m_points.Count == 0)
                    return null;
                Extents3d e = new Extents3d(m_points[0], m_points[0]);
                foreach (Point3d p in m_points)
                    e.AddPoint(p);
                return e;
            }
        }

        public override void TransformBy(Matrix3d transform) { m_points = m_points.Select(p => p.TransformBy(transform)).ToList(); }

        /// <summary>The spline as a new polyline through its control points, at the first one's elevation.</summary>
        public Curve ToPolyline()
        {
            Polyline pl = new Polyline(m_points.Count) { Elevation = m_points.Count > 0 ? m_points[0].Z : 0 };
            foreach (Point3d p in m_points)
                pl.AddVertexAt(pl.NumberOfVertices, new Point2d(p.X, p.Y), 0, 0, 0);
            return pl;
        }

        protected override void CopyFrom(DBObject source) { m_points = new List<Point3d>(((Spline)source).m_points); }

        protected override void CopyStateFrom(DBObject snapshot)
        {
            base.CopyStateFrom(snapshot);
            m_points = new List<Point3d>(((Spline)snapshot).m_points);
        }
    }
}
