// Plot notifications, sheet lists, publishing, the graphics system and the plot/DWF value
// types, each run from the program's start with this assembly's commands as the plug-in.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.GraphicsSystem;
using EvnoTec.ZaldeLix.PlottingServices;
using EvnoTec.ZaldeLix.Publishing;
using EvnoTec.ZaldeLix.Runtime;
using Xunit;

namespace ZwManaged.Tests
{
    /// <summary>The plug-in's commands: they subscribe to the API's notifications and log what they hear.</summary>
    public static class PlotCommands
    {
        /// <summary>
        /// Every handler below appends here, and the tests compare the whole list in order. Because
        /// it is static, it outlives a session, so PlotTests.Run clears it before each one; the
        /// assembly turns off parallel test runs, so no two tests write to it at once.
        /// </summary>
        internal static readonly List<string> Log = new List<string>();
        /// <summary>
        /// Path of the .dsd file that PL_CAPTURE publishes. A test must set it before the session
        /// starts.
        /// </summary>
        internal static string SheetList;
        /// <summary>
        /// Filled only by PL_CAPTURE during its publish. PL_SHEETS, PL_LISTRULES, PL_OPTIONS and
        /// PL_PUBLISHDIALOG all read it, so PL_CAPTURE must come first in the session's input.
        /// </summary>
        internal static DsdData Captured;

        /// <summary>
        /// Reads Application.Publisher on every use rather than caching it.
        /// </summary>
        private static Publisher Pub => Application.Publisher;
        private static void Add(string text) { Log.Add(text); }

        /// <summary>
        /// The handlers live in static readonly fields so that the same delegate instance is passed
        /// to += and to -=. A new lambda written in an unsubscribe line would not equal the one
        /// that was added, and the handler would stay attached.
        /// </summary>
        private static readonly BeginPlotEventHandler BeginPlot = (s, e) => Add("BeginPlot " + e.PlotType);
        private static readonly BeginDocumentEventHandler BeginDocument = (s, e) => Add("BeginDocument " + e.DocumentName + " " + e.Copies + " " + e.PlotToFile + " " + (e.PlotInfo != null));
        /// <summary>
        /// For a drawing with lines at x=1 and x=5, this logs "BeginPage True 2
        /// ForegroundPlotting": one page (so it is the last), two entities, and the state during
        /// the plot.
        /// </summary>
        private static readonly BeginPageEventHandler BeginPage = (s, e) => Add("BeginPage " + e.LastPage + " " + e.PlotPageInfo.EntityCount + " " + PlotFactory.ProcessPlotState);
        private static readonly EndPageEventHandler EndPage = (s, e) => Add("EndPage " + e.Status);
        private static readonly EndDocumentEventHandler EndDocument = (s, e) => Add("EndDocument " + e.Status);
        private static readonly EndPlotEventHandler EndPlot = (s, e) => Add("EndPlot " + e.Status);
        private static readonly PlotCancelledEventHandler PlotCancelled = (s, e) => Add("PlotCancelled");
        private static readonly PageCancelledEventHandler PageCancelled = (s, e) => Add("PageCancelled");

        [CommandMethod("PL_WATCHPLOT")]
        public static void WatchPlot()
        {
            // Subscribes through a fresh manager instance. PL_UNWATCHPLOT uses another fresh
            // instance, and the test still expects removal to work: the PLOT after PL_UNWATCHPLOT
            // adds nothing to the log.
            PlotReactorManager m = new PlotReactorManager();
            m.BeginPlot += BeginPlot; m.BeginDocument += BeginDocument; m.BeginPage += BeginPage; m.EndPage += EndPage;
            m.EndDocument += EndDocument; m.EndPlot += EndPlot; m.PlotCancelled += PlotCancelled; m.PageCancelled += PageCancelled;
        }

        [CommandMethod("PL_UNWATCHPLOT")]
        public static void UnwatchPlot()
        {
            PlotReactorManager m = new PlotReactorManager();
            m.BeginPlot -= BeginPlot; m.BeginDocument -= BeginDocument; m.BeginPage -= BeginPage; m.EndPage -= EndPage;
            m.EndDocument -= EndDocument; m.EndPlot -= EndPlot; m.PlotCancelled -= PlotCancelled; m.PageCancelled -= PageCancelled;
            // Logged after the handlers are gone; the test expects NotPlotting once both plots
            // have ended.
            Add("State " + PlotFactory.ProcessPlotState);
        }

