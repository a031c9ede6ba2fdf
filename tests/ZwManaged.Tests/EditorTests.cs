/*
 * Drives the host's editor API through plug-in commands and checks what they print. EditorCommands
 * holds commands that prompt for points, numbers, strings, keywords, file names, entities and
 * selections; others run jigs and drags or attach and detach editor events. ED_DRAW builds the
 * small drawing that the picking, selecting, tracing and dragging tests run first. EditorTests
 * passes each command its typed answers in order and asserts on the echoed prompts, messages and
 * results, so the inputs must line up one-for-one with the prompts a command issues. Number
 * formatting uses invariant culture and six-decimal rounding, so the expected strings do not
 * depend on locale.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.GraphicsInterface;
using EvnoTec.ZaldeLix.Runtime;
using Xunit;
using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;

namespace ZwManaged.Tests
{
    /// <summary>A plug-in author's commands that use the editor, for the editor tests.</summary>
    public static class EditorCommands
    {
        /// <summary>
        /// Resolved on every use, so it always targets the editor of the document active at that
        /// moment.
        /// </summary>
        private static Editor Ed => Application.DocumentManager.MdiActiveDocument.Editor;
        private static void Say(string text) => Ed.WriteMessage(text + "\n");
        /// <summary>
        /// Rounds to six decimals with invariant culture, so π/2 prints as 1.570796 and 5.0 prints
        /// as 5.
        /// </summary>
        private static string N(double v) => Math.Round(v, 6).ToString(CultureInfo.InvariantCulture);
        private static string P(Point3d p) => "(" + N(p.X) + "," + N(p.Y) + "," + N(p.Z) + ")";
        /// <summary>
        /// Status then raw text, e.g. "Keyword Undo" when a keyword answers a point prompt.
        /// </summary>
        private static string Show(PromptResult r) => r.Status + " " + r.StringResult;
        /// <summary>
        /// Opens the object for read only to report its .NET type name.
        /// </summary>
        private static string TypeOf(ObjectId id) => id.GetObject(OpenMode.ForRead).GetType().Name;

        /// <summary>A square polyline (0,0)-(10,10), a circle in it, a line, and a small circle on layer L1.</summary>
        [CommandMethod("ED_DRAW")]
        public static void Draw()
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTableRecord space = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                Polyline square = new Polyline { Closed = true };
                // Appends each vertex at the current end index, giving corners (0,0), (10,0),
                // (10,10), (0,10); Closed supplies the edge back to the start.
                foreach (Point2d p in new[] { new Point2d(0, 0), new Point2d(10, 0), new Point2d(10, 10), new Point2d(0, 10) })
                    square.AddVertexAt(square.NumberOfVertices, p, 0, 0, 0);
                // The radius-2 circle at (5,5) spans (3,3)-(7,7) inside the square. The line runs
                // from (20,0,0) to (30,0,0), so a pick at 25,0 hits it. The radius-1 circle at
                // (20,20) on L1 passes through (20,21).
                foreach (Entity e in new Entity[] { square, new Circle(new Point3d(5, 5, 0), Vector3d.ZAxis, 2),
                    new Line(new Point3d(20, 0, 0), new Point3d(30, 0, 0)), new Circle(new Point3d(20, 20, 0), Vector3d.ZAxis, 1) { Layer = "L1" } })
                {
                    space.AppendEntity(e);
                    tr.AddNewlyCreatedDBObject(e, true);
                }
                tr.Commit();
            }
        }

        [CommandMethod("ED_VALUES")]
        public static void Values()
        {
            // Prompts in a fixed order that the test's inputs mirror. The distance is measured
            // from the first point, so answers 1,2 then 4,6 give √(3² + 4²) = 5. An angle typed as
            // 90 comes back as 1.570796 radians.
            PromptPointResult p = Ed.GetPoint(new PromptPointOptions("Point"));
            Say("point " + p.Status + " " + P(p.Value));
            Say("corner " + P(Ed.GetCorner("Corner", p.Value).Value));
            Say("distance " + N(Ed.GetDistance(new PromptDistanceOptions("Distance") { BasePoint = p.Value, UseBasePoint = true }).Value));
            Say("angle " + N(Ed.GetAngle("Angle").Value));
            Say("integer " + Ed.GetInteger("Integer").Value);
            Say("double " + N(Ed.GetDouble("Double").Value));
            // AllowSpaces takes all of "hello world". The next prompt has no such option and stops
            // at the space, so "two words" yields only "two".
            Say("string " + Show(Ed.GetString(new PromptStringOptions("Name") { AllowSpaces = true })) + "|" + Ed.GetString("Word").StringResult);
            // "sl" is accepted as an abbreviation of Slow, and the prompt displays as "Mode
            // [Fast/Slow]: ".
            Say("keyword " + Show(Ed.GetKeywords("Mode", "Fast", "Slow")));
            Ed.WriteMessage("{0} + {1} = {2}\n", 1, 2, 3);
        }

        [CommandMethod("ED_RULES")]
        public static void Rules()
        {
            // The default shows as "Count <7>: ", and an empty answer returns it.
            Say("default " + Ed.GetInteger(new PromptIntegerOptions("Count") { DefaultValue = 7 }).Value);
            // Without AllowNone an empty answer is refused and the prompt repeats, so the test's
            // next answer, 3, is what returns.
            Say("none refused " + Ed.GetInteger("Count").Value);
            Say("none allowed " + Ed.GetInteger(new PromptIntegerOptions("Count") { AllowNone = true }).Status);
            // Each restriction rejects one answer with its message and asks again: 0 here, −2 for
            // the distance, 9 against the 3..8 limits below. The test follows each with a valid
            // value.
            Say("zero " + N(Ed.GetDouble(new PromptDoubleOptions("Scale") { AllowZero = false }).Value));
            Say("negative " + N(Ed.GetDistance(new PromptDistanceOptions("Length") { AllowNegative = false }).Value));
            Say("limits " + Ed.GetInteger(new PromptIntegerOptions("Sides", "", 3, 8)).Value);
            // "Undo" is a keyword on a point prompt, so "u" returns status Keyword. The same
            // options object is reused for the second prompt, which receives 3,4.
            PromptPointOptions undo = new PromptPointOptions("Next point [Undo]", "Undo");
            Say("keyword " + Show(Ed.GetPoint(undo)) + " then " + P(Ed.GetPoint(undo).Value));
            // The default comes only from the <Right> in the message text, so an empty answer
            // returns OK Right.
            PromptKeywordOptions kw = new PromptKeywordOptions("Side [Left/Right] <Right>", "Left Right");
            Say("default keyword " + Show(Ed.GetKeywords(kw)));
            // Arbitrary input lets non-numeric text such as "abc" come back with status Keyword
            // instead of being refused.
            PromptIntegerOptions free = new PromptIntegerOptions("Count") { AllowArbitraryInput = true };
            Say("arbitrary " + Show(Ed.GetInteger(free)));
            // The test answers with *Cancel*, which ends the prompt with status Cancel.
            Say("cancel " + Ed.GetDouble("Scale").Status);
        }

        [CommandMethod("ED_KEYWORDS")]
        public static void KeywordNames()
        {
            PromptKeywordOptions o = new PromptKeywordOptions("");
            // The display names Oui/Non pair with the global names Yes/No.
            o.SetMessageAndKeywords("Answer [Oui/Non] <Oui>", "Yes No");
            // Copying from index 1 into four slots fills slots 1 and 2 (Yes/Oui, No/Non) and
            // leaves slots 0 and 3 null.
            Keyword[] copy = new Keyword[4];
            o.Keywords.CopyTo(copy, 1);
            Say("copied " + copy[1].GlobalName + " " + copy[2].LocalName + " " + (copy[3] == null) + " " + o.Keywords.GetDisplayString(false));
            Ed.PromptingForKeyword += OnKeywordPrompt;
            // Three prompts with the same options. "non" matches a local name and returns global
            // No. "_Yes" names the global keyword directly. An empty answer takes the default
            // <Oui>, returned as Yes.
            Say("typed " + Ed.GetKeywords(o).StringResult + " " + Ed.GetKeywords(o).StringResult + " " + Ed.GetKeywords(o).StringResult);
            Ed.PromptingForKeyword -= OnKeywordPrompt;
        }

        /// <summary>
        /// The test expects IsReadOnly to be true, so the options cannot be changed from inside
        /// this handler.
        /// </summary>
        private static void OnKeywordPrompt(object sender, PromptKeywordOptionsEventArgs e) =>
            Say("prompting " + e.Options.Keywords[0].GlobalName + "/" + e.Options.Keywords[0].LocalName + " " + e.Options.IsReadOnly);

        [CommandMethod("ED_UCS")]
        public static void Ucs()
        {
            // Rotates 90° about Z and then shifts by (10,5,0). The origin lands at (10,5,0), X
            // maps to Y and Y to −X, and (1,0,0) becomes (0,1,0) + (10,5,0) = (10,6,0).
            Matrix3d ucs = Matrix3d.Displacement(new Vector3d(10, 5, 0)) * Matrix3d.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin);
            Ed.CurrentUserCoordinateSystem = ucs;
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            Say("ucs " + P(db.Ucsorg) + " " + db.Ucsxdir.IsEqualTo(Vector3d.YAxis) + " " + db.Ucsydir.IsEqualTo(Vector3d.XAxis.Negate())
                + " " + Ed.CurrentUserCoordinateSystem.IsEqualTo(ucs, Tolerance.Global) + " " + P(new Point3d(1, 0, 0).TransformBy(Ed.CurrentUserCoordinateSystem)));
        }

        [CommandMethod("ED_TRACE")]
        public static void Trace()
        {
            Point3d seed = Ed.GetPoint("Inside point").Value;
            // From 1,1 the plain trace finds the square, and with islands the inner circle is
            // added, giving counts 1 and 2. From 5,5 both traces find only the circle. From 50,50
            // nothing encloses the point, giving 0 and 0.
            DBObjectCollection plain = Ed.TraceBoundary(seed, false), islands = Ed.TraceBoundary(seed, true);
            // Even the circle's boundary is expected back as a closed Polyline, with bounds
            // (3,3,0)-(7,7,0), and as a new object not yet added to the database.
            Polyline outline = plain.Count > 0 ? (Polyline)plain[0] : null;
            Say("trace " + plain.Count + " " + islands.Count + (outline == null ? "" : " " + outline.Closed + " " + outline.IsNewObject
                + " " + P(outline.Bounds.Value.MinPoint) + "-" + P(outline.Bounds.Value.MaxPoint)));
        }

        [CommandMethod("ED_FILES")]
        public static void Files()
        {
            // The test answers "plan.doc", which is refused as an invalid type. It then answers
            // "plan", which becomes plan.dwg and is reported as not found. Finally it answers
            // "plan.dxf", which exists.
            PromptFileNameResult open = Ed.GetFileNameForOpen(new PromptOpenFileOptions("Drawing to open") { Filter = "Drawings|*.dwg;*.dxf|Text|*.txt" });
            Say("open " + open.Status + " " + Path.GetFileName(open.StringResult));
            // An empty answer takes InitialFileName, and the result "plan.dwg" shows that the
            // filter's extension is appended. PreferCommandLine produces the "Save as <plan>: "
            // prompt.
            PromptFileNameResult save = Ed.GetFileNameForSave(new PromptSaveFileOptions("Save as") { Filter = "Drawings|*.dwg", PreferCommandLine = true, InitialFileName = "plan" });
            Say("save " + save.Status + " " + save.StringResult);
            Say("none " + Ed.GetFileNameForOpen("Open").Status);
        }

        [CommandMethod("ED_PICK")]
        public static void Pick()
        {
            // The test first hits the line at 25,0.1, giving "Not a circle.". It then picks empty
            // space at 50,50, giving "Nothing found.". Finally it picks (7,5), which lies on the
            // radius-2 circle.
            PromptEntityOptions o = new PromptEntityOptions("Pick a circle");
            o.SetRejectMessage("Not a circle.");
            o.AddAllowedClass(typeof(Circle), true);
            PromptEntityResult r = Ed.GetEntity(o);
            Say("picked " + r.Status + " " + TypeOf(r.ObjectId) + " " + P(r.PickedPoint));
            PromptNestedEntityResult n = Ed.GetNestedEntity("Pick nested");
            // A top-level line picked at 25,0 is expected to report no containers and an identity
            // transform.
            Say("nested " + n.Status + " " + TypeOf(n.ObjectId) + " " + n.GetContainers().Length + " " + n.Transform.IsEqualTo(Matrix3d.Identity, Tolerance.Global));
            Say("none " + Ed.GetEntity(new PromptEntityOptions("Pick") { AllowNone = true }).Status);
        }

        private static string Describe(PromptSelectionResult r)
        {
            // A null Value prints only the status, e.g. "Error" for an empty selection.
            if (r.Value == null)
                return r.Status.ToString();
            // Prints Count, GetObjectIds length and the enumerated count side by side so one
            // string shows all three agree, then each entry as method:type.
            int enumerated = 0;
            foreach (SelectedObject o in r.Value)
                enumerated++;
            return r.Status + " " + r.Value.Count + "/" + r.Value.GetObjectIds().Length + "/" + enumerated + " "
                + string.Join(",", Enumerable.Range(0, r.Value.Count).Select(i => r.Value[i].SelectionMethod + ":" + TypeOf(r.Value[i].ObjectId)));
        }

        [CommandMethod("ED_SELECT")]
        public static void Select()
        {
            PromptSelectionOptions o = new PromptSelectionOptions { MessageForAdding = "Add things", MessageForRemoval = "Drop things" };
            o.Keywords.Add("Layer");
            o.KeywordInput += (s, e) =>
            {
                Say("keyword " + e.Input);
                // Answering "la" adds every L1 entity by id; the result reports it as NonGraphical
                // since no pick was involved.
                e.AddObjects(Ed.SelectAll(new SelectionFilter(new[] { new TypedValue(8, "L1") })).Value.GetObjectIds());
            };
            // DXF group 0 filters by entity type, so the test's window adds the inner circle but
            // not the square polyline. R with 7,5 then removes the circle, leaving the picked line
            // and the L1 circle.
            PromptSelectionResult r = Ed.GetSelection(o, new SelectionFilter(new[] { new TypedValue(0, "LINE,CIRCLE") }));
            // Entry 0 is the line picked at 25,0, so its pick point is (25,0,0).
            Say("selected " + Describe(r) + " " + P(((PickPointSelectedObject)r.Value[0]).PickPoint.PointOnLine));
            // Single-only ends after one pick; 20,21 lies on the small circle.
            Say("single " + Describe(Ed.GetSelection(new PromptSelectionOptions { SingleOnly = true })));
            // The test picks 2,2, which touches nothing, then ends, so the empty result has status
            // Error.
            Say("empty " + Ed.GetSelection().Status);
        }

        [CommandMethod("ED_MODES")]
        public static void Modes()
        {
            // The window (−1,−1)-(11,11) wholly contains the square and the inner circle, but not
            // the line or the circle at (20,20).
            Say("window " + Describe(Ed.SelectWindow(new Point3d(-1, -1, 0), new Point3d(11, 11, 0))));
            // The crossing box around (10,0) touches only the square's corner.
            Say("crossing " + Describe(Ed.SelectCrossingWindow(new Point3d(9, -1, 0), new Point3d(11, 1, 0))));
            // The fence along x = 5 crosses the square's bottom and top edges and the inner
            // circle. Entry 1 is the circle, met at (5,3) and (5,7), hence 2 intersection points.
            PromptSelectionResult fence = Ed.SelectFence(new Point3dCollection(new[] { new Point3d(5, -5, 0), new Point3d(5, 15, 0) }));
            Say("fence " + Describe(fence) + " " + ((FenceSelectedObject)fence.Value[1]).GetIntersectionPoints().Length);
            Say("wpolygon " + Describe(Ed.SelectWindowPolygon(new Point3dCollection(new[] { new Point3d(-1, -1, 0), new Point3d(12, -1, 0), new Point3d(12, 12, 0), new Point3d(-1, 12, 0) }))));
            // The triangle's diagonal from (24,−1) to (26,1) crosses y = 0 at x = 25, so it
            // catches the line.
            Say("cpolygon " + Describe(Ed.SelectCrossingPolygon(new Point3dCollection(new[] { new Point3d(24, -1, 0), new Point3d(26, -1, 0), new Point3d(26, 1, 0) }))));
            ObjectId[] lines = Ed.SelectAll(new SelectionFilter(new[] { new TypedValue(0, "LINE") })).Value.GetObjectIds();
            // A set built from ids alone reports NonGraphical as its selection method.
            SelectionSet ids = SelectionSet.FromObjectIds(lines);
            Say("ids " + ids.Count + " " + ids[0].SelectionMethod + " " + (ids.GetObjectIds()[0] == lines[0]));
            // GetSelection then returns this implied set without prompting.
            Ed.SetImpliedSelection(lines);
            Say("implied " + Describe(Ed.GetSelection()));
        }

        [CommandMethod("ED_FILTERS")]
        public static void Filters()
        {
            TypedValue[][] filters =
            {
                new[] { new TypedValue(0, "circle") },
                new[] { new TypedValue(0, "*LINE") },
                new[] { new TypedValue(8, "L1") },
                new[] { new TypedValue(0, "CIRCLE"), new TypedValue(8, "0") },
                new[] { new TypedValue(-4, "<OR"), new TypedValue(0, "LINE"), new TypedValue(8, "L?"), new TypedValue(-4, "OR>") },
                new[] { new TypedValue(-4, "<NOT"), new TypedValue(0, "CIRCLE"), new TypedValue(-4, "NOT>") },
                new[] { new TypedValue(0, "ARC") },
            };
            // Expected counts are 2 2 1 1 2 2 Error. Type names match regardless of case, so
            // "circle" finds both circles. "*LINE" matches the line and the polyline. L1 holds one
            // entity. Only the inner circle is a CIRCLE on layer 0. The OR group finds the line
            // plus the L1 circle. NOT CIRCLE leaves the polyline and the line. No ARC exists, so
            // the last filter gives Error.
            Say("filters " + string.Join(" ", filters.Select(f => { PromptSelectionResult r = Ed.SelectAll(new SelectionFilter(f)); return r.Value == null ? r.Status.ToString() : r.Value.Count.ToString(); })));
        }

        private sealed class MoveJig : EntityJig
        {
            /// <summary>
            /// Last accepted point, kept across Drag calls on the same jig.
            /// </summary>
            private Point3d mTo;
            public MoveJig(Circle circle) : base(circle) { }

            protected override SamplerStatus Sampler(JigPrompts prompts)
            {
                JigPromptPointOptions o = new JigPromptPointOptions("Center [Exit]", "Exit");
                PromptPointResult r = prompts.AcquirePoint(o);
                // A keyword answer has a non-OK status, so the center stays at (3,4), as the
                // test's "keyword Keyword Exit (3,4,0)" shows. Returning NoChange for a repeated
                // point also skips Update.
                if (r.Status != PromptStatus.OK || r.Value == mTo)
                    return SamplerStatus.NoChange;
                mTo = r.Value;
                return SamplerStatus.OK;
            }

            protected override bool Update()
            {
                ((Circle)Entity).Center = mTo;
                return true;
            }
        }

        private sealed class RadiusJig : DrawJig
        {
            /// <summary>
            /// Read by ED_JIG after each drag. Radius is the distance from the origin, so 0,5 gives
            /// 5. Drawn counts WorldDraw calls, and the test expects one per drag.
            /// </summary>
            public double Radius;
            public int Drawn;

            protected override SamplerStatus Sampler(JigPrompts prompts)
            {
                // An empty answer is accepted and yields DefaultValue 4, which the second drag
                // prints.
                PromptDoubleResult r = prompts.AcquireDistance(new JigPromptDistanceOptions("Radius") { BasePoint = Point3d.Origin, UseBasePoint = true, DefaultValue = 4, UserInputControls = UserInputControls.NullResponseAccepted });
                Radius = r.Value;
                return SamplerStatus.OK;
            }

            protected override bool WorldDraw(WorldDraw draw)
            {
                Drawn++;
                return draw != null;
            }
        }

        [CommandMethod("ED_JIG")]
        public static void Jig()
        {
            Circle circle = new Circle(Point3d.Origin, Vector3d.ZAxis, 1);
            MoveJig move = new MoveJig(circle);
            PromptResult r = Ed.Drag(move);
            Say("entity jig " + r.Status + " " + P(circle.Center));
            Say("keyword " + Show(Ed.Drag(move)) + " " + P(circle.Center));
            RadiusJig radius = new RadiusJig();
            r = Ed.Drag(radius);
            Say("draw jig " + r.Status + " " + N(radius.Radius) + " drawn " + radius.Drawn);
            r = Ed.Drag(radius);
            // The third drag receives *Cancel* and reports Cancel.
            Say("default " + r.Status + " " + N(radius.Radius) + " " + Ed.Drag(radius).Status);
        }

        [CommandMethod("ED_DRAG")]
        public static void DragSelection()
        {
            SelectionSet lines = Ed.SelectAll(new SelectionFilter(new[] { new TypedValue(0, "LINE") })).Value;
            int samples = 0;
            Matrix3d last = Matrix3d.Identity;
            PromptPointResult r = Ed.Drag(lines, "Move to", (Point3d current, ref Matrix3d xform) =>
            {
                samples++;
                // Measures from the line's start point (20,0,0), so the answer 25,3 gives a
                // displacement of (5,3,0), which is where the origin is then sent.
                xform = Matrix3d.Displacement(new Point3d(20, 0, 0).GetVectorTo(current));
                last = xform;
                return SamplerStatus.OK;
            });
            Say("dragged " + r.Status + " " + P(r.Value) + " " + samples + " " + P(Point3d.Origin.TransformBy(last)));
        }

        private static void Log(string text) => Say("event " + text);
        private static void OnPromptingPoint(object s, PromptPointOptionsEventArgs e) => Log("prompting point " + e.Options.Message.TrimEnd(' ', ':') + " " + e.Options.IsReadOnly);
        private static void OnPromptedPoint(object s, PromptPointResultEventArgs e) => Log("prompted point " + e.Result.Status + " " + P(e.Result.Value));
        private static void OnPromptingDistance(object s, PromptDistanceOptionsEventArgs e) => Log("prompting distance " + e.Options.UseBasePoint);
        private static void OnPromptedDistance(object s, PromptDoubleResultEventArgs e) => Log("prompted distance " + N(e.Result.Value));
        private static void OnPromptingNested(object s, PromptNestedEntityOptionsEventArgs e) => Log("prompting nested " + e.Options.UseNonInteractivePickPoint);
        private static void OnPromptedEntity(object s, PromptEntityResultEventArgs e) => Log("prompted entity " + e.Result.Status + " " + TypeOf(e.Result.ObjectId));
        private static void OnEntityEnding(object s, PromptForEntityEndingEventArgs e) => Log("entity ending " + P(e.Result.PickedPoint));
        private static void OnSelectionAdded(object s, SelectionAddedEventArgs e) => Log("added " + e.AddedObjects.Count + " of " + e.Selection.Count);
        private static void OnSelectionRemoved(object s, SelectionRemovedEventArgs e) => Log("removed " + e.RemovedObjects.Count + " of " + e.Selection.Count);
        private static void OnSelectionEnding(object s, PromptForSelectionEndingEventArgs e) => Log("selection ending " + e.Selection.Count);
        private static void OnEntering(object s, EventArgs e) => Log("entering quiescent");
        private static void OnLeaving(object s, EventArgs e) => Log("leaving quiescent");
        private static void OnDragging(object s, DraggingEventArgs e) => Log("dragging " + e.Prompt);
        private static void OnDragged(object s, DraggingEndedEventArgs e) => Log("drag ended " + e.Status + " " + P(e.PickPoint));
        /// <summary>
        /// Prints whether the sender is the current editor, whether a point was computed, and
        /// whether the point came from the keyboard. For typed input the test expects True True
        /// True.
        /// </summary>
        private static void OnMonitor(object s, PointMonitorEventArgs e) => Log("monitor " + (s == Ed) + " " + e.Context.PointComputed + " " + ((e.Context.History & PointHistoryBits.FromKeyboard) != 0));

        private static void OnFilter(object s, PointFilterEventArgs e)
        {
            // Snaps X and Y to whole numbers and drops Z, so a typed 1.4,2.6 reaches the prompt as
            // (1,3,0). CallNext = false keeps other filters from running after this one.
            // Math.Round rounds halves to even, so 2.5 would become 2.
            Point3d p = e.Result.NewPoint;
            e.Result.NewPoint = new Point3d(Math.Round(p.X), Math.Round(p.Y), 0);
            e.CallNext = false;
            Log("filter " + P(p));
        }

        [CommandMethod("ED_HOOK")]
        public static void Hook()
        {
            // Named static methods are used rather than lambdas so ED_UNHOOK's −= removes the same
            // delegates.
            Editor ed = Ed;
            ed.PromptingForPoint += OnPromptingPoint;
            ed.PromptedForPoint += OnPromptedPoint;
            ed.PromptingForDistance += OnPromptingDistance;
            ed.PromptedForDistance += OnPromptedDistance;
            ed.PromptingForNestedEntity += OnPromptingNested;
            ed.PromptedForEntity += OnPromptedEntity;
            ed.PromptForEntityEnding += OnEntityEnding;
            ed.SelectionAdded += OnSelectionAdded;
            ed.SelectionRemoved += OnSelectionRemoved;
            ed.PromptForSelectionEnding += OnSelectionEnding;
            ed.EnteringQuiescentState += OnEntering;
            ed.LeavingQuiescentState += OnLeaving;
            ed.Dragging += OnDragging;
            ed.DraggingEnded += OnDragged;
            ed.PointMonitor += OnMonitor;
            ed.PointFilter += OnFilter;
        }

        [CommandMethod("ED_UNHOOK")]
        public static void Unhook()
        {
            Editor ed = Ed;
            ed.PromptingForPoint -= OnPromptingPoint;
            ed.PromptedForPoint -= OnPromptedPoint;
            ed.PromptingForDistance -= OnPromptingDistance;
            ed.PromptedForDistance -= OnPromptedDistance;
            ed.PromptingForNestedEntity -= OnPromptingNested;
            ed.PromptedForEntity -= OnPromptedEntity;
            ed.PromptForEntityEnding -= OnEntityEnding;
            ed.SelectionAdded -= OnSelectionAdded;
            ed.SelectionRemoved -= OnSelectionRemoved;
            ed.PromptForSelectionEnding -= OnSelectionEnding;
            ed.EnteringQuiescentState -= OnEntering;
            ed.LeavingQuiescentState -= OnLeaving;
            ed.Dragging -= OnDragging;
            ed.DraggingEnded -= OnDragged;
            ed.PointMonitor -= OnMonitor;
            ed.PointFilter -= OnFilter;
        }

        [CommandMethod("ED_ASK")]
        public static void Ask()
        {
            // With the filter attached, the typed 1.4,2.6 comes back as (1,3,0); without it, as
            // (1.4,2.6,0).
            Say("got " + P(Ed.GetPoint("Where").Value));
            Say("got " + N(Ed.GetDistance(new PromptDistanceOptions("How far") { BasePoint = Point3d.Origin, UseBasePoint = true }).Value));
            Ed.GetEntity("Which");
            // Uses the stored pick point (25,0,0) instead of asking, so it takes no typed answer.
            // The hooked test sees this call's event ("prompting nested True") directly before the
            // next call's prompt.
            Ed.GetNestedEntity(new PromptNestedEntityOptions("Stored") { NonInteractivePickPoint = new Point3d(25, 0, 0), UseNonInteractivePickPoint = true });
            Ed.GetNestedEntity("Nested");
            // The test answers 7,5, picking the inner circle, then an empty line to finish; the
            // hooked run expects "added 1 of 1" and "selection ending 1".
            Ed.GetSelection();
        }

        [CommandMethod("ED_INTERACT")]
        public static void Interact()
        {
            using (Form form = new Form { ShowInTaskbar = false, Text = "Modeless" })
            {
                form.Show();
                // Tries up to 50 times, pumping messages each round, to give the form focus. The
                // form must be active when StartUserInteraction is called, as the
                // ArgumentException from the second, never-shown form shows.
                for (int i = 0; i < 50 && !form.ContainsFocus; i++)
                {
                    form.Activate();
                    form.Focus();
                    System.Windows.Forms.Application.DoEvents();
                }
                using (EditorUserInteraction ui = Ed.StartUserInteraction(form))
                {
                    // While the interaction is open the form is hidden; disposing it at the end of
                    // the using block shows the form again.
                    Say("hidden " + !form.Visible);
                    Say("got " + P(Ed.GetPoint("Point in drawing").Value));
                }
                Say("back " + form.Visible);
                using (Form other = new Form { ShowInTaskbar = false })
                {
                    try
                    {
                        Ed.StartUserInteraction(other);
                    }
                    catch (ArgumentException e)
                    {
                        Say("inactive " + e.Message);
                    }
                }
            }
        }
    }

    public class EditorTests
    {
        [Fact]
        public void PromptsReturnTypedValues()
        {
            // One answer per prompt in ED_VALUES, in order. The corner and the distance each take
            // 4,6.
            string output = HostSession.Run("ED_VALUES", "1,2", "4,6", "4,6", "90", "42", "2.5", "hello world", "two words", "sl");
            Assert.Contains("point OK (1,2,0)", output);
            Assert.Contains("corner (4,6,0)", output);
            Assert.Contains("distance 5", output);
            Assert.Contains("angle 1.570796", output);
            Assert.Contains("integer 42", output);
            Assert.Contains("double 2.5", output);
            Assert.Contains("string OK hello world|two", output);
            Assert.Contains("Mode [Fast/Slow]: ", output);
            Assert.Contains("keyword OK Slow", output);
            Assert.Contains("1 + 2 = 3", output);
        }

        [Fact]
        public void OptionRulesDecideWhatIsAccepted()
        {
            // Answers in ED_RULES order. Refused answers are followed by the value that is finally
            // accepted, e.g. 0 then 1.5, and 9 then 8.
            string output = HostSession.Run("ED_RULES", "", "", "3", "", "0", "1.5", "-2", "2", "9", "8", "u", "3,4", "", "abc", "*Cancel*");
            Assert.Contains("Count <7>: ", output);
            Assert.Contains("default 7", output);
            Assert.Contains("none refused 3", output);
            Assert.Contains("none allowed None", output);
            Assert.Contains("Requires a nonzero value.\nScale: 1.5\nzero 1.5", output);
            Assert.Contains("Requires a positive value.\nLength: 2\nnegative 2", output);
            Assert.Contains("Requires an integer between 3 and 8.\nSides: 8\nlimits 8", output);
            Assert.Contains("Next point [Undo]: ", output);
            Assert.Contains("keyword Keyword Undo then (3,4,0)", output);
            Assert.Contains("Side [Left/Right] <Right>: ", output);
            Assert.Contains("default keyword OK Right", output);
            Assert.Contains("arbitrary Keyword abc", output);
            Assert.Contains("cancel Cancel", output);
        }

        [Fact]
        public void KeywordsKeepLocalAndGlobalNames()
        {
            // "non" matches a local name, "_Yes" names a global keyword, and the empty answer
            // takes the default.
            string output = HostSession.Run("ED_KEYWORDS", "non", "_Yes", "");
            Assert.Contains("copied Yes Non True [Oui/Non] <Oui>", output);
            Assert.Contains("Answer [Oui/Non] <Oui>: ", output);
            Assert.Contains("prompting Yes/Oui True", output);
            Assert.Contains("typed No Yes Yes", output);
        }

        [Fact]
        public void UcsSetsTheDrawingUcsValues()
        {
            string output = HostSession.Run("ED_UCS");
            Assert.Contains("ucs (10,5,0) True True True (10,6,0)", output);
        }

        [Fact]
        public void TraceBoundaryFindsTheSmallestClosedCurveAroundThePoint()
        {
            string output = HostSession.Run("ED_DRAW", "ED_TRACE", "1,1", "ED_TRACE", "5,5", "ED_TRACE", "50,50");
            Assert.Contains("trace 1 2 True True (0,0,0)-(10,10,0)", output);
            Assert.Contains("trace 1 1 True True (3,3,0)-(7,7,0)", output);
            Assert.Contains("trace 0 0", output);
        }

        [Fact]
        public void FileNamePromptsPairFilterAndTypedName()
        {
            string dir = Path.Combine(Path.GetTempPath(), "ed-files-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "plan.dxf"), "");
            try
            {
                // The open prompt takes three answers (a wrong type, a name without extension, an
                // existing file). The save prompt and the last open prompt each take an empty
                // answer.
                string output = HostSession.Run("ED_FILES", Path.Combine(dir, "plan.doc"), Path.Combine(dir, "plan"), Path.Combine(dir, "plan.dxf"), "", "");
                Assert.Contains("Drawing to open - Drawings (*.dwg;*.dxf), Text (*.txt)", output);
                Assert.Contains("Invalid file type.", output);
                Assert.Contains("File not found: " + Path.Combine(dir, "plan.dwg"), output);
                Assert.Contains("open OK plan.dxf", output);
                Assert.Contains("Save as <plan>: ", output);
                Assert.Contains("save OK plan.dwg", output);
                Assert.Contains("none None", output);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void EntityPicksHonourAllowedClasses()
        {
            string output = HostSession.Run("ED_DRAW", "ED_PICK", "25,0.1", "50,50", "7,5", "25,0", "");
            Assert.Contains("Not a circle.", output);
            Assert.Contains("Nothing found.", output);
            Assert.Contains("picked OK Circle (7,5,0)", output);
            Assert.Contains("nested OK Line 0 True", output);
            Assert.Contains("none None", output);
        }

        [Fact]
        public void SelectionTakesPicksWindowsAndRemovals()
        {
            // Answers in order: pick the line, add L1 by keyword, window the square area, switch
            // to removal and pick the inner circle, end. Then 20,21 for the single pick, and 2,2
            // plus an empty answer for the empty selection.
            string output = HostSession.Run("ED_DRAW", "ED_SELECT", "25,0", "la", "W", "-1,-1", "11,11", "R", "7,5", "", "20,21", "2,2", "");
            Assert.Contains("Add things: ", output);
            Assert.Contains("Drop things: ", output);
            Assert.Contains("keyword Layer\n1 found", output);
            Assert.Contains("1 removed, 2 total", output);
            Assert.Contains("selected OK 2/2/2 PickPoint:Line,NonGraphical:Circle (25,0,0)", output);
            Assert.Contains("single OK 1/1/1 PickPoint:Circle", output);
            Assert.Contains("empty Error", output);
        }

        [Fact]
        public void SelectionModesAndSetRules()
        {
            string output = HostSession.Run("ED_DRAW", "ED_MODES");
            Assert.Contains("window OK 2/2/2 Window:Polyline,Window:Circle", output);
            Assert.Contains("crossing OK 1/1/1 Crossing:Polyline", output);
            Assert.Contains("fence OK 2/2/2 Fence:Polyline,Fence:Circle 2", output);
            Assert.Contains("wpolygon OK 2/2/2", output);
            Assert.Contains("cpolygon OK 1/1/1 Crossing:Line", output);
            Assert.Contains("ids 1 NonGraphical True", output);
            Assert.Contains("implied OK 1/1/1 NonGraphical:Line", output);
        }

        [Fact]
        public void FilterRulesCombineTypeLayerAndOperators()
        {
            string output = HostSession.Run("ED_DRAW", "ED_FILTERS");
            Assert.Contains("filters 2 2 1 1 2 2 Error", output);
        }

        [Fact]
        public void JigsAndDragsFollowTypedPoints()
        {
            // 3,4 moves the circle and "exit" is returned as a keyword. 0,5 gives radius 5, the
            // empty answer takes default 4, and *Cancel* ends the third drag. ED_DRAG then takes
            // 25,3.
            string output = HostSession.Run("ED_DRAW", "ED_JIG", "3,4", "exit", "0,5", "", "*Cancel*", "ED_DRAG", "25,3");
            Assert.Contains("entity jig OK (3,4,0)", output);
            Assert.Contains("keyword Keyword Exit (3,4,0)", output);
            Assert.Contains("draw jig OK 5 drawn 1", output);
            Assert.Contains("default OK 4 Cancel", output);
            Assert.Contains("dragged OK (25,3,0) 1 (5,3,0)", output);
        }

        [Fact]
        public void EditorEventsAreRaisedAroundPromptsUntilRemoved()
        {
            string output = HostSession.Run("ED_DRAW", "ED_HOOK", "ED_ASK", "1.4,2.6", "3,4", "25,0", "25,0", "7,5", "", "ED_DRAG", "25.2,3",
                "ED_UNHOOK", "ED_ASK", "1.4,2.6", "3,4", "25,0", "25,0", "7,5", "");
            // Splits at the echo of ED_UNHOOK: everything before it ran with the handlers
            // attached.
            string hooked = output.Substring(0, output.IndexOf("ED_UNHOOK", StringComparison.Ordinal));
            string unhooked = output.Substring(output.IndexOf("ED_UNHOOK", StringComparison.Ordinal));
            Assert.Contains("event entering quiescent", hooked);
            // Removes the prompting-point line before matching, so the check only needs "leaving
            // quiescent" to come directly before the echoed "Where" answer once that line is
            // ignored.
            Assert.Contains("event leaving quiescent\nWhere: 1.4,2.6", hooked.Replace("event prompting point Where True\n", ""));
            Assert.Contains("event prompting point Where True", hooked);
            Assert.Contains("event filter (1.4,2.6,0)\nevent monitor True True True", hooked);
            Assert.Contains("event prompted point OK (1,3,0)\ngot (1,3,0)", hooked);
            Assert.Contains("event prompting distance True", hooked);
            Assert.Contains("event prompted distance 5", hooked);
            Assert.Contains("event entity ending (25,0,0)\nevent prompted entity OK Line", hooked);
            Assert.Contains("event prompting nested True\nevent prompting nested False\nNested: ", hooked);
            Assert.Contains("event added 1 of 1\n", hooked);
            Assert.Contains("event selection ending 1", hooked);
            Assert.Contains("event dragging Move to: \nMove to: 25.2,3", hooked);
            Assert.Contains("event drag ended OK (25,3,0)\ndragged OK (25,3,0)", hooked);
            // Once the handlers are removed, no line from the second "Where" prompt onward may
            // contain "event".
            Assert.DoesNotContain("event", unhooked.Substring(unhooked.IndexOf("Where", StringComparison.Ordinal)));
            Assert.Contains("got (1.4,2.6,0)", unhooked);
        }

        [Fact]
        public void UserInteractionHidesTheModelessWindowWhilePrompting()
        {
            string output = HostSession.Run("ED_INTERACT", "1,1");
            // The point is typed while the form is hidden. "inactive" comes from the second form,
            // which was never shown.
            Assert.Contains("hidden True", output);
            Assert.Contains("got (1,1,0)", output);
            Assert.Contains("back True", output);
            Assert.Contains("inactive Form is not active", output);
        }
    }
}
