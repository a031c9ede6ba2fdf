// Stand-in for the CAD program's editor input API (not rebuilt here): prompts for points,
// distances, angles, numbers, keywords and strings answered on the command line, entity picks,
// the current UCS, boundary tracing, the file prompt, and the registration of input reactors,
// point monitors and filters; each prompt is announced to the input reactors before and after.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
using static ZaldeLix.Host.EditorHost;

namespace ZaldeLix.Host
{
    public static unsafe partial class Native
    {
        // ---- the input API ----

        /// <summary>Arms the next input call with its flags and keywords ("local names _ global names").</summary>
        public static int zcedInitGet(int flags, char* keywords)
        {
            InitFlags = flags;
            InitKeywords = keywords == null ? null : new string(keywords);
            return RTNORM;
        }

        /// <summary>The keyword or arbitrary text of the last RTKWORD answer.</summary>
        public static int zcedGetInput(char* result, int size)
        {
            CopyText(LastInput, result, size);
            return RTNORM;
        }

        private static void CopyText(string text, char* buffer, int size)
        {
            int n = Math.Min(text.Length, size - 1);
            for (int i = 0; i < n; i++)
                buffer[i] = text[i];
            buffer[n] = '\0';
        }

        private static char* KeywordOut(int status) => status == RTKWORD ? (char*)Marshal.StringToHGlobalUni(LastInput) : null;

        private static void FreeText(char* text) { if (text != null) Marshal.FreeHGlobal((IntPtr)text); }

        /// <summary>Reads a point; with a base point the typed point is the other end of a rubber band.</summary>
        private static int AskPoint(string prompt, int flags, Keywords keywords, out Point3d point)
        {
            Point3d p = Point3d.Origin;
            int status = Ask(prompt, flags, keywords, text =>
            {
                if (!TryPoint(text, out p))
                    return "Invalid point.";
                return InputPoint(ref p) ? null : "";
            });
            point = p;
            return status;
        }

