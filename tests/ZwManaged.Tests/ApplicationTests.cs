/*
 * Exercises the host's plug-in application API from the outside. AppCommands holds the commands
 * and LISP functions a plug-in registers through attributes, and ApplicationTests starts host
 * sessions with a list of command lines and typed answers, then checks the text the session
 * printed. Commands report through Say, which writes to the active document's command line. Event
 * handlers append to the shared static Log string, which tests reset before a run and inspect
 * afterwards. AP_WATCH and AP_APPEVENTS never remove their handlers, so the expected event
 * sequences depend on the order of the inputs given to each session.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
using Xunit;
using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;

namespace ZwManaged.Tests
{
    /// <summary>A plug-in author's commands, used by the application tests.</summary>
    public class AppCommands
    {
        /// <summary>
        /// Per-instance counter for AP_COUNT. The instance-command test expects the count to
        /// restart at 1 in a drawing made by NEW while it keeps climbing in the first drawing, so
        /// it relies on the host keeping a separate AppCommands object for each document.
        /// </summary>
        private int mRuns;

        /// <summary>
        /// Looks up the document active at call time rather than caching an editor, so output lands
        /// in whichever drawing the command runs in.
        /// </summary>
        private static void Say(string text) => Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(text + "\n");

        /// <summary>
        /// The load test runs this once as AP_HELLO and once as ap_hello after NETLOAD and expects
        /// two greetings, so command names are matched regardless of case.
        /// </summary>
        [CommandMethod("AP_HELLO")]
        public static void Hello() => Say("Hello from a plug-in");

        /// <summary>
        /// Pre-increment makes the first run in a document print 1, and the second run in the same
        /// document print 2.
        /// </summary>
        [CommandMethod("AP_COUNT")]
        public void Count() => Say("runs in " + Path.GetFileName(Application.DocumentManager.MdiActiveDocument.Name) + ": " + (++mRuns));

        /// <summary>
        /// Throws on every run so the failure test can check that the exception type and message
        /// reach the output and that later commands still run.
        /// </summary>
        [CommandMethod("AP_FAIL")]
        public static void Fail() => throw new InvalidOperationException("broken on purpose");

        /// <summary>
        /// Runs ap_hello through the debug helper; the failure test counts its greeting as the
        /// second one, after AP_HELLO.
        /// </summary>
        [CommandMethod("AP_DEBUG")]
        public static void Debug() => NetCommandDebugHelper.Execute("ap_hello");

        [LispFunction("ap-add")]
        public static double Add(ResultBuffer args)
        {
            // Sums every argument as a double, so (ap-add 1 2.5 3) gives 1 + 2.5 + 3 = 6.5, and a
            // call with no arguments returns 0.
            double sum = 0;
            foreach (TypedValue v in args)
                sum += Convert.ToDouble(v.Value);
            return sum;
        }

        [LispFunction("ap-describe")]
        public static ResultBuffer Describe(ResultBuffer args)
        {
            // Returns one text item per argument naming its runtime .NET type. The test passes
            // "text", 4 and '(1 2 3) and expects String, Int16 and Point3d, so the host passes
            // LISP integers as 16-bit values and a three-number list as a point.
            ResultBuffer result = new ResultBuffer();
            foreach (TypedValue v in args)
                result.Add(new TypedValue((int)LispDataType.Text, v.Value.GetType().Name));
            return result;
        }

        [CommandMethod("AP_DOCS")]
        public static void Docs()
        {
            // Prints the document count followed by each file name with a trailing semicolon. The
            // test expects "DrawingN.dwg;ap_docs.dwg;", so enumeration follows the order in which
            // drawings were opened.
            DocumentCollection dm = Application.DocumentManager;
            string names = "";
            foreach (Document d in dm)
                names += Path.GetFileName(d.Name) + ";";
            Say("count " + dm.Count + ": " + names);
        }

        /// <summary>
        /// Shared record of events, appended to by the handlers of AP_WATCH and AP_APPEVENTS. Every
        /// entry ends in a semicolon so tests can match consecutive events as one substring. It is
        /// internal so tests can clear it before a run.
        /// </summary>
        internal static string Log = "";

        [CommandMethod("AP_WATCH", CommandFlags.Session)]
        public static void Watch()
        {
            // Session command that subscribes once to manager-wide document events and to the
            // events of the document active at that moment. Drawings opened later get only the
            // manager handlers.
            DocumentCollection dm = Application.DocumentManager;
            dm.DocumentCreated += (s, e) => Log += "created " + Path.GetFileName(e.Document.Name) + ";";
            dm.DocumentActivated += (s, e) => Log += "activated " + Path.GetFileName(e.Document.Name) + ";";
            dm.DocumentToBeDestroyed += (s, e) => Log += "destroying " + Path.GetFileName(e.Document.Name) + ";";
            // DocumentDestroyed reports through e.FileName, since these arguments carry a name
            // rather than a Document.
            dm.DocumentDestroyed += (s, e) => Log += "destroyed " + Path.GetFileName(e.FileName) + ";";
            // Captured by the close handlers below, so the veto check reads the UserData of this
            // document, not of whichever one is active when the close happens.
            Document doc = dm.MdiActiveDocument;
            doc.CommandWillStart += (s, e) => Log += "start " + e.GlobalCommandName + ";";
            doc.CommandEnded += (s, e) => Log += "end " + e.GlobalCommandName + ";";
            doc.CommandFailed += (s, e) => Log += "failed " + e.GlobalCommandName + ";";
            doc.UnknownCommand += (s, e) => Log += "unknown " + e.GlobalCommandName + ";";
            doc.LispWillStart += (s, e) => Log += "lisp " + e.FirstLine + ";";
            doc.LispEnded += (s, e) => Log += "lisp ended;";
            // Vetoes the close when AP_KEEP has stored "keep" in this document's UserData; tests
            // then expect "begin close;close aborted;" rather than "close starts;".
            doc.BeginDocumentClose += (s, e) => { Log += "begin close;"; if (doc.UserData.ContainsKey("keep")) e.Veto(); };
            doc.CloseWillStart += (s, e) => Log += "close starts;";
            doc.CloseAborted += (s, e) => Log += "close aborted;";
        }

        /// <summary>
        /// Passes the active drawing's own name to Add. The test expects a new DrawingN name whose
        /// LIST shows the line from ap_docs.dwg, so Add uses the argument as a template to copy.
        /// </summary>
        [CommandMethod("AP_FROM_CURRENT", CommandFlags.Session)]
        public static void FromCurrent() => Say("new " + Path.GetFileName(Application.DocumentManager.Add(Application.DocumentManager.MdiActiveDocument.Name).Name));

        /// <summary>
        /// When a close is vetoed during the quit, the test expects "quit aborted" and the session
        /// keeps accepting commands.
        /// </summary>
        [CommandMethod("AP_QUIT")]
        public static void Quit() => Application.Quit();

        /// <summary>
        /// Only has an effect once AP_WATCH has subscribed its BeginDocumentClose handler for this
        /// document.
        /// </summary>
        [CommandMethod("AP_KEEP")]
        public static void Keep() => Application.DocumentManager.MdiActiveDocument.UserData["keep"] = true;

        [CommandMethod("AP_LOCK", CommandFlags.Session)]
        public static void Lock()
        {
            // Takes a write lock in a using block, then asks for ExclusiveWrite while a handler
            // vetoes that mode. The test expects "locked Write", then "after NotLocked", then
            // "vetoed" and "refused, still NotLocked". So disposing the lock restores the earlier
            // mode, and a vetoed request throws the runtime exception caught below while leaving
            // the mode unchanged.
            DocumentCollection dm = Application.DocumentManager;
            // Vetoes only requests for ExclusiveWrite, so the plain write lock in the using block
            // goes through.
            DocumentLockModeChangedEventHandler veto = (s, e) => { if (e.MyCurrentMode == DocumentLockMode.ExclusiveWrite) e.Veto(); };
            dm.DocumentLockModeChanged += veto;
            dm.DocumentLockModeChangeVetoed += (s, e) => Say("vetoed");
            Document doc = dm.MdiActiveDocument;
            using (doc.LockDocument())
                Say("locked " + doc.LockMode());
            Say("after " + doc.LockMode());
            try
            {
                doc.LockDocument(DocumentLockMode.ExclusiveWrite, null, null, false);
            }
            catch (EvnoTec.ZaldeLix.Runtime.Exception)
            {
                Say("refused, still " + doc.LockMode());
            }
            // Removes only the veto handler; the "vetoed" message handler stays attached for the
            // rest of the session.
            dm.DocumentLockModeChanged -= veto;
        }

        [CommandMethod("AP_DB")]
        public static void Db()
        {
            // Starts a transaction from the document, pairs PushDbmod with PopDbmod inside it, and
            // checks that the transaction refers back to the same manager. The test expects
            // "database True, transaction AppTransaction, True".
            Document doc = Application.DocumentManager.MdiActiveDocument;
            using (Transaction tr = doc.TransactionManager.StartTransaction())
            {
                doc.PushDbmod();
                doc.PopDbmod();
                Say("database " + (doc.Database != null) + ", transaction " + tr.GetType().Name + ", " + (tr.TransactionManager == doc.TransactionManager));
                tr.Commit();
            }
        }

        /// <summary>
        /// Discards the active drawing without saving; after AP_WATCH the test expects "begin
        /// close;close starts;".
        /// </summary>
        [CommandMethod("AP_CLOSE", CommandFlags.Session)]
        public static void Close() => Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();

        [CommandMethod("AP_VARS")]
        public static void Vars()
        {
            // The changed handler is removed after USERR1, while the changing handler is never
            // removed. So setting USERI1 logs only "changing". A later SETVAR USERS1 in the same
            // session still logs "changing USERS1".
            SystemVariableChangedEventHandler changed = (s, e) => Say("changed " + e.Name);
            Application.SystemVariableChanging += (s, e) => Say("changing " + e.Name);
            Application.SystemVariableChanged += changed;
            Application.SetSystemVariable("USERR1", 2.5);
            Say("USERR1 = " + Application.GetSystemVariable("USERR1"));
            Application.SystemVariableChanged -= changed;
            Application.SetSystemVariable("USERI1", (short)7);
            // Reading an unknown variable is expected to give null rather than throw, printed as
            // "unknown: True".
            Say("unknown: " + (Application.GetSystemVariable("NOSUCHVAR") == null));
        }

        [CommandMethod("AP_APPEVENTS")]
        public static void AppEvents()
        {
            // Each run adds new handlers without removing old ones, so running this twice in one
            // session logs each event twice.
            Application.BeginQuit += (s, e) => Log += "begin quit;";
            Application.QuitAborted += (s, e) => Log += "quit aborted;";
            Application.QuitWillStart += (s, e) => Log += "quit will start;";
            Application.Idle += (s, e) => Log += "idle;";
            // Adds a "Plug-in" tab to the options dialog. Its callback logs "tab ok;" when the
            // dialog is confirmed with OK, and the tab appears after Files in the printed tab
            // list.
            Application.DisplayingOptionDialog += (s, e) => e.AddTab("Plug-in", new TabbedDialogExtension(new Panel(), () => Log += "tab ok;"));
        }

        [CommandMethod("AP_CONFIG")]
        public static void Config()
        {
            // Writes a string, an int, a Rectangle and an enum to a new profile subsection, closes
            // it, then reopens it by name and reads each value back with a typed default. It then
            // deletes one property and the whole subsection. A missing property returns the
            // supplied default. The Rectangle prints through its own ToString as
            // {X=1,Y=2,Width=3,Height=4}.
            IConfigurationSection profile = UserConfigurationManager.OpenCurrentProfile();
            IConfigurationSection sub = profile.CreateSubsection("ApTest");
            sub.WriteProperty("Name", "value");
            sub.WriteProperty("Size", 42);
            sub.WriteProperty("Bounds", new Rectangle(1, 2, 3, 4));
            sub.WriteProperty("Style", FormBorderStyle.Fixed3D);
            sub.Close();
            IConfigurationSection again = profile.OpenSubsection("ApTest");
            Say("read " + again.ReadProperty("Name", "") + " " + again.ReadProperty("Size", 0) + " " + again.ReadProperty("Bounds", Rectangle.Empty)
                + " " + again.ReadProperty("Missing", "default") + " " + again.Contains("Size") + " " + again.ReadProperty("Style", FormBorderStyle.None));
            again.Delete("Size");
            Say("after delete " + again.Contains("Size"));
            again.Close();
            profile.DeleteSubsection("ApTest");
            Say("subsection " + profile.ContainsSubsection("ApTest"));
            profile.Close();
            IConfigurationSection global = UserConfigurationManager.OpenGlobalSection();
            // The test expects the global section to report that it is writable.
            Say("global read-only " + global.IsReadOnly);
            global.Close();
        }

        [CommandMethod("AP_DIALOG")]
        public static void Dialog()
        {
            // Shows a fresh form twice. Each Shown handler prints the form's location before
            // moving it to (33,44) and closing it. On the second pass the host gives the new form
            // the location set in the first, which is where the test's "bounds {X=33,Y=44}" comes
            // from.
            for (int i = 0; i < 2; i++)
            {
                using (Form form = new Form { FormBorderStyle = FormBorderStyle.Sizable, StartPosition = FormStartPosition.Manual })
                {
                    form.Shown += (s, e) =>
                    {
                        Say("owner " + (form.Owner != null) + ", bounds " + form.Bounds.Location);
                        form.Bounds = new Rectangle(33, 44, 300, 200);
                        form.Close();
                    };
                    Application.ShowModalDialog(form);
                }
            }
        }

        [CommandMethod("AP_UNITS")]
        public static void Units()
        {
            // Half a degree past 45°, i.e. 45.5°, which prints as 45.50 in degrees and as 45d30'
            // in degrees-minutes-seconds. π/2 is 100 grads.
            double a = Math.PI / 4 + Math.PI / 180 / 2;
            Say("angles " + Converter.AngleToString(a, AngularUnitFormat.Degrees, 2) + " | "
                + Converter.AngleToString(a, AngularUnitFormat.DegreesMinutesSeconds, 2) + " | "
                + Converter.AngleToString(Math.PI / 2, AngularUnitFormat.Grads, 1) + " | "
                + Converter.AngleToString(1, AngularUnitFormat.Radians, 3) + " | "
                + Converter.AngleToString(Math.PI / 3, AngularUnitFormat.Surveyor, 0));
            // Parsed angles are converted back to degrees. "45d30'" gives 45.5. "N 30d E" gives 60
            // because the bearing counts 30° from north toward east, while the result counts from
            // the X axis (90 − 30). "100g" gives 90.
            Say("parsed " + Math.Round(Converter.StringToAngle("45d30'", AngularUnitFormat.Degrees) * 180 / Math.PI, 4) + " "
                + Math.Round(Converter.StringToAngle("N 30d E", AngularUnitFormat.Surveyor) * 180 / Math.PI, 4) + " "
                + Math.Round(Converter.StringToRawAngle("100g", AngularUnitFormat.Grads) * 180 / Math.PI, 4));
            // 15.5 taken as inches is 1 foot 3.5 inches, hence 1'-3.5" in engineering and 1'-3
            // 1/2" in architectural format. 1550 becomes 1.55E+03, and 15.25 becomes 15 1/4.
            Say("distances " + Converter.DistanceToString(15.5, DistanceUnitFormat.Decimal, 2) + " | "
                + Converter.DistanceToString(1550, DistanceUnitFormat.Scientific, 2) + " | "
                + Converter.DistanceToString(15.5, DistanceUnitFormat.Engineering, 1) + " | "
                + Converter.DistanceToString(15.5, DistanceUnitFormat.Architectural, 2) + " | "
                + Converter.DistanceToString(15.25, DistanceUnitFormat.Fractional, 3));
            // "1'-3 1/2"" reads back as 12 + 3.5 = 15.5. The last value round-trips −0.0123
            // through scientific text, checking that a negative number with a negative exponent
            // survives both directions.
            Say("read " + Converter.StringToDistance("1'-3 1/2\"", DistanceUnitFormat.Architectural) + " "
                + Converter.StringToDistance("3 1/4", DistanceUnitFormat.Fractional) + " " + Converter.StringToDistance("-2.5", DistanceUnitFormat.Current) + " "
                + Converter.StringToDistance(Converter.DistanceToString(-0.0123, DistanceUnitFormat.Scientific, 4), DistanceUnitFormat.Scientific));
        }
    }

    public class ApplicationTests
    {
        [Fact]
        public void PluginLoadsAndItsCommandsRun()
        {
            // RunBare starts without this assembly loaded, so the first AP_HELLO is unknown. After
            // NETLOAD, AP_HELLO and ap_hello each print the greeting, giving a count of 2.
            string output = HostSession.RunBare(new string[0], "AP_HELLO", "NETLOAD " + typeof(AppCommands).Assembly.Location, "AP_HELLO", "ap_hello");
            Assert.Contains("Unknown command \"AP_HELLO\"", output);
            Assert.Equal(2, Count(output, "Hello from a plug-in"));
        }

        [Fact]
        public void InstanceCommandsKeepOneObjectPerDocument()
        {
            string output = HostSession.Run("AP_COUNT", "AP_COUNT", "NEW", "AP_COUNT");
            Assert.Contains("runs in Drawing", output);
            // The backreference \1 requires the second count of 2 to be in the same drawing as the
            // first count of 1; after NEW another drawing starts again at 1.
            Assert.Matches(@"runs in (Drawing\d+\.dwg): 1[\s\S]*runs in \1: 2[\s\S]*runs in Drawing\d+\.dwg: 1", output);
        }

        [Fact]
        public void FailingCommandIsReportedAndTheProgramGoesOn()
        {
            // Two greetings are expected, one from AP_HELLO and one from AP_DEBUG, and both come
            // after AP_FAIL has thrown.
            string output = HostSession.Run("AP_FAIL", "AP_HELLO", "NO_SUCH_COMMAND", "AP_DEBUG");
            Assert.Contains("System.InvalidOperationException: broken on purpose", output);
            Assert.Contains("Unknown command \"NO_SUCH_COMMAND\"", output);
            Assert.Equal(2, Count(output, "Hello from a plug-in"));
        }

        [Fact]
        public void LispFunctionsGetTheirArgumentsAndReturnValues()
        {
            // (ap-none) has no definition, so the host's LISP error text is expected in place of a
            // result.
            string output = HostSession.Run("(ap-add 1 2.5 3)", "(ap-describe \"text\" 4 '(1 2 3))", "(ap-none)");
            Assert.Contains("6.5", output);
            Assert.Contains("(\"String\" \"Int16\" \"Point3d\")", output);
            Assert.Contains("no function definition: AP-NONE", output);
        }

        [Fact]
        public void DocumentManagerFollowsTheOpenDrawings()
        {
            string file = Path.Combine(Path.GetTempPath(), "ap_docs.dwg");
            // Minimal drawing in the host's text format: a header line and one LINE entity whose
            // endpoints (1,0,0) and (1,1,0) LIST later shows in the copy made by AP_FROM_CURRENT.
            File.WriteAllLines(file, new[] { "ZALDELIX-DRAWING 1", "ENTITY LINE 0 1,0,0 1,1,0" });
            AppCommands.Log = "";
            // CLOSE after SWITCH ap_docs.dwg removes that drawing, so the second AP_DOCS sees only
            // the original. Opening the file again lets AP_FROM_CURRENT copy from it.
            string output = HostSession.Run("AP_WATCH", "OPEN " + file, "AP_DOCS", "SWITCH ap_docs.dwg", "CLOSE", "AP_DOCS", "OPEN " + file, "AP_FROM_CURRENT", "LIST");
            Assert.Contains("created ap_docs.dwg;activated ap_docs.dwg;", AppCommands.Log);
            Assert.Contains("destroying ap_docs.dwg;destroyed ap_docs.dwg;", AppCommands.Log);
            Assert.Matches(@"count 2: Drawing\d+\.dwg;ap_docs\.dwg;", output);
            Assert.Matches(@"count 1: Drawing\d+\.dwg;", output);
            // Matches only after the last "new Drawing", so the LIST output checked belongs to the
            // document AP_FROM_CURRENT created.
            Assert.Matches(@"new Drawing\d+\.dwg\s+[\s\S]*LINE 1,0,0 1,1,0", output.Substring(output.LastIndexOf("new Drawing")));
        }

        [Fact]
        public void DocumentEventsFollowCommandsAndCloseCanBeVetoed()
        {
            AppCommands.Log = "";
            // Each input produces one expected Log sequence. AP_HELLO gives start and end. NOPE
            // gives "unknown". The LISP call gives "lisp" and "lisp ended". Opening a missing file
            // gives "start OPEN;failed OPEN;". AP_KEEP followed by CLOSE gives "begin close;close
            // aborted;".
            string output = HostSession.Run("AP_WATCH", "AP_HELLO", "NOPE", "(ap-add 1)", "OPEN /no/such.dwg", "AP_KEEP", "CLOSE", "AP_DB");
            Assert.Contains("start AP_HELLO;end AP_HELLO;", AppCommands.Log);
            Assert.Contains("unknown NOPE;", AppCommands.Log);
            Assert.Contains("lisp (ap-add 1);lisp ended;", AppCommands.Log);
            Assert.Contains("start OPEN;failed OPEN;", AppCommands.Log);
            Assert.Contains("begin close;close aborted;", AppCommands.Log);
            Assert.Contains("The drawing was not closed.", output);
            Assert.Contains("database True, transaction AppTransaction, True", output);
            AppCommands.Log = "";
            // This session has no AP_KEEP, so the close goes ahead and "close starts" follows
            // "begin close".
            HostSession.Run("AP_WATCH", "AP_CLOSE");
            Assert.Contains("begin close;close starts;", AppCommands.Log);
        }

        [Fact]
        public void DocumentLockChangesTheModeAndCanBeVetoed()
        {
            string output = HostSession.Run("AP_LOCK");
            Assert.Contains("locked Write", output);
            Assert.Contains("after NotLocked", output);
            Assert.Contains("vetoed", output);
            Assert.Contains("refused, still NotLocked", output);
        }

        [Fact]
        public void SystemVariablesAreReadAndChangedWithTheirEvents()
        {
            // USERS1 still logs "changing" because AP_VARS left its changing handler attached.
            // Setting CPROFILE is expected to be refused.
            string output = HostSession.Run("AP_VARS", "SETVAR USERS1 hello", "GETVAR USERS1", "SETVAR CPROFILE x");
            Assert.Contains("changing USERR1", output);
            Assert.Contains("changed USERR1", output);
            Assert.Contains("USERR1 = 2.5", output);
            Assert.Contains("changing USERI1", output);
            Assert.DoesNotContain("changed USERI1", output);
            Assert.Contains("unknown: True", output);
            Assert.Contains("changing USERS1", output);
            Assert.Contains("USERS1 = hello", output);
            Assert.Contains("Cannot set CPROFILE", output);
        }

        [Fact]
        public void ApplicationEventsFollowQuitIdleAndTheOptionsDialog()
        {
            AppCommands.Log = "";
            // AP_KEEP makes the close during the quit fail, so the quit is aborted and the later
            // AP_HELLO still prints. In the second session nothing vetoes, so the quit proceeds
            // and AP_HELLO never runs.
            string output = HostSession.Run("AP_APPEVENTS", "OPTIONS", "OK", "AP_WATCH", "AP_KEEP", "AP_QUIT", "AP_HELLO");
            Assert.Contains("Options tabs: Files, Plug-in", output);
            Assert.Contains("tab ok;", AppCommands.Log);
            Assert.Contains("idle;", AppCommands.Log);
            Assert.Contains("begin quit;begin close;close aborted;quit aborted;", AppCommands.Log);
            Assert.Contains("Quit cancelled.", output);
            Assert.Contains("Hello from a plug-in", output);
            AppCommands.Log = "";
            output = HostSession.Run("AP_APPEVENTS", "AP_QUIT", "AP_HELLO");
            Assert.Contains("begin quit;", AppCommands.Log);
            Assert.Contains("quit will start;", AppCommands.Log);
            Assert.DoesNotContain("Hello from a plug-in", output);
        }

        [Fact]
        public void ConfigurationSectionsKeepPropertiesAndSubsections()
        {
            string output = HostSession.Run("AP_CONFIG");
            Assert.Contains("read value 42 {X=1,Y=2,Width=3,Height=4} default True Fixed3D", output);
            Assert.Contains("after delete False", output);
            Assert.Contains("subsection False", output);
            Assert.Contains("global read-only False", output);
        }

        [Fact]
        public void ModalDialogIsOwnedByTheMainWindowAndKeepsItsBounds()
        {
            string output = HostSession.Run("AP_DIALOG");
            Assert.Contains("owner True", output);
            Assert.Contains("bounds {X=33,Y=44}", output);
        }

        [Fact]
        public void UnitsConvertInEachFormat()
        {
            string output = HostSession.Run("AP_UNITS");
            Assert.Contains("angles 45.50 | 45d30' | 100.0g | 1.000r | N 30d E", output);
            Assert.Contains("parsed 45.5 60 90", output);
            Assert.Contains("distances 15.50 | 1.55E+03 | 1'-3.5\" | 1'-3 1/2\" | 15 1/4", output);
            Assert.Contains("read 15.5 3.25 -2.5 -0.0123", output);
        }

        private static int Count(string text, string part)
        {
            int n = 0;
            // Searches with ordinal comparison and restarts one character after each hit, so
            // overlapping occurrences are each counted; the result is 0 when part never occurs.
            for (int i = text.IndexOf(part, StringComparison.Ordinal); i >= 0; i = text.IndexOf(part, i + 1, StringComparison.Ordinal))
                n++;
            return n;
        }
    }
}