        /// <summary>
        /// Casts each entry to DsdEntry and comma-joins the titles. An empty collection gives "",
        /// which is why the cleared list logs as "clear 0 " with a trailing space.
        /// </summary>
        private static string Titles(System.Collections.IEnumerable entries) => string.Join(",", entries.Cast<DsdEntry>().Select(e => e.Title));

        /// <summary>Publishes the sheet list and keeps a copy of the job's description.</summary>
        [CommandMethod("PL_CAPTURE")]
        public static void Capture()
        {
            // A local handler, removed right after the single publish, so only this PublishDsd
            // call fills Captured. It stores e.DsdData.Copy() rather than e.DsdData itself.
            AboutToBeginPublishingEventHandler keep = (s, e) => Captured = e.DsdData.Copy();
            Pub.AboutToBeginPublishing += keep;
            // The test expects this publish to return 0.
            Add("PublishDsd " + Pub.PublishDsd(SheetList, null));
            Pub.AboutToBeginPublishing -= keep;
        }

        /// <summary>Reorders the captured sheets and publishes them again.</summary>
        [CommandMethod("PL_SHEETS")]
        public static void Sheets()
        {
            DsdData d = Captured;
            DsdEntryCollection c = d.GetDsdEntryCollection();
            // For the test's sheet list (TYPE 1, COPIES 2), this logs "out.dwf MultiDwf 2
            // First,Second,Third a.dwg Model".
            Add(Path.GetFileName(d.DestinationName) + " " + d.SheetType + " " + d.NoOfCopies + " " + Titles(c) + " " + Path.GetFileName(((DsdEntry)c[0]).DwgName) + " " + ((DsdEntry)c[0]).Layout);
            // Worked trace: removing index 0 leaves Second,Third. Inserting a copy of the new c[0]
            // at index 1 then gives Second,Second,Third.
            c.RemoveAt(0);
            c.Insert(1, ((DsdEntry)c[0]).Copy());
            // CopyTo keeps the collection's order, so both titles lists log as
            // Second,Second,Third.
            DsdEntry[] copies = new DsdEntry[c.Count];
            c.CopyTo(copies, 0);
            Add(Titles(c) + " " + Titles(copies));
            // The edited entries must be set back on d before d is published. Setting NoOfCopies
            // on the copy leaves d at 2, so this line logs "2 5".
            d.SetDsdEntryCollection(c);
            DsdData copy = d.Copy();
            copy.NoOfCopies = 5;
            Add(Titles(d.GetDsdEntryCollection()) + " " + d.NoOfCopies + " " + copy.NoOfCopies);
            // Publishes the edited job. The test then finds sheets b, b, c in out.dwf.
            Pub.PublishExecute(d, null);
        }

        /// <summary>
        /// Logs "ok", or the type name of whatever was thrown. System.Exception is written out in
        /// full because the Runtime namespace, also imported, has its own Exception type, and the
        /// short name would be ambiguous.
        /// </summary>
        private static void Try(string what, Action action)
        {
            try { action(); Add(what + " ok"); }
            catch (System.Exception e) { Add(what + " " + e.GetType().Name); }
        }

