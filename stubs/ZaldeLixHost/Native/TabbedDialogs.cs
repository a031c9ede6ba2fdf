// Stand-in for the CAD program's tabbed dialogs (Options, Customize, Drafting Settings; not
// rebuilt here): a WinForms dialog with a tab per extension the API adds, answered on the command
// line with OK or Cancel, after which each added tab's OK or Cancel action runs.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    public static unsafe partial class Native
    {
        private static readonly Dictionary<int, IntPtr> s_tabExtensions = new Dictionary<int, IntPtr>();

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        private delegate void TabAction();

        /// <summary>The tab manager of an open dialog: its tab control and the actions of the added tabs.</summary>
        private sealed class TabManager
        {
            public TabControl Tabs;
            public readonly List<IntPtr[]> Actions = new List<IntPtr[]>();
        }

        public static void ZcUiRegisterTabExtension(int dialog, delegate*<CZdUiTabExtensionManager*, void> addTabs)
        {
            s_tabExtensions[dialog] = (IntPtr)addTabs;
        }

        public static void ZcUiTabExtensionManagerAddTab(CZdUiTabExtensionManager* manager, char* name, HWND__* control, void* onOK, void* onCancel, void* onHelp)
        {
            TabManager m = (TabManager)NativeBlock.Target((IntPtr)manager);
            TabPage page = new TabPage(new string(name));
            Control c = Control.FromHandle((IntPtr)control);
            if (c != null)
            {
                c.Dock = DockStyle.Fill;
                page.Controls.Add(c);
            }
            m.Tabs.TabPages.Add(page);
            m.Actions.Add(new[] { (IntPtr)onOK, (IntPtr)onCancel, (IntPtr)onHelp });
        }

        /// <summary>
        /// Shows a tabbed dialog (0 Options, 1 Customize, 2 Drafting Settings) with its own tab and
        /// the tabs the API adds, lists them, and asks for OK or Cancel.
        /// </summary>
        public static void ShowTabbedDialog(int dialog, string title, string ownTab)
        {
            TabManager m = new TabManager { Tabs = new TabControl { Dock = DockStyle.Fill } };
            m.Tabs.TabPages.Add(new TabPage(ownTab));
            IntPtr block = NativeBlock.Alloc(m);
            using (Form form = new Form { Text = title, ShowInTaskbar = false })
            {
                form.Controls.Add(m.Tabs);
                try
                {
                    IntPtr addTabs;
                    if (s_tabExtensions.TryGetValue(dialog, out addTabs))
                        ((delegate*<CZdUiTabExtensionManager*, void>)addTabs)((CZdUiTabExtensionManager*)block);
                    form.Show(MainForm);
                    List<string> names = new List<string>();
                    foreach (TabPage p in m.Tabs.TabPages)
                        names.Add(p.Text);
                    CommandLine.Write(title + " tabs: " + string.Join(", ", names) + Environment.NewLine);
                    string answer = CommandLine.Prompt("Close the dialog [OK/Cancel] <OK>: ");
                    int which = answer != null && answer.StartsWith("C", StringComparison.OrdinalIgnoreCase) || answer == null ? 1 : 0;
                    foreach (IntPtr[] actions in m.Actions)
                        if (actions[which] != IntPtr.Zero)
                            CommandTable.Call(actions[which], typeof(TabAction));
                }
                finally
                {
                    NativeBlock.Free(block);
                }
            }
        }
    }
}