        public static int zcedGetPoint(ZcGePoint3d* basePoint, char* prompt, double* result)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            string kw = keywords.Text;
            fixed (char* k = kw)
                foreach (IntPtr r in Listeners(Events.PromptingForPoint))
                    if (V(r)->beginGetPoint != null) V(r)->beginGetPoint(r.ToPointer(), basePoint, prompt, flags, k);
            int status = AskPoint(new string(prompt), flags, keywords, out Point3d point);
            ZcGePoint3d outPoint = ToNative(point);
            if (status == RTNORM)
                WritePoint(point, result);
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(Events.PromptedForPoint))
                if (V(r)->endGetPoint != null) V(r)->endGetPoint(r.ToPointer(), (Zcad.PromptStatus)status, &outPoint, &key);
            FreeText(key);
            return status;
        }

        /// <summary>Reads the other corner of a rectangle whose first corner is the base point.</summary>
        public static int zcedGetCorner(ZcGePoint3d* basePoint, char* prompt, double* result)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            string kw = keywords.Text;
            fixed (char* k = kw)
                foreach (IntPtr r in Listeners(Events.PromptingForCorner))
                    if (V(r)->beginGetCorner != null) V(r)->beginGetCorner(r.ToPointer(), basePoint, prompt, flags, k);
            int status = AskPoint(new string(prompt), flags, keywords, out Point3d point);
            ZcGePoint3d outPoint = ToNative(point);
            if (status == RTNORM)
                WritePoint(point, result);
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(Events.PromptedForCorner))
                if (V(r)->endGetCorner != null) V(r)->endGetCorner(r.ToPointer(), (Zcad.PromptStatus)status, &outPoint, &key);
            FreeText(key);
            return status;
        }

        private static void WritePoint(Point3d p, double* result)
        {
            result[0] = p.X;
            result[1] = p.Y;
            result[2] = p.Z;
        }

        /// <summary>
        /// Reads a distance: a number, or a point whose distance from the base point counts (with
        /// no base point a second point is asked for). The flags forbid zero or negative values and
        /// may measure in the XY plane only.
        /// </summary>
        public static int zcedGetDist(ZcGePoint3d* basePoint, char* prompt, double* result)
        {
            return AskScalar(basePoint, prompt, result, Events.PromptingForDistance, Events.PromptedForDistance, (from, to, flags) =>
            {
                Vector3d d = from.GetVectorTo(to);
                return (flags & Only2d) != 0 ? Math.Sqrt(d.X * d.X + d.Y * d.Y) : d.Length;
            }, true);
        }

        /// <summary>Reads an angle from the angle base: degrees typed, or the direction between two points.</summary>
        public static int zcedGetAngle(ZcGePoint3d* basePoint, char* prompt, double* result)
        {
            double angbase = Convert.ToDouble(SysVars.Get("ANGBASE"));
            return AskScalar(basePoint, prompt, result, Events.PromptingForAngle, Events.PromptedForAngle,
                (from, to, flags) => Normalize(Math.Atan2(to.Y - from.Y, to.X - from.X) - angbase), false);
        }

        /// <summary>Reads an angle from the X axis, whatever the angle base.</summary>
        public static int zcedGetOrient(ZcGePoint3d* basePoint, char* prompt, double* result)
        {
            double angbase = Convert.ToDouble(SysVars.Get("ANGBASE"));
            int status = AskScalar(basePoint, prompt, result, Events.PromptingForAngle, Events.PromptedForAngle,
                (from, to, flags) => Normalize(Math.Atan2(to.Y - from.Y, to.X - from.X) - angbase), false);
            if (status == RTNORM)
                *result = Normalize(*result + angbase);
            return status;
        }

        private static double Normalize(double angle)
        {
            angle %= 2 * Math.PI;
            return angle < 0 ? angle + 2 * Math.PI : angle;
        }

        private delegate double Measure(Point3d from, Point3d to, int flags);

        private static int AskScalar(ZcGePoint3d* basePoint, char* prompt, double* result, ulong begin, ulong end, Measure measure, bool distance)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            string kw = keywords.Text;
            fixed (char* k = kw)
                foreach (IntPtr r in Listeners(begin))
                {
                    var f = distance ? V(r)->beginGetDistance : V(r)->beginGetAngle;
                    if (f != null) f(r.ToPointer(), basePoint, prompt, flags, k);
                }
            Point3d? from = basePoint == null ? (Point3d?)null : ToManaged(basePoint);
            double value = 0;
            int status = Ask(new string(prompt), flags, keywords, text =>
            {
                Point3d to;
                if (TryNumber(text, out value))
                    value = distance ? value : Normalize(value * Math.PI / 180);
                else if (TryPoint(text, out to))
                {
                    if (!InputPoint(ref to))
                        return "";
                    Point3d start = from ?? to;
                    if (from == null)
                    {
                        Point3d second;
                        if (!TryPoint(AskMore("Specify second point: "), out second) || !InputPoint(ref second))
                            return "Invalid point.";
                        to = second;
                    }
                    value = measure(start, to, flags);
                }
                else
                    return distance ? "Requires numeric distance or two points." : "Requires valid numeric angle or two points.";
                return distance ? CheckNumber(value, flags) : CheckNumber(value, flags & NoZero);
            });
            double answer = value;
            if (status == RTNORM)
                *result = answer;
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(end))
            {
                var f = distance ? V(r)->endGetDistance : V(r)->endGetAngle;
                if (f != null) f(r.ToPointer(), (Zcad.PromptStatus)status, &answer, &key);
            }
            FreeText(key);
            return status;
        }

        public static int zcedGetReal(char* prompt, double* result)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            double value = 0;
            fixed (char* k = keywords.Text)
                foreach (IntPtr r in Listeners(Events.PromptingForDouble))
                    if (V(r)->beginGetReal != null) V(r)->beginGetReal(r.ToPointer(), null, prompt, flags, k);
            int status = Ask(new string(prompt), flags, keywords, text =>
                TryNumber(text, out value) ? CheckNumber(value, flags) : "Requires numeric value.");
            double answer = value;
            if (status == RTNORM)
                *result = answer;
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(Events.PromptedForDouble))
                if (V(r)->endGetReal != null) V(r)->endGetReal(r.ToPointer(), (Zcad.PromptStatus)status, &answer, &key);
            FreeText(key);
            return status;
        }

        public static int zcedGetInt(char* prompt, int* result)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            int value = 0;
            fixed (char* k = keywords.Text)
                foreach (IntPtr r in Listeners(Events.PromptingForInteger))
                    if (V(r)->beginGetInteger != null) V(r)->beginGetInteger(r.ToPointer(), null, prompt, flags, k);
            int status = Ask(new string(prompt), flags, keywords, text =>
                int.TryParse(text, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out value)
                    ? CheckNumber(value, flags) : "Requires an integer value.");
            int answer = value;
            if (status == RTNORM)
                *result = answer;
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(Events.PromptedForInteger))
                if (V(r)->endGetInteger != null) V(r)->endGetInteger(r.ToPointer(), (Zcad.PromptStatus)status, &answer, &key);
            FreeText(key);
            return status;
        }

        /// <summary>Reads one of the armed keywords and gives its global name.</summary>
        public static int zcedGetKword(char* prompt, char* result, int size)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            fixed (char* k = keywords.Text)
                foreach (IntPtr r in Listeners(Events.PromptingForKeyword))
                    if (V(r)->beginGetKeyword != null) V(r)->beginGetKeyword(r.ToPointer(), prompt, flags, k);
            int status = Ask(new string(prompt), flags, keywords, text => "Invalid option keyword.");
            if (status == RTKWORD)
            {
                status = RTNORM;
                CopyText(LastInput, result, size);
            }
            char* key = status == RTNORM ? (char*)Marshal.StringToHGlobalUni(LastInput) : null;
            foreach (IntPtr r in Listeners(Events.PromptedForKeyword))
                if (V(r)->endGetKeyword != null) V(r)->endGetKeyword(r.ToPointer(), (Zcad.PromptStatus)status, &key);
            FreeText(key);
            return status;
        }

        /// <summary>Reads a text; unless spaces are allowed, a space ends it.</summary>
        public static int zcedGetString(int allowSpaces, char* prompt, char* result, int size)
        {
            foreach (IntPtr r in Listeners(Events.PromptingForString))
                if (V(r)->beginGetString != null) V(r)->beginGetString(r.ToPointer(), prompt, allowSpaces);
            string line = CommandLine.Prompt(new string(prompt));
            int status = line == null ? RTCAN : line.Length == 0 ? RTNONE : RTNORM;
            string text = line ?? "";
            if (allowSpaces == 0 && text.IndexOf(' ') >= 0)
                text = text.Substring(0, text.IndexOf(' '));
            CopyText(text, result, size);
            foreach (IntPtr r in Listeners(Events.PromptedForString))
                if (V(r)->endGetString != null) V(r)->endGetString(r.ToPointer(), (Zcad.PromptStatus)status, result);
            return status;
        }

        /// <summary>Picks one entity of the current space by a point on it.</summary>
        public static int zcedEntSel(char* prompt, ZcDbObjectId* entity, ZcGePoint3d* pickPoint)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            fixed (char* k = keywords.Text)
                foreach (IntPtr r in Listeners(Events.PromptingForEntity))
                    if (V(r)->beginEntsel != null) V(r)->beginEntsel(r.ToPointer(), prompt, flags, k);
            int status = AskPick(new string(prompt), flags, keywords, out Entity picked, out Point3d point);
            ZcDbObjectId id = new ZcDbObjectId { m_id = picked == null ? 0 : picked.ObjectId.OldIdPtr.ToInt32() };
            ZcGePoint3d pick = ToNative(point);
            *entity = id;
            *pickPoint = pick;
            foreach (IntPtr r in Listeners(Events.PromptForEntityEnding))
                if (V(r)->endEntselFilter != null) V(r)->endEntselFilter(r.ToPointer(), (Zcad.PromptStatus)status, &id, &pick, null);
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(Events.PromptedForEntity))
                if (V(r)->endEntsel != null) V(r)->endEntsel(r.ToPointer(), (Zcad.PromptStatus)status, &id, &pick, key);
            FreeText(key);
            return status;
        }

        private static int AskPick(string prompt, int flags, Keywords keywords, out Entity entity, out Point3d point)
        {
            Entity e = null;
            Point3d p = Point3d.Origin;
            int status = Ask(prompt, flags, keywords, text =>
            {
                if (!TryPoint(text, out p))
                    return "Invalid point.";
                if (!InputPoint(ref p))
                    return "";
                e = PickAt(p);
                return e == null ? "Nothing found." : null;
            });
            entity = e;
            point = p;
            return status;
        }

        /// <summary>
        /// Picks an entity, or with a nonzero pick flag takes the given point without asking. An
        /// entity of the current space is its own path: the transform is the identity and no
        /// container holds it.
        /// </summary>
        public static int zcedNEntSelP(char* prompt, ZcDbObjectId* entity, double* point, int pickFlag, ZcGeMatrix3d* xform, resbuf** containers)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            // The reactors hear whether the user picks: nonzero for a pick, zero for the given point.
            fixed (char* k = keywords.Text)
                foreach (IntPtr r in Listeners(Events.PromptingForNestedEntity))
                    if (V(r)->beginNentselp != null) V(r)->beginNentselp(r.ToPointer(), prompt, pickFlag == 0 ? 1 : 0, flags, k);
            Entity picked;
            Point3d p;
            int status;
            if (pickFlag != 0)
            {
                p = new Point3d(point[0], point[1], point[2]);
                picked = PickAt(p);
                status = picked == null ? RTERROR : RTNORM;
            }
            else
                status = AskPick(new string(prompt), flags, keywords, out picked, out p);
            ZcDbObjectId id = new ZcDbObjectId { m_id = picked == null ? 0 : picked.ObjectId.OldIdPtr.ToInt32() };
            *entity = id;
            WritePoint(p, point);
            double[] identity = Matrix3d.Identity.ToArray();
            for (int i = 0; i < 16; i++)
                xform->entry[i] = identity[i];
            *containers = null;
            ZcGePoint3d pick = ToNative(p);
            char* key = KeywordOut(status);
            foreach (IntPtr r in Listeners(Events.PromptedForNestedEntity))
                if (V(r)->endNentselp != null) V(r)->endNentselp(r.ToPointer(), (Zcad.PromptStatus)status, id, &pick, xform, null, key);
            FreeText(key);
            return status;
        }

        // ---- the current UCS, kept in the drawing's UCS values ----

        public static int zcedGetCurrentUCS(ZcGeMatrix3d* ucs)
        {
            Database db = DocManager.Current?.Database;
            if (db == null)
                return RTERROR;
            Vector3d x = db.Ucsxdir, y = db.Ucsydir, z = x.CrossProduct(y);
            Point3d o = db.Ucsorg;
            double[] m = { x.X, y.X, z.X, o.X, x.Y, y.Y, z.Y, o.Y, x.Z, y.Z, z.Z, o.Z, 0, 0, 0, 1 };
            for (int i = 0; i < 16; i++)
                ucs->entry[i] = m[i];
            return RTNORM;
        }

        /// <summary>Sets the UCS: the matrix's columns are its X and Y axes, its translation the origin.</summary>
        public static int zcedSetCurrentUCS(ZcGeMatrix3d* ucs)
        {
            Database db = DocManager.Current?.Database;
            if (db == null)
                return RTERROR;
            double* m = ucs->entry;
            Vector3d x = new Vector3d(m[0], m[4], m[8]), y = new Vector3d(m[1], m[5], m[9]);
            if (x.Length == 0 || y.Length == 0)
                return RTERROR;
            db.Ucsorg = new Point3d(m[3], m[7], m[11]);
            db.Ucsxdir = x.GetNormal();
            db.Ucsydir = y.GetNormal();
            return RTNORM;
        }

        // ---- boundary tracing ----

        /// <summary>
        /// The boundary around a point: of the closed curves of the current space that hold it, the
        /// smallest, as a new closed polyline; with island detection also the closed curves inside
        /// it that do not hold the point. Returns an array of the new entities (none: count 0).
        /// </summary>
        public static void** zcedTraceBoundary(ZcGePoint3d* seed, bool detectIslands, int* count)
        {
            Point3d p = ToManaged(seed);
            var closed = Entities().OfType<Curve>().Where(c => c.Closed).Select(c => new { Curve = c, Outline = Outline(c) }).ToList();
            var boundary = closed.Where(c => Inside(c.Outline, p)).OrderBy(c => Area(c.Outline)).FirstOrDefault();
            List<Polyline> found = new List<Polyline>();
            if (boundary != null)
            {
                found.Add(AsPolyline(boundary.Curve));
                if (detectIslands)
                    found.AddRange(closed.Where(c => c != boundary && !Inside(c.Outline, p) && c.Outline.All(q => Inside(boundary.Outline, q)))
                        .Select(c => AsPolyline(c.Curve)));
            }
            void** result = (void**)Allocate((ulong)(Math.Max(1, found.Count) * IntPtr.Size));
            for (int i = 0; i < found.Count; i++)
                result[i] = found[i].UnmanagedObject.ToPointer();
            *count = found.Count;
            return result;
        }

        /// <summary>A closed curve as a new closed polyline: a copy of a polyline, a circle as two half arcs.</summary>
        private static Polyline AsPolyline(Curve curve)
        {
            Polyline copy = curve as Polyline;
            if (copy != null)
                return (Polyline)copy.Clone();
            Circle c = (Circle)curve;
            Polyline pl = new Polyline { Closed = true, Elevation = c.Center.Z };
            pl.AddVertexAt(0, new Point2d(c.Center.X + c.Radius, c.Center.Y), 1, 0, 0);
            pl.AddVertexAt(1, new Point2d(c.Center.X - c.Radius, c.Center.Y), 1, 0, 0);
            return pl;
        }

        // ---- the file prompt ----

        /// <summary>
        /// The file prompt: unless the caller prefers the command line, the file dialog's stand-in
        /// first shows its caption and file types (description and extensions side by side), then
        /// the name is typed. A name without extension gets the first one; a name of another type
        /// is refused; a file to open must exist. Flag 1 asks for a file to save.
        /// </summary>
        public static int zcedGetFileNavDialog(char* prompt, char* caption, char* defaultName, char* descriptions, char* extensions,
                                               char* dialogName, int flags, resbuf** result)
        {
            *result = null;
            bool save = (flags & 1) != 0;
            string[] exts = extensions == null ? new string[0] : new string(extensions).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            string[] descs = descriptions == null ? new string[0] : new string(descriptions).Split('|');
            string def = defaultName == null ? null : new string(defaultName);
            string text = prompt == null ? "" : new string(prompt);
            if ((flags & 0x80000) == 0)
            {
                List<string> types = new List<string>();
                for (int i = 0; i < exts.Length; i++)
                {
                    string d = i < descs.Length ? descs[i] : "";
                    if (i > 0 && i - 1 < descs.Length && descs[i - 1] == d)
                        types[types.Count - 1] = types[types.Count - 1].TrimEnd(')') + ";*." + exts[i] + ")";
                    else
                        types.Add(d + " (*." + exts[i] + ")");
                }
                CommandLine.Write((caption == null ? "" : new string(caption)) + (types.Count > 0 ? " - " + string.Join(", ", types) : "") + NL);
                text = "File name";
            }
            text = text.TrimEnd(' ', ':') + (string.IsNullOrEmpty(def) ? "" : " <" + def + ">") + ": ";
            while (true)
            {
                string line = CommandLine.Prompt(text);
                if (line == null)
                    return RTCAN;
                if (line.Length == 0)
                {
                    if (string.IsNullOrEmpty(def))
                        return RTNONE;
                    line = def;
                }
                string ext = Path.GetExtension(line).TrimStart('.');
                if (ext.Length == 0 && exts.Length > 0 && exts[0] != "*")
                    line += "." + exts[0];
                else if (ext.Length > 0 && exts.Length > 0 && !exts.Contains("*") && !exts.Any(x => string.Equals(x, ext, StringComparison.OrdinalIgnoreCase)))
                {
                    CommandLine.Write("Invalid file type." + NL);
                    continue;
                }
                if (!save && !File.Exists(line))
                {
                    CommandLine.Write("File not found: " + line + NL);
                    continue;
                }
                *result = (resbuf*)Marshaler.TypedValuesToResbuf(new[] { new TypedValue(5005, line) });
                return RTNORM;
            }
        }

        // ---- input reactors, point monitors and filters, user interaction ----

        public static void zcedAddInputContextReactor(ZcApDocument* doc, void* reactor, ulong events) =>
            AddInputReactor((IntPtr)doc, (IntPtr)reactor, events);

        /// <summary>Clears events of a reactor; returns the events it still hears (none: it is removed).</summary>
        public static ulong zcedRemoveInputContextReactor(ZcApDocument* doc, void* reactor, ulong events) =>
            RemoveInputReactor((IntPtr)doc, (IntPtr)reactor, events);

        public static void zcedAddPointMonitor(ZcApDocument* doc, void* monitor) => AddPointMonitor((IntPtr)doc, (IntPtr)monitor);
        public static void zcedRemovePointMonitor(ZcApDocument* doc, void* monitor) => RemovePointMonitor((IntPtr)doc, (IntPtr)monitor);
        public static void zcedAddPointFilter(ZcApDocument* doc, void* filter) => AddPointFilter((IntPtr)doc, (IntPtr)filter);
        public static void zcedRemovePointFilter(ZcApDocument* doc, void* filter) => RemovePointFilter((IntPtr)doc, (IntPtr)filter);

        /// <summary>A modeless window hands the user to the command line: it hides until the interaction ends.</summary>
        public static void zcedBeginUserInteraction(ZcApDocument* doc, HWND__* window)
        {
            Control c = window == null ? null : Control.FromHandle((IntPtr)window);
            if (c != null)
                c.Visible = false;
        }

        public static void zcedEndUserInteraction(ZcApDocument* doc, HWND__* window)
        {
            Control c = window == null ? null : Control.FromHandle((IntPtr)window);
            if (c != null && !c.IsDisposed)
            {
                c.Visible = true;
                (c as Form)?.Activate();
            }
        }
    }
}