        [CommandMethod("PL_LISTRULES")]
        public static void ListRules()
        {
            DsdEntryCollection c = Captured.GetDsdEntryCollection();
            // Index Count is one past the end for get, set and RemoveAt, and -1 is before the
            // start for Insert. The test expects all four to throw ArgumentOutOfRangeException.
            Try("get", () => { object x = c[c.Count]; });
            Try("set", () => c[c.Count] = c[0]);
            Try("removeAt", () => c.RemoveAt(c.Count));
            Try("insert", () => c.Insert(-1, c[0]));
            // Insert at index Count is allowed and appends. The list becomes
            // First,Second,Third,First.
            c.Insert(c.Count, c[0]);
            // Add returns the new item's index, so the loop logs 4 through 9. It reads c[i] while
            // the list grows. Trace: F,S,T,F gains F, S, T, F, F, S, giving F,S,T,F,F,S,T,F,F,S.
            for (int i = 0; i < 6; i++)
                Add("add " + c.Add(c[i]));
            // Replacing index 1 with Third gives the logged "10
            // First,Third,Third,First,First,Second,Third,First,First,Second".
            c[1] = c[2];
            Add(c.Count + " " + Titles(c));
            // After dropping the last entry, 9 remain. The array has one extra slot, so copying
            // from offset 1 leaves slot 0 null, and Skip(1) drops it before Titles casts.
            c.RemoveAt(c.Count - 1);
            DsdEntry[] copies = new DsdEntry[c.Count + 1];
            c.CopyTo(copies, 1);
            Add(Titles(copies.Skip(1)));
            c.Clear();
            Add("clear " + c.Count + " " + Titles(c));
        }

        /// <summary>
        /// Keeps only the file name, so log lines do not depend on the random temp folder.
        /// </summary>
        private static string Name(string file) => Path.GetFileName(file);

        private static readonly AboutToBeginBackgroundPublishingEventHandler Background = (s, e) => Add("AboutToBeginBackgroundPublishing " + e.DsdData.GetDsdEntryCollection().Count);
        private static readonly AboutToBeginPublishingEventHandler Beginning = (s, e) => Add("AboutToBeginPublishing " + (e.PlotLogger != null));
        private static readonly BeginPublishingSheetEventHandler PublishingSheet = (s, e) => Add("BeginPublishingSheet " + e.DsdEntry.Title + " " + e.UniqueId);
        private static readonly BeginAggregationEventHandler Aggregation = (s, e) => Add("BeginAggregation " + Name(e.DwfFileName));
        private static readonly AboutToEndPublishingEventHandler Ending = (s, e) => Add("AboutToEndPublishing " + Name(e.DwfFileName) + " " + e.IsMultiSheetDwf);
        private static readonly AboutToMoveFileEventHandler Moving = (s, e) => Add("AboutToMoveFile " + Name(e.DwfFileName) + " " + File.Exists(e.TemporaryDwfFileName));
        private static readonly EndPublishEventHandler Ended = (s, e) => Add("EndPublish " + Name(e.DwfFileName));
        private static readonly CancelledOrFailedPublishingEventHandler Failed = (s, e) => Add("CancelledOrFailedPublishing " + Name(e.DwfFileName));
        /// <summary>
        /// Counts the entities in the sheet's current space: 1, 2 and 0 for a.dwg, b.dwg and c.dwg.
        /// </summary>
        private static readonly BeginSheetEventHandler BeginSheet = (s, e) => Add("BeginSheet " + e.Database.CurrentSpaceEntities().Count());
        private static readonly EndSheetEventHandler EndSheet = (s, e) => Add("EndSheet " + (e.PlotLayoutId == e.Database.CurrentSpaceId));
        /// <summary>
        /// Casts every entity to Line, which fits the drawings PlotTests writes, since they hold
        /// nothing but lines. The log shows the start X and whether a unique id came with the
        /// entity.
        /// </summary>
        private static readonly BeginEntityEventHandler BeginEntity = (s, e) => Add("BeginEntity " + ((Line)e.Entity).StartPoint.X + " " + (e.UniqueEntityId.Length > 0));
        private static readonly EndEntityEventHandler EndEntity = (s, e) => Add("EndEntity " + ((Line)e.Entity).StartPoint.X);
        private static readonly InitPublishOptionsDialogEventHandler OptionsDialog = (s, e) => Add("InitPublishOptionsDialog " + e.DsdData.GetDsdEntryCollection().Count);

