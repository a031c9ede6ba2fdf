/*
 * Plug-in commands drive palette sets, status bar panes and tray items, context menu extensions,
 * host dialogs and window wrappers. Each command appends what it observes to the shared static
 * Log. The xunit facts clear that log, run a scripted host session of command names and answers,
 * and then assert on both the log and the session's console output. State crosses commands through
 * static fields: WIN_STATUS stores the pane and tray item that WIN_STATUSREMOVE removes, and
 * WIN_MENUADD stores the extension that WIN_MENUREMOVE removes and disposes. So each remove
 * command must run after its add command in the same session.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using Xunit;
using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;
using MenuItem = EvnoTec.ZaldeLix.Windows.MenuItem;
using OpenFileDialog = EvnoTec.ZaldeLix.Windows.OpenFileDialog;
using SaveFileDialog = EvnoTec.ZaldeLix.Windows.SaveFileDialog;
using ColorDialog = EvnoTec.ZaldeLix.Windows.ColorDialog;
using WinForms = System.Windows.Forms;

namespace ZwManaged.Tests
{
    /// <summary>A plug-in's commands over the windows of the API; what they see goes to Log.</summary>
    public static class WindowsCommands
    {
        /// <summary>
        /// Static and shared by every command, so Run clears it before each session and the
        /// assertions see only that session's lines.
        /// </summary>
        public static readonly List<string> Log = new List<string>();
        /// <summary>
        /// Fixed palette-set id. The palette test deletes the registry key named after it in braced
        /// B format, so the Load event sees only what WSSAVE stored for WIN_PALETTE in the same
        /// session.
        /// </summary>
        public static readonly Guid ToolId = new Guid("6d7a0c4e-1b8f-4f43-9d1e-5a2b7c3e9f10");
        /// <summary>
        /// Held from WIN_STATUS to WIN_STATUSREMOVE; it is null until WIN_STATUS has run.
        /// </summary>
        private static Pane s_pane;
        private static TrayItem s_tray;
        /// <summary>
        /// Set by WIN_MENUADD, then removed and disposed by WIN_MENUREMOVE, which relies on
        /// WIN_MENUADD having run first.
        /// </summary>
        private static ContextMenuExtension s_extension;

        /// <summary>
        /// Runs the action and returns the caught exception's type name, or "no error", so a
        /// failure can be written into a log line and compared as text. For example, a rejected
        /// Opacity = 101 yields ArgumentOutOfRangeException.
        /// </summary>
        private static string Fails(Action action)
        {
            try { action(); return "no error"; }
            catch (System.Exception e) { return e.GetType().Name; }
        }

        [CommandMethod("WIN_PALETTE")]
        public static void Palette()
        {
            // Each handler turns an event into a log line the palette test matches. Saving and
            // Save write Saving=yes and Width=250 into the configuration section, which
            // WIN_PALETTELOAD reads back after WSSAVE.
            PaletteSet ps = new PaletteSet("Tools", ToolId);
            ps.StateChanged += (s, e) => Log.Add("state " + e.NewState);
            ps.PaletteActivated += (s, e) => Log.Add("activated " + (e.Activated?.PaletteSet == ps) + " " + (e.Deactivated != null));
            ps.SizeChanged += (s, e) => Log.Add("size " + e.Width + "x" + e.Height);
            ps.PaletteSetMoved += (s, e) => Log.Add("moved " + e.X + "," + e.Y);
            ps.Saving += (s, e) => e.ConfigurationSection.WriteProperty("Saving", "yes");
            ps.Save += (s, e) => e.ConfigurationSection.WriteProperty("Width", 250);
            // Set to float before it is shown; the test expects the state events Floating then
            // Show, in that order.
            ps.DockEnabled = DockSides.None;
            ps.Add("A", new WinForms.Label { Text = "a" });
            ps.Add("B", new WinForms.TextBox());
            ps.Visible = true;
            ps.Location = new Point(100, 120);
            ps.Size = new Size(250, 300);
            // Index 1 is the second palette, B. The test then expects the activated event to point
            // to this set and to carry a deactivated palette.
            ps.Activate(1);
            ps.Opacity = 60;
            ps.RolledUp = true;
            ps.AutoRollUp = true;
            ps.Style = PaletteSetStyles.ShowCloseButton | PaletteSetStyles.NameEditable;
            ps.TitleBarLocation = PaletteSetTitleBarLocation.Right;
            ps.KeepFocus = true;
            // Counts the palettes whose owner is this set; with two added, the log reads count 2 2
            // True.
            int enumerated = 0;
            foreach (Palette p in ps)
                enumerated += p.PaletteSet == ps ? 1 : 0;
            Log.Add("count " + ps.Count + " " + enumerated + " " + ps[1].PaletteSet.Equals(ps));
            Log.Add("props " + ps.Opacity + " " + ps.RolledUp + " " + ps.AutoRollUp + " " + ps.Style + " " + ps.TitleBarLocation
                + " " + ps.KeepFocus + " " + ps.DockEnabled + " " + ps.Visible);
            // After Remove(0) only one palette is left, so index 5 and index 3 are both out of
            // range. The test expects an opacity of 101 to raise ArgumentOutOfRangeException,
            // while 60 was accepted.
            ps.RolledUp = false;
            ps.Remove(0);
            Log.Add("removed " + ps.Count + " " + Fails(() => ps.Remove(5)) + " " + Fails(() => ps.Activate(3)) + " " + Fails(() => ps.Opacity = 101));
        }

        [CommandMethod("WIN_PALETTELOAD")]
        public static void PaletteLoad()
        {
            PaletteSet ps = new PaletteSet("Tools again", ToolId);
            // Reads with defaults 0 and "", so without a saved section the line would read load 0;
            // the expected load 250 yes shows the WSSAVE round trip.
            ps.Load += (s, e) => Log.Add("load " + e.ConfigurationSection.ReadProperty("Width", 0) + " " + e.ConfigurationSection.ReadProperty("Saving", ""));
            WinForms.Button button = new WinForms.Button { Text = "Press me" };
            ps.Add("Button", button);
            // Docked left, unlike the floating set in WIN_PALETTE. OnItsPage then checks that the
            // button is actually shown, not just flagged visible.
            ps.DockEnabled = DockSides.Left;
            ps.Visible = true;
            Log.Add("docked " + ps.Visible + " " + OnItsPage(button));
        }

        /// <summary>Shown: visible, and on the page its tab control shows.</summary>
        private static bool OnItsPage(WinForms.Control c)
        {
            // Walks up the parent chain. Any TabPage that is not its TabControl's selected tab
            // hides the control, whatever the control's own Visible flag says. The cast takes each
            // TabPage's parent to be a TabControl.
            for (WinForms.Control page = c.Parent; page != null; page = page.Parent)
                if (page is WinForms.TabPage && ((WinForms.TabControl)page.Parent).SelectedTab != page)
                    return false;
            // A zero width or height counts as not shown, even when Visible is true.
            return c.Visible && c.Width > 0 && c.Height > 0;
        }

        [CommandMethod("WIN_STATUS")]
        public static void Status()
        {
            // The pane starts disabled, so the logged state reads False; it is enabled only after
            // that line has been written.
            s_pane = new Pane { Text = "Snap", ToolTipText = "Snap mode", Enabled = false, Visible = true };
            s_tray = new TrayItem { ToolTipText = "Updates", Icon = SystemIcons.Information };
            // The test clicks once with DOUBLE (left button, double click) and once with RIGHT.
            // Only the right click opens a menu, whose Alpha item logs when the session answers
            // Alpha.
            s_pane.MouseDown += (s, e) =>
            {
                Log.Add("down " + ((Pane)s).Text + " " + e.Button + " " + e.DoubleClick);
                if (e.Button == WinForms.MouseButtons.Right)
                {
                    WinForms.MenuItem alpha = new WinForms.MenuItem("Alpha", (o, a) => Log.Add("menu Alpha"));
                    s_pane.DisplayContextMenu(new WinForms.ContextMenu(new[] { alpha, new WinForms.MenuItem("Beta") }), new Point(e.X, e.Y));
                }
            };
            s_pane.Deleted += (s, e) => Log.Add("deleted pane");
            StatusBar bar = Application.StatusBar;
            bar.Panes.Add(s_pane);
            bar.TrayItems.Add(s_tray);
            // Adding the same pane a second time is expected to throw; the log records only the
            // exception type.
            Log.Add("twice " + Fails(() => bar.Panes.Add(s_pane)));
            Pane read = bar.Panes[0];
            Log.Add("pane " + bar.Panes.Count + " " + read.Text + " " + read.ToolTipText + " " + read.Enabled + " " + read.Visible + " " + bar.Panes.Contains(s_pane));
            s_pane.Enabled = true;
            int items = 0;
            // Counts by enumeration, separately from indexing and IndexOf, so all three ways of
            // reading the collection are checked against the one added item.
            foreach (TrayItem t in bar.TrayItems)
                items++;
            Log.Add("tray " + items + " " + bar.TrayItems[0].ToolTipText + " " + (bar.TrayItems[0].Icon != null) + " " + bar.TrayItems.IndexOf(s_tray));
        }

        [CommandMethod("WIN_STATUSREMOVE")]
        public static void StatusRemove()
        {
            StatusBar bar = Application.StatusBar;
            // The test expects removal to raise the pane's Deleted event before the left line is
            // logged, giving deleted pane then left 0 0.
            bar.Panes.Remove(s_pane);
            bar.TrayItems.Clear();
            Log.Add("left " + bar.Panes.Count + " " + bar.TrayItems.Count);
        }

        [CommandMethod("WIN_MENUADD")]
        public static void MenuAdd()
        {
            // The title becomes the menu prefix, so the session answers with paths such as
            // Plug>Tools>Sub to reach nested items.
            s_extension = new ContextMenuExtension { Title = "Plug" };
            MenuItem tools = new MenuItem("Tools");
            MenuItem sub = new MenuItem("Sub");
            sub.Click += (s, e) => Log.Add("click " + ((MenuItem)s).Text);
            tools.MenuItems.Add(sub);
            // Disabled, so choosing Plug>Grey is expected to print a not-available message instead
            // of logging a click. Hidden is left out of the listing, and Check shows as [x].
            MenuItem grey = new MenuItem("Grey") { Enabled = false };
            grey.Click += (s, e) => Log.Add("click Grey");
            s_extension.MenuItems.Add(tools);
            s_extension.MenuItems.Add(grey);
            s_extension.MenuItems.Add(new MenuItem("Hidden") { Visible = false });
            s_extension.MenuItems.Add(new MenuItem("Check") { Checked = true });
            s_extension.Popup += (s, e) => Log.Add("popup");
            Application.AddDefaultContextMenuExtension(s_extension);
        }

        [CommandMethod("WIN_MENUREMOVE")]
        public static void MenuRemove()
        {
            // After removal, the next CONTEXTMENU lists no Plug entries, so the test counts
            // exactly two Plug > headings.
            Application.RemoveDefaultContextMenuExtension(s_extension);
            s_extension.Dispose();
            Log.Add("disposed");
        }

        [CommandMethod("WIN_DIALOGS")]
        public static void Dialogs()
        {
            // Session answers feed these dialogs in order. A .dwg path and a missing name are
            // rejected before a;b selects two files, and saving to a is confirmed with Yes to
            // replace.
            OpenFileDialog open = new OpenFileDialog("Open", "", "txt", "test", OpenFileDialog.OpenFileDialogFlags.AllowMultiple);
            Log.Add("open " + open.ShowDialog() + " " + string.Join("|", open.GetFilenames().Select(Path.GetFileName)));
            SaveFileDialog save = new SaveFileDialog("Save", "", "txt", "test", 0);
            Log.Add("save " + save.ShowDialog() + " " + Path.GetFileName(save.Filename));
            ColorDialog color = new ColorDialog();
            color.SetDialogTabs(ColorDialog.ColorTabs.ACITab);
            Log.Add("color " + color.ShowDialog() + " " + color.Color);
            LinetypeDialog linetype = new LinetypeDialog();
            // Linetype is an object id; it is opened for read to log the record's name, which the
            // test expects to be Continuous.
            Log.Add("linetype " + linetype.ShowDialog() + " " + ((LinetypeTableRecord)linetype.Linetype.GetObject(OpenMode.ForRead)).Name);
            LineWeightDialog lineWeight = new LineWeightDialog();
            Log.Add("lineweight " + lineWeight.ShowDialog() + " " + lineWeight.LineWeight);
            PlotStyleDialog plotStyle = new PlotStyleDialog();
            Log.Add("plotstyle " + plotStyle.ShowDialog() + " " + plotStyle.PlotStyle);
            // A fresh dialog answered with *Cancel* shows that cancelling returns Cancel rather
            // than OK.
            Log.Add("cancel " + new PlotStyleDialog().ShowDialog());
        }

        [CommandMethod("WIN_WINDOW")]
        public static void Window()
        {
            // Created without an id, unlike the tool palettes. Its destroy event is expected last,
            // after every other line this command writes.
            PaletteSet ps = new PaletteSet("Window");
            ps.PaletteSetDestroy += (s, e) => Log.Add("destroyed");
            ps.DockEnabled = DockSides.None;
            ps.Visible = true;
            ps.Location = new Point(40, 50);
            ps.Size = new Size(220, 260);
            ps.Icon = SystemIcons.Warning;
            Log.Add("window " + ps.Location + " " + ps.Size + " " + ps.Visible + " " + ps.WindowState + " " + ps.Icon.Size + " " + (ps.Handle != IntPtr.Zero));
            ps.Visible = false;
            Log.Add("hidden " + ps.Visible);
            // The closing line follows Close at once, while destroyed only arrives at the end of
            // the log, after the status bar lines.
            ps.Close();
            Log.Add("closing");
            // The status bar exposes the same Window type as the palette set; its handle and
            // height are checked only to be nonzero.
            Window bar = Application.StatusBar.Window;
            Log.Add("statusbar " + (bar.Handle != IntPtr.Zero) + " " + (bar.Size.Height > 0) + " " + bar.WindowState);
            Log.Add("appicon " + Visuals.ApplicationIcon.Size);
        }
    }

    public class WindowsTests
    {
        /// <summary>
        /// Clears the static log first, then HostSession.Run feeds each string as a command or
        /// prompt answer and returns the console output.
        /// </summary>
        private static string Run(params string[] lines)
        {
            WindowsCommands.Log.Clear();
            return HostSession.Run(lines);
        }

        private static string Logged => string.Join("\n", WindowsCommands.Log);

        [Fact]
        public void PaletteSetHostsControlsAndRaisesItsEvents()
        {
            // The false argument lets this pass when the key is absent, so saved palette settings
            // never carry over between runs.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(HostApplicationServices.Current.UserRegistryProductRootKey + "\\Palettes\\" + WindowsCommands.ToolId.ToString("B"), false);
            Run("WIN_PALETTE", "WSSAVE", "WIN_PALETTELOAD");
            string log = Logged;
            Assert.Contains("state Floating\nstate Show", log);
            Assert.Contains("moved 100,120", log);
            Assert.Contains("size 250x300", log);
            Assert.Contains("activated True True", log);
            Assert.Contains("count 2 2 True", log);
            Assert.Contains("props 60 True True ShowCloseButton, NameEditable Right True None True", log);
            Assert.Contains("removed 1 Exception Exception ArgumentOutOfRangeException", log);
            Assert.Contains("load 250 yes", log);
            Assert.Contains("docked True True", log);
        }

        [Fact]
        public void StatusBarTakesPanesAndTrayItems()
        {
            string output = Run("WIN_STATUS", "STATUSBARCLICK Snap DOUBLE", "STATUSBARCLICK Snap RIGHT", "Alpha", "WIN_STATUSREMOVE");
            string log = Logged;
            Assert.Contains("twice Exception", log);
            Assert.Contains("pane 1 Snap Snap mode False True True", log);
            Assert.Contains("tray 1 Updates True 0", log);
            Assert.Contains("down Snap Left True\ndown Snap Right False\nmenu Alpha", log);
            Assert.Contains("Beta", output);
            Assert.Contains("deleted pane\nleft 0 0", log);
        }

        [Fact]
        public void ContextMenuExtensionRunsTheChosenItem()
        {
            // The empty final answer ends the third CONTEXTMENU prompt. The log holds only the
            // popups, the Sub click and disposed, which shows Grey's handler never ran.
            string output = Run("WIN_MENUADD", "CONTEXTMENU", "Plug>Tools>Sub", "CONTEXTMENU", "Plug>Grey", "WIN_MENUREMOVE", "CONTEXTMENU", "");
            Assert.Equal(new[] { "popup", "click Sub", "popup", "disposed" }, WindowsCommands.Log);
            Assert.Contains("[x] Check", output);
            Assert.Contains("Grey (grayed)", output);
            Assert.DoesNotContain("Hidden", output);
            Assert.Contains("That menu item is not available.", output);
            Assert.Equal(2, output.Split(new[] { "Plug >" }, StringSplitOptions.None).Length - 1);
        }

        [Fact]
        public void DialogsAreAnsweredThroughTheHost()
        {
            // Creates a.txt and b.txt so that opening two files and the replace prompt on saving
            // have real files to find; missing.txt is never created.
            string folder = Path.Combine(Path.GetTempPath(), "win-dialogs");
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "a.txt"), "");
            File.WriteAllText(Path.Combine(folder, "b.txt"), "");
            string a = Path.Combine(folder, "a"), b = Path.Combine(folder, "b");
            // Answers are consumed in the order the dialogs prompt. The test expects Bogus to be
            // rejected as not in the list before ByBlock is accepted.
            string output = Run("WIN_DIALOGS", a + ".dwg", Path.Combine(folder, "missing"), a + ";" + b, a, "Yes",
                "10,20,30", "300", "3", "Continuous", "0.25", "Bogus", "ByBlock", "*Cancel*");
            string log = Logged;
            Assert.Contains("open OK a.txt|b.txt", log);
            Assert.Contains("save OK a.txt", log);
            Assert.Contains("color OK ByAci:3", log);
            Assert.Contains("linetype OK Continuous", log);
            Assert.Contains("lineweight OK LineWeight025", log);
            Assert.Contains("plotstyle OK ByBlock", log);
            Assert.Contains("cancel Cancel", log);
            Assert.Contains("is not a .txt file", output);
            Assert.Contains("missing.txt was not found", output);
            Assert.Contains("already exists. Replace it?", output);
            Assert.Contains("\"Bogus\" is not in the list.", output);
        }

        [Fact]
        public void WindowWrapsPaletteSetAndStatusBar()
        {
            Run("WIN_WINDOW");
            string log = Logged;
            Assert.Contains("window {X=40,Y=50} {Width=220, Height=260} True Normal {Width=32, Height=32} True", log);
            Assert.Contains("hidden False", log);
            Assert.Contains("closing\nstatusbar True True Normal", log);
            Assert.Contains("appicon {Width=32, Height=32}", log);
            Assert.EndsWith("destroyed", log);
        }
    }
}
