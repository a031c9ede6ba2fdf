// Stand-in for the CAD program's own windows (not rebuilt here), played with WinForms: palette sets
// (a title strip beside a tab per palette, docked in the main window or floating in a frame of
// their own), the status bar, shortcut menus and the picker dialogs, which the typed lines answer.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ZaldeLix.Host
{
    /// <summary>A palette set's window; it tells the palette set (its table) what happens to it.</summary>
    internal sealed unsafe class PaletteSetBar : Panel
    {
        internal static readonly List<PaletteSetBar> All = new List<PaletteSetBar>();
        internal readonly List<IntPtr> Palettes = new List<IntPtr>();
        internal bool AutoRollUp;
        internal uint PaletteStyle;
        internal Icon Icon;

        private readonly Label m_title = new Label { Dock = DockStyle.Left, Width = 20 };
        private readonly TabControl m_tabs = new TabControl { Dock = DockStyle.Fill };
        private readonly string m_toolId;
        private IntPtr m_set;
        private PaletteFloatingFrame m_frame;
        private IntPtr m_active;
        private Point m_framePlace;
        private bool m_loaded, m_rolledUp;
        private int m_fullWidth, m_opacity = 100;

        internal PaletteSetBar(IntPtr set, string name, string toolId)
        {
            m_set = set;
            m_toolId = toolId;
            Name = m_title.Text = name;
            Size = new Size(200, 300);
            Visible = false;
            Controls.Add(m_tabs);
            Controls.Add(m_title);
            m_tabs.SelectedIndexChanged += (s, e) => Activated();
            SizeChanged += (s, e) => { ZcUiPaletteSetVtbl* v = Vtbl; if (v != null && v->sizeChanged != null) ((delegate*<void*, int, int, void>)v->sizeChanged)((void*)m_set, Width, Height); };
            All.Add(this);
        }

        private ZcUiPaletteSetVtbl* Vtbl => m_set == IntPtr.Zero ? null : (ZcUiPaletteSetVtbl*)((CZdUiPaletteSet*)m_set)->vtbl;

        internal bool Floating => Parent is PaletteFloatingFrame;

        internal int AddPalette(IntPtr palette)
        {
            // The page gets its window as it joins the tabs (under Mono a page made before then
            // does not paint its children); the palette's window fills it.
            Control window = Control.FromHandle((IntPtr)((CZdUiPalette*)palette)->m_hWnd);
            TabPage page = new TabPage(window.Text);
            page.Controls.Add(window);
            Palettes.Add(palette);
            m_tabs.TabPages.Add(page);
            Activated();
            return Palettes.Count - 1;
        }

        internal bool Activate(int index)
        {
            if (index < 0 || index >= Palettes.Count)
                return false;
            m_tabs.SelectedIndex = index;
            Activated();
            return true;
        }

        /// <summary>Tells the set when the active palette changes; a removed palette is no longer named.</summary>
        private void Activated()
        {
            int i = m_tabs.SelectedIndex;
            IntPtr now = i >= 0 && i < Palettes.Count ? Palettes[i] : IntPtr.Zero;
            if (now == m_active)
                return;
            IntPtr old = Palettes.Contains(m_active) ? m_active : IntPtr.Zero;
            m_active = now;
            ZcUiPaletteSetVtbl* v = Vtbl;
            if (v != null && v->paletteActivated != null)
                ((delegate*<void*, CZdUiPalette*, CZdUiPalette*, void>)v->paletteActivated)((void*)m_set, (CZdUiPalette*)now, (CZdUiPalette*)old);
        }

        internal bool Remove(int index)
        {
            if (index < 0 || index >= Palettes.Count)
                return false;
            IntPtr palette = Palettes[index];
            TabPage page = m_tabs.TabPages[index];
            Palettes.RemoveAt(index);
            m_tabs.TabPages.RemoveAt(index);
            Activated();
            DestroyPalette(palette, page);
            return true;
        }

        private static void DestroyPalette(IntPtr palette, Control page)
        {
            CZdUiPalette* p = (CZdUiPalette*)palette;
            ZcUiPaletteVtbl* v = (ZcUiPaletteVtbl*)p->vtbl;
            Native.UnmapWindow(p->m_hWnd);
            page.Dispose();
            if (v != null && v->destroyed != null)
                ((delegate*<void*, void>)v->destroyed)(p);
        }

        /// <summary>Docks to a side of the main window, or (None) floats in a frame of its own.</summary>
        internal void DockTo(DockStyle side)
        {
            if (side == DockStyle.None)
            {
                if (m_frame == null)
                    m_frame = new PaletteFloatingFrame(this) { Opacity = m_opacity / 100.0 };
                Dock = DockStyle.None;
                Parent = m_frame;
                Location = Point.Empty;
            }
            else
            {
                m_frame?.Hide();
                Parent = Native.MainForm;
                Dock = side;
            }
            State(side == DockStyle.None ? 3 : 2);
        }

        internal void ShowBar(bool show)
        {
            Visible = show;
            if (Floating)
                m_frame.Visible = show;
            if (show && !m_loaded)
            {
                m_loaded = true;
                Persist(Vtbl == null ? null : Vtbl->load);
            }
            State(show ? 1 : 0);
        }

        private void State(int state)
        {
            ZcUiPaletteSetVtbl* v = Vtbl;
            if (v != null && v->stateChanged != null)
                ((delegate*<void*, int, void>)v->stateChanged)((void*)m_set, state);
        }

        /// <summary>Tells the set where its floating frame went, when it did go somewhere else.</summary>
        internal void Moved()
        {
            ZcUiPaletteSetVtbl* v = Vtbl;
            if (m_frame.Location == m_framePlace)
                return;
            m_framePlace = m_frame.Location;
            if (v != null && v->moved != null)
                ((delegate*<void*, int, int, void>)v->moved)((void*)m_set, m_frame.Left, m_frame.Top);
        }

        /// <summary>Hands the set its section of the workspace; without a tool id it keeps none.</summary>
        private void Persist(void* entry)
        {
            if (m_toolId == null)
                return;
            IUnknown* section = Native.PaletteSection(m_toolId);
            if (entry != null)
                ((delegate*<void*, IUnknown*, void>)entry)((void*)m_set, section);
            else
                Native.RegCloseKey((HKEY__*)section);
        }

        internal void SaveState()
        {
            Persist(Vtbl == null ? null : Vtbl->saving);
            Persist(Vtbl == null ? null : Vtbl->save);
        }

        internal int OpacityPercent
        {
            get => m_opacity;
            set
            {
                m_opacity = value;
                if (m_frame != null)
                    m_frame.Opacity = value / 100.0;
            }
        }

        /// <summary>Rolled up, only the title strip shows.</summary>
        internal bool RolledUp
        {
            get => m_rolledUp;
            set
            {
                if (value == m_rolledUp)
                    return;
                m_rolledUp = value;
                if (value)
                    m_fullWidth = Width;
                m_tabs.Visible = !value;
                Width = value ? m_title.Width : m_fullWidth;
            }
        }

        internal CZdUiPaletteSet.ZdUiTitleBarLocation TitleBarLocation
        {
            get => m_title.Dock == DockStyle.Right ? CZdUiPaletteSet.ZdUiTitleBarLocation.kRight : CZdUiPaletteSet.ZdUiTitleBarLocation.kLeft;
            set
            {
                m_title.Dock = value == CZdUiPaletteSet.ZdUiTitleBarLocation.kRight ? DockStyle.Right : DockStyle.Left;
                ZcUiPaletteSetVtbl* v = Vtbl;
                if (v != null && v->titleBarLocationChanged != null)
                    ((delegate*<void*, void>)v->titleBarLocationChanged)((void*)m_set);
            }
        }

        /// <summary>Closing the window destroys the palette set, its palettes first.</summary>
        internal void Destroy()
        {
            if (m_set == IntPtr.Zero)
                return;
            ZcUiPaletteSetVtbl* v = Vtbl;
            IntPtr set = m_set;
            Visible = false;
            All.Remove(this);
            for (int i = Palettes.Count - 1; i >= 0; i--)
            {
                IntPtr palette = Palettes[i];
                TabPage page = m_tabs.TabPages[i];
                Palettes.RemoveAt(i);
                m_tabs.TabPages.RemoveAt(i);
                DestroyPalette(palette, page);
            }
            m_set = IntPtr.Zero;
            Native.UnmapWindow(((CZdUiPaletteSet*)set)->m_hWnd);
            GCHandle.FromIntPtr(((CZdUiPaletteSet*)set)->state).Free();
            Parent = null;
            m_frame?.Dispose();
            Dispose();
            if (v != null && v->destroyed != null)
                ((delegate*<void*, void>)v->destroyed)((void*)set);
        }
    }

    /// <summary>The frame of a floating palette set: a borderless window the size of the bar.</summary>
    internal sealed class PaletteFloatingFrame : Form
    {
        internal PaletteFloatingFrame(PaletteSetBar bar)
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            Text = bar.Name;
            LocationChanged += (s, e) => bar.Moved();
            // Hidden with the program's other floating windows while a dialog is up.
            Native.FloatingWindows.Add(this);
            Disposed += (s, e) => Native.FloatingWindows.Remove(this);
        }
    }

    /// <summary>The main window's status bar: panes on the left, tray items on the right.</summary>
    internal sealed class HostStatusBar : StatusStrip
    {
        private readonly List<StatusBarLabel> m_panes = new List<StatusBarLabel>();
        private readonly List<StatusBarLabel> m_tray = new List<StatusBarLabel>();
        private readonly ToolStripStatusLabel m_spring = new ToolStripStatusLabel { Spring = true };

        internal List<StatusBarLabel> ItemsOf(bool tray) => tray ? m_tray : m_panes;

        internal int Insert(bool tray, int index, StatusBarLabel label)
        {
            List<StatusBarLabel> list = ItemsOf(tray);
            if (label == null || label.Tray != tray || m_panes.Contains(label) || m_tray.Contains(label) || index < 0 || index > list.Count)
                return -1;
            list.Insert(index, label);
            Arrange();
            return index;
        }

        internal bool RemoveAt(bool tray, int index)
        {
            List<StatusBarLabel> list = ItemsOf(tray);
            if (index < 0 || index >= list.Count)
                return false;
            StatusBarLabel label = list[index];
            list.RemoveAt(index);
            Arrange();
            label.Deleted();
            return true;
        }

        private void Arrange()
        {
            Items.Clear();
            Items.AddRange(m_panes.ToArray());
            Items.Add(m_spring);
            Items.AddRange(m_tray.ToArray());
        }
    }

    /// <summary>A pane or tray item; a mouse press on it is told to the item.</summary>
    internal sealed unsafe class StatusBarLabel : ToolStripStatusLabel
    {
        internal readonly IntPtr Item;
        internal readonly bool Tray;
        private Icon m_icon;
        private IntPtr m_text, m_toolTip;

        internal StatusBarLabel(IntPtr item, bool tray)
        {
            Item = item;
            Tray = tray;
            MouseDown += (s, e) =>
            {
                ZcStatusBarItemVtbl* v = Vtbl;
                if (v != null && v->mouseDown != null)
                    ((delegate*<void*, int, int, int, bool, void>)v->mouseDown)((void*)Item, e.X, e.Y, (int)e.Button, e.Clicks > 1);
            };
        }

        private ZcStatusBarItemVtbl* Vtbl => (ZcStatusBarItemVtbl*)((ZcStatusBarItem*)Item)->vtbl;

        internal Icon Icon
        {
            get => m_icon;
            set
            {
                m_icon = value;
                Image = value?.ToBitmap();
            }
        }

        /// <summary>The text or tooltip as the item's own copy, kept until it is asked for again.</summary>
        internal char* NativeText(bool toolTip)
        {
            ref IntPtr buffer = ref toolTip ? ref m_toolTip : ref m_text;
            if (buffer != IntPtr.Zero)
                Marshal.FreeHGlobal(buffer);
            buffer = Marshal.StringToHGlobalUni((toolTip ? ToolTipText : Text) ?? "");
            return (char*)buffer;
        }

        internal void Press(MouseButtons button, bool doubleClick)
        {
            if (Enabled)
                OnMouseDown(new MouseEventArgs(button, doubleClick ? 2 : 1, 0, 0, 0));
        }

        internal void Deleted()
        {
            ZcStatusBarItemVtbl* v = Vtbl;
            if (v != null && v->deleted != null)
                ((delegate*<void*, void>)v->deleted)((void*)Item);
        }
    }

    /// <summary>A Win32 popup menu: its items, shown as a WinForms shortcut menu.</summary>
    internal sealed class HostMenu
    {
        internal sealed class Entry
        {
            public uint Flags, Id;
            public string Text;
            public HostMenu SubMenu;
            public IntPtr SubMenuHandle;
        }

        internal readonly List<Entry> Entries = new List<Entry>();

        internal bool Contains(uint id) => Entries.Any(e => e.SubMenu != null ? e.SubMenu.Contains(id) : e.Id == id && (e.Flags & 0x800) == 0);

        /// <summary>
        /// Shows the menu, lists it on the command line and takes the item whose text is typed, with
        /// '>' between submenu levels; gives its id, or 0 when none or a grayed one is chosen.
        /// </summary>
        internal uint Track(Control owner, Point at)
        {
            using (ContextMenuStrip strip = new ContextMenuStrip())
            {
                Fill(strip.Items, 0);
                strip.Show(owner, at);
                string line = CommandLine.Prompt("Choose a menu item: ");
                strip.Close();
                if (string.IsNullOrEmpty(line))
                    return 0;
                HostMenu menu = this;
                Entry entry = null;
                foreach (string part in line.Split('>'))
                {
                    entry = menu?.Entries.FirstOrDefault(e => (e.Flags & 0x800) == 0 && string.Equals(e.Text.Replace("&", ""), part.Trim(), StringComparison.OrdinalIgnoreCase));
                    menu = entry?.SubMenu;
                }
                if (entry == null || entry.SubMenu != null || (entry.Flags & 3) != 0)
                {
                    CommandLine.Write("That menu item is not available." + Environment.NewLine);
                    return 0;
                }
                return entry.Id;
            }
        }

        private void Fill(ToolStripItemCollection items, int depth)
        {
            foreach (Entry e in Entries)
            {
                string indent = new string(' ', 2 * depth + 2);
                if ((e.Flags & 0x800) != 0)
                {
                    items.Add(new ToolStripSeparator());
                    CommandLine.Write(indent + "----" + Environment.NewLine);
                    continue;
                }
                ToolStripMenuItem item = new ToolStripMenuItem(e.Text) { Checked = (e.Flags & 8) != 0, Enabled = (e.Flags & 3) == 0 };
                items.Add(item);
                CommandLine.Write(indent + (item.Checked ? "[x] " : "") + e.Text + (item.Enabled ? "" : " (grayed)") + (e.SubMenu != null ? " >" : "") + Environment.NewLine);
                e.SubMenu?.Fill(item.DropDownItems, depth + 1);
            }
        }
    }

    /// <summary>The stand-in's dialogs: shown modally, answered by the typed lines.</summary>
    internal static class HostDialogs
    {
        /// <summary>
        /// Each typed line goes to accept until it takes one (an empty line is Enter, which keeps the
        /// dialog's current choice when it has one); *Cancel* or the end of input cancels.
        /// </summary>
        internal static bool Run(Form dialog, string prompt, Func<string, bool> accept)
        {
            bool ok = false;
            dialog.ShowInTaskbar = false;
            Button okButton = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Button cancelButton = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            dialog.Controls.Add(okButton);
            dialog.Controls.Add(cancelButton);
            dialog.AcceptButton = okButton;
            dialog.CancelButton = cancelButton;
            dialog.Shown += (s, e) => dialog.BeginInvoke((Action)(() =>
            {
                string line;
                while (!ok)
                {
                    // The dialog paints before the line is read, so it waits drawn.
                    Native.PaintWindows();
                    if ((line = CommandLine.Prompt(prompt)) == null)
                        break;
                    ok = accept(line);
                }
                (ok ? okButton : cancelButton).PerformClick();
            }));
            return dialog.ShowDialog() == DialogResult.OK;
        }

        internal static bool Refuse(string why)
        {
            CommandLine.Write(why + Environment.NewLine);
            return false;
        }

        internal static bool Confirm(string question)
        {
            string answer = CommandLine.Prompt(question + " [Yes/No] <No>: ");
            return answer != null && answer.StartsWith("Y", StringComparison.OrdinalIgnoreCase);
        }
    }

    internal sealed class HostFileDialog : Form
    {
        internal readonly TextBox FileName = new TextBox { Dock = DockStyle.Top };

        internal HostFileDialog(string title, string defaultName, string[] extensions)
        {
            Text = title;
            FileName.Text = defaultName;
            ComboBox types = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
            types.Items.Add(extensions.Length == 0 ? "*.*" : string.Join(";", extensions.Select(e => "*." + e)));
            types.SelectedIndex = 0;
            Controls.Add(types);
            Controls.Add(FileName);
        }
    }

    internal sealed class HostListDialog : Form
    {
        internal readonly ListBox List = new ListBox { Dock = DockStyle.Fill };
        internal readonly TextBox Choice = new TextBox { Dock = DockStyle.Top };

        internal HostListDialog(string title, string[] names)
        {
            Text = title;
            List.Items.AddRange(names);
            Controls.Add(List);
            Controls.Add(Choice);
        }
    }
}