        [CommandMethod("PL_WATCHPUB")]
        public static void WatchPublishing()
        {
            Publisher p = Pub;
            p.AboutToBeginBackgroundPublishing += Background; p.AboutToBeginPublishing += Beginning; p.BeginPublishingSheet += PublishingSheet;
            p.BeginAggregation += Aggregation; p.AboutToEndPublishing += Ending; p.AboutToMoveFile += Moving; p.EndPublish += Ended;
            p.CancelledOrFailedPublishing += Failed; p.BeginSheet += BeginSheet; p.EndSheet += EndSheet; p.BeginEntity += BeginEntity;
            p.EndEntity += EndEntity; p.InitPublishOptionsDialog += OptionsDialog;
        }

        [CommandMethod("PL_UNWATCHPUB")]
        public static void UnwatchPublishing()
        {
            Publisher p = Pub;
            p.AboutToBeginBackgroundPublishing -= Background; p.AboutToBeginPublishing -= Beginning; p.BeginPublishingSheet -= PublishingSheet;
            p.BeginAggregation -= Aggregation; p.AboutToEndPublishing -= Ending; p.AboutToMoveFile -= Moving; p.EndPublish -= Ended;
            p.CancelledOrFailedPublishing -= Failed; p.BeginSheet -= BeginSheet; p.EndSheet -= EndSheet; p.BeginEntity -= BeginEntity;
            p.EndEntity -= EndEntity; p.InitPublishOptionsDialog -= OptionsDialog;
        }

        /// <summary>Only BeginSheet's handler goes: EndEntity, on a bit of its own, stays.</summary>
        [CommandMethod("PL_DROPSHEET")]
        public static void DropBeginSheet() { Pub.BeginSheet -= BeginSheet; }

        /// <summary>The options dialog over the captured sheets, then a publish of its result.</summary>
        [CommandMethod("PL_OPTIONS")]
        public static void Options()
        {
            // Status is logged with the result's sheet type and destination, or "-" when no
            // DsdData comes back. The tests expect "Options OK SingleDwf single.dwf" and "Options
            // Cancel -".
            OptionsDialogResult r = Pub.ShowDwfOptionsDialog(Captured, null, "DWF options");
            Add("Options " + r.Status + " " + (r.DsdData == null ? "-" : r.DsdData.SheetType + " " + Name(r.DsdData.DestinationName)));
            // Publishes only when the dialog returned a job.
            if (r.DsdData != null)
                Pub.PublishExecute(r.DsdData, null);
        }

        [CommandMethod("PL_PUBLISHDIALOG")]
        public static void PublishDialog()
        {
            // Passes a page setup list holding "A3"; the test expects "Page setups: A3" in the
            // transcript.
            Pub.ShowPublishDialog(Captured, null, new System.Collections.Specialized.StringCollection { "A3" }, null, "DWF options", "Options...");
        }

        /// <summary>
        /// The test expects this to write plan-Model.dwf, ending with the drawing's line at x=4.
        /// </summary>
        [CommandMethod("PL_PUBLISHLAYOUTS")]
        public static void PublishLayouts() { Pub.PublishSelectedLayouts(false); }

        /// <summary>
        /// Keeps the created view so that ViewToBeDestroyed can check it is the same object. The
        /// test expects "ViewToBeDestroyed True".
        /// </summary>
        private static readonly ViewWasCreatedEventHandler ViewCreated = (s, e) => { CreatedView = e.View; Add("ViewWasCreated"); };
        private static readonly ViewToBeDestroyedEventHandler ViewDestroyed = (s, e) => Add("ViewToBeDestroyed " + (e.View == CreatedView));
        private static readonly GsToBeUnloadedEventHandler GsUnloaded = (s, e) => Add("GsToBeUnloaded");
        private static readonly ConfigWasModifiedEventHandler ConfigModified = (s, e) => Add("ConfigWasModified");
        private static View CreatedView;
        /// <summary>
        /// Holds the manager that PL_GS subscribed to. PL_UNGS then removes the handlers from that
        /// manager, not from whichever document is active after the test's CLOSE and NEW.
        /// </summary>
        private static Manager Gs;

        [CommandMethod("PL_GS")]
        public static void Graphics()
        {
            Manager m = Gs = Application.DocumentManager.MdiActiveDocument.GraphicsManager;
            m.ViewWasCreated += ViewCreated; m.ViewToBeDestroyed += ViewDestroyed; m.GsToBeUnloaded += GsUnloaded; m.ConfigWasModified += ConfigModified;
            // With create set to false, no view exists yet, so this logs "none True". The next
            // call creates one and raises ViewWasCreated before "same" is logged.
            Add("none " + (m.GetGsView(1, false) == null));
            View view = m.GetGsView(1, true);
            Add("same " + (view == CreatedView) + " " + (m.GetGsView(1, false) == view));
            // Copies viewport 1 into the view, then the view into viewport 2. After the test's
            // ZOOM from 0,0 to 20,10, viewport 2 reports target 10,5,0 (the window's centre) and
            // size 20 x 10.
            m.SetViewFromViewport(view, 1);
            m.SetViewportFromView(2, view);
            // Only two viewports exist after VPORTS 2, so viewport 3 throws. Its ErrorStatus is
            // expected to be InvalidInput.
            try { m.SetViewportFromView(3, view); }
            catch (EvnoTec.ZaldeLix.Runtime.Exception e) { Add("viewport 3 " + e.ErrorStatus); }
        }

        [CommandMethod("PL_UNGS")]
        public static void Ungraphics()
        {
            Manager m = Gs;
            m.ViewWasCreated -= ViewCreated; m.ViewToBeDestroyed -= ViewDestroyed; m.GsToBeUnloaded -= GsUnloaded; m.ConfigWasModified -= ConfigModified;
        }
    }

    public class PlotTests
    {
        private static string NewFolder()
        {
            // Each test gets its own temp folder, so the fixed file names (set.dsd, out.dwf, a.dwg
            // and so on) never collide between tests.
            string folder = Path.Combine(Path.GetTempPath(), "zwplot-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>Writes a drawing file holding a line from (x,0) to (x,1) at each x.</summary>
        private static string Drawing(string folder, string name, params int[] lines)
        {
            string file = Path.Combine(folder, name);
            File.WriteAllLines(file, new[] { DrawingFile.Magic + " 1" }.Concat(lines.Select(x => "ENTITY LINE 0 " + x + ",0,0 " + x + ",1,0")));
            return file;
        }

        /// <summary>A sheet list of a.dwg (a line at 1), b.dwg (lines at 2 and 3) and c.dwg (none).</summary>
        private static string SheetList(string folder, string destination, int type)
        {
            Drawing(folder, "a.dwg", 1);
            Drawing(folder, "b.dwg", 2, 3);
            Drawing(folder, "c.dwg");
            string file = Path.Combine(folder, "set.dsd");
            // Each SHEET line is drawing|layout|title. The tests read TYPE 1 back as MultiDwf, and
            // the DESTINATION is relative to the list's folder.
            File.WriteAllLines(file, new[] { "ZALDELIX-DSD 1", "DESTINATION " + destination, "TYPE " + type, "COPIES 2",
                "SHEET a.dwg|Model|First", "SHEET b.dwg|Model|Second", "SHEET c.dwg|Model|Third" });
            return file;
        }

        /// <summary>Runs a session (on a drawing file, or a new drawing) and gives its transcript; the log is the plug-in's.</summary>
        private static string Run(string drawing, params string[] lines)
        {
            // Log is static and survives between sessions, so it is cleared before each one.
            PlotCommands.Log.Clear();
            // A drawing path, when given, follows --load and this assembly as an extra program
            // argument.
            return HostSession.RunWith(drawing == null ? new string[0] : new[] { drawing }, lines);
        }

        [Fact]
        public void PlotOfTheDrawingRaisesTheNotificationsInOrder()
        {
            string folder = NewFolder();
            string plot = Path.Combine(folder, "plan.plt");
            // Order matters. The first PLOT succeeds, and the second targets a folder that does
            // not exist, so it is cancelled with PageCancelled and PlotCancelled. The third, after
            // unwatching, must still write a file yet log nothing.
            Run(Drawing(folder, "plan.dwg", 1, 5), "PL_WATCHPLOT", "PLOT " + plot, "PLOT " + Path.Combine(folder, "missing", "x.plt"), "PL_UNWATCHPLOT", "PLOT " + plot + "2");
            Assert.Equal(new[]
            {
                "BeginPlot Plot", "BeginDocument plan.dwg 1 True True", "BeginPage True 2 ForegroundPlotting", "EndPage SheetContinue", "EndDocument Continue", "EndPlot Continue",
                "BeginPlot Plot", "BeginDocument plan.dwg 1 True True", "BeginPage True 2 ForegroundPlotting", "PageCancelled", "EndPage SheetCanceledByCaller",
                "PlotCancelled", "EndDocument CanceledByCaller", "EndPlot CanceledByCaller", "State NotPlotting",
            }, PlotCommands.Log);
            string[] page = File.ReadAllLines(plot);
            // The first four lines of the plot file are skipped. The extents span both lines:
            // minimum 1,0,0 and maximum 5,1,0.
            Assert.Equal(new[] { "EXTENTS 1,0,0 5,1,0", "ENTITY LINE 0 1,0,0 1,1,0", "ENTITY LINE 0 5,0,0 5,1,0" }, page.Skip(4));
            Assert.True(File.Exists(plot + "2"));
        }

        [Fact]
        public void SheetListIsReadChangedAndPublishedAgain()
        {
            string folder = NewFolder();
            PlotCommands.SheetList = SheetList(folder, "out.dwf", 1);
            Run(null, "PL_CAPTURE", "PL_SHEETS");
            Assert.Equal(new[]
            {
                "PublishDsd 0", "out.dwf MultiDwf 2 First,Second,Third a.dwg Model",
                "Second,Second,Third Second,Second,Third", "Second,Second,Third 2 5",
            }, PlotCommands.Log);
            IEnumerable<string> sheets = File.ReadAllLines(Path.Combine(folder, "out.dwf")).Where(l => l.StartsWith("SHEET "));
            // Substring(6) drops "SHEET ". GetFileName then keeps the text after the last folder
            // separator, leaving drawing|layout|title.
            Assert.Equal(new[] { "b.dwg|Model|Second", "b.dwg|Model|Second", "c.dwg|Model|Third" }, sheets.Select(l => Path.GetFileName(l.Substring(6))));
        }

        [Fact]
        public void SheetListCollectionKeepsItsBoundsAndOrder()
        {
            PlotCommands.SheetList = SheetList(NewFolder(), "out.dwf", 1);
            Run(null, "PL_CAPTURE", "PL_LISTRULES");
            Assert.Equal(new[]
            {
                "PublishDsd 0", "get ArgumentOutOfRangeException", "set ArgumentOutOfRangeException", "removeAt ArgumentOutOfRangeException",
                "insert ArgumentOutOfRangeException", "add 4", "add 5", "add 6", "add 7", "add 8", "add 9",
                "10 First,Third,Third,First,First,Second,Third,First,First,Second", "First,Third,Third,First,First,Second,Third,First,First", "clear 0 ",
            }, PlotCommands.Log);
        }

        [Fact]
        public void PublishJobRaisesThePublisherEvents()
        {
            string folder = NewFolder();
            string list = PlotCommands.SheetList = SheetList(folder, "out.dwf", 1);
            // Destination in a missing folder, and one sheet with no layout or title. The log
            // shows an empty title as a double space, then CancelledOrFailedPublishing.
            // PL_DROPSHEET runs before this publish, so no BeginSheet line appears here, while
            // EndSheet still does.
            File.WriteAllLines(Path.Combine(folder, "bad.dsd"), new[] { "ZALDELIX-DSD 1", "DESTINATION missing/out.dwf", "TYPE 1", "SHEET a.dwg" });
            // After PL_OPTIONS, the lines "No" and the single.dwf path answer the dialog. The test
            // expects a SingleDwf job from that answer.
            Run(null, "PL_WATCHPUB", "PUBLISH " + list, "PL_DROPSHEET", "PUBLISH " + Path.Combine(folder, "bad.dsd"),
                "PL_CAPTURE", "PL_OPTIONS", "No", Path.Combine(folder, "single.dwf"), "PL_UNWATCHPUB");
            // UniqueId joins drawing name and layout, for example "a-Model".
            string[] job = { "AboutToBeginBackgroundPublishing 3", "AboutToBeginPublishing True",
                "BeginPublishingSheet First a-Model", "BeginSheet 1", "BeginEntity 1 True", "EndEntity 1", "EndSheet True",
                "BeginPublishingSheet Second b-Model", "BeginSheet 2", "BeginEntity 2 True", "EndEntity 2", "BeginEntity 3 True", "EndEntity 3", "EndSheet True",
                "BeginPublishingSheet Third c-Model", "BeginSheet 0", "EndSheet True",
                "BeginAggregation out.dwf", "AboutToEndPublishing out.dwf True", "AboutToMoveFile out.dwf True", "EndPublish out.dwf",
                "AboutToBeginBackgroundPublishing 1", "AboutToBeginPublishing True", "BeginPublishingSheet  a-Model", "BeginEntity 1 True", "EndEntity 1", "EndSheet True",
                "BeginAggregation out.dwf", "AboutToEndPublishing out.dwf True", "AboutToMoveFile out.dwf True", "CancelledOrFailedPublishing out.dwf" };
            List<string> log = PlotCommands.Log;
            Assert.Equal(job, log.Take(job.Length));
            Assert.Equal(new[] { "InitPublishOptionsDialog 3", "Options OK SingleDwf single.dwf", "AboutToBeginBackgroundPublishing 3" },
                log.SkipWhile(l => !l.StartsWith("Init")).Take(3));
            // In the single-sheet job, AboutToEndPublishing names the folder and reports False for
            // multi-sheet. Each sheet then moves to its own file, for example a-Model.dwf.
            Assert.Equal(new[] { "AboutToEndPublishing " + Path.GetFileName(folder) + " False", "AboutToMoveFile a-Model.dwf True" }, log.SkipWhile(l => !l.EndsWith("False")).Take(2));
            Assert.Equal("EndPublish " + Path.GetFileName(folder), log.Last());
            Assert.True(File.Exists(Path.Combine(folder, "c-Model.dwf")));
        }

        [Fact]
        public void PublisherHandsDialogsAndLayoutsToTheHost()
        {
            string folder = NewFolder();
            PlotCommands.SheetList = SheetList(folder, "out.dwf", 1);
            string again = Path.Combine(folder, "again.dwf");
            // These lines answer the publish dialog (Options, Yes, the again.dwf path, Cancel) and
            // the options dialog (*Cancel*). The empty line at the end answers the second publish
            // dialog.
            string transcript = Run(Drawing(folder, "plan.dwg", 4), "PL_CAPTURE", "PL_PUBLISHDIALOG", "Options", "Yes", again, "Cancel",
                "PL_OPTIONS", "*Cancel*", "PL_PUBLISHLAYOUTS", "PL_PUBLISHDIALOG", "");
            Assert.Contains("Page setups: A3", transcript);
            Assert.Contains("Options Cancel -", PlotCommands.Log);
            Assert.Equal("ENTITY LINE 0 4,0,0 4,1,0", File.ReadAllLines(Path.Combine(folder, "plan-Model.dwf")).Last());
            // Exactly one transcript line may report publishing 3 sheets to again.dwf.
            Assert.Single(transcript.Split('\n'), l => l.StartsWith("Published 3 sheet(s) to " + again));
        }

        [Fact]
        public void GraphicsManagerCopiesViewsAndRaisesItsEvents()
        {
            // Sets up two viewports and zooms the window 0,0 to 20,10 before PL_GS. VPORTS,
            // 3DCONFIG, CLOSE and NEW then raise the remaining graphics events in the expected
            // order.
            string transcript = Run(null, "VPORTS 2", "ZOOM", "0,0", "20,10", "PL_GS", "VPORTS", "", "3DCONFIG", "No", "CLOSE", "NEW", "PL_UNGS");
            Assert.Equal(new[] { "none True", "ViewWasCreated", "same True True", "viewport 3 InvalidInput", "ConfigWasModified", "ViewToBeDestroyed True", "GsToBeUnloaded" },
                PlotCommands.Log);
            Assert.Contains("Viewport 2: target 10,5,0 direction 0,0,1 size 20 x 10", transcript);
        }
    }
}
