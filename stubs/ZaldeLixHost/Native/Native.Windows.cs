// Stand-in for the CAD program's windows (not rebuilt here): the Win32/MFC window calls that the
// API makes, mapped onto WinForms controls (Control.FromHandle), and the CAD's palette sets, status
// bar, shortcut menus and picker dialogs in the native shapes the API calls; WindowsUi.cs plays
// their windows with WinForms.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
using Microsoft.Win32;

/// <summary>MFC's run-time class record: a name and the class it derives from.</summary>
public unsafe struct CRuntimeClass { public char* m_lpszClassName; public int m_nObjectSize; public CRuntimeClass* m_pBaseClass; }

/// <summary>A stand-in object's table begins with its run-time class (MFC's GetRuntimeClass).</summary>
public unsafe struct CObjectVtbl { public CRuntimeClass* runtimeClass; }
public unsafe struct CObject { public CObjectVtbl* vtbl; }

/// <summary>The CAD's palette set: a docking control bar (a CWnd) with its style word.</summary>
public unsafe struct CZdUiPaletteSet
{
    public void* vtbl;
    public HWND__* m_hWnd;
    public uint m_dwStyle;
    internal IntPtr state;
    public enum ZdUiTitleBarLocation { kLeft = 0, kRight = 1 }
}

public unsafe struct HMENU__ { private int unused; }
public unsafe struct tagRECT { public int left, top, right, bottom; }

/// <summary>A colour as the colour dialog takes and gives it: method (192 by layer, 193 by block, 194 RGB, 195 index).</summary>
public unsafe struct ZcCmColor { public int method; public short index; public byte red, green, blue; }

namespace ZaldeLix.Host
{
    // The tables' entries are function pointers, of the signatures written beside them. They are
    // kept as void*: Mono 6.8 cannot lay out a struct with fields of function-pointer type.

    /// <summary>What a palette set tells the class derived from it. An entry left null is not called.</summary>
    public unsafe struct ZcUiPaletteSetVtbl
    {
        public CRuntimeClass* runtimeClass;
        public void* load;                    // (void* set, IUnknown* section)
        public void* saving;                  // (void* set, IUnknown* section)
        public void* save;                    // (void* set, IUnknown* section)
        public void* stateChanged;            // (void* set, int state)
        public void* paletteActivated;        // (void* set, CZdUiPalette* activated, CZdUiPalette* deactivated)
        public void* sizeChanged;             // (void* set, int cx, int cy)
        public void* moved;                   // (void* set, int x, int y)
        public void* titleBarLocationChanged; // (void* set)
        public void* destroyed;               // (void* set)
    }

    public unsafe struct ZcUiPaletteVtbl
    {
        public CRuntimeClass* runtimeClass;
        public void* destroyed;               // (void* palette)
    }

    /// <summary>What the status bar tells an item: a mouse button pressed on it, and its removal.</summary>
    public unsafe struct ZcStatusBarItemVtbl
    {
        public void* mouseDown;               // (void* item, int x, int y, int button, bool doubleClick)
        public void* deleted;                 // (void* item)
    }

    /// <summary>A shortcut-menu context: it gives its menu before it is shown and runs the chosen item.</summary>
    public unsafe struct ZcEdUIContextVtbl
    {
        public void* getMenuContext;          // HMENU__* (void* context)
        public void* onCommand;               // (void* context, uint id)
    }

    public static unsafe partial class Native
    {
        // ---- posted messages: run when the program waits for the next command ----

        private static readonly List<Action> s_posted = new List<Action>();

        public static void DispatchPostedMessages()
        {
            while (s_posted.Count > 0)
            {
                Action message = s_posted[0];
                s_posted.RemoveAt(0);
                message();
            }
        }

        public static int PostMessageW(HWND__* h, uint msg, ulong wParam, long lParam)
        {
            IntPtr handle = (IntPtr)h;
            if (ControlOf(h) == null)
                return 0;
            s_posted.Add(() => { if (ControlOf((HWND__*)handle) != null) SendMessageW((HWND__*)handle, msg, wParam, lParam); });
            return 1;
        }

        /// <summary>WM_CLOSE closes (a palette set is destroyed), WM_GETICON reads the icon, WM_SETICON sets it.</summary>
        public static HICON__* SendMessageW(HWND__* h, uint msg, ulong wParam, long lParam)
        {
            Control c = ControlOf(h);
            switch (msg)
            {
                case 0x0010:
                    if (c is PaletteSetBar bar) bar.Destroy(); else if (c is Form f) f.Close(); else c?.Dispose();
                    break;
                case 0x007F:
                    Icon icon = IconOf(c);
                    return icon == null ? null : (HICON__*)icon.Handle;
                case 0x0080:
                    SetIconOf(c, lParam == 0 ? null : Icon.FromHandle((IntPtr)lParam));
                    break;
            }
            return null;
        }

        private static Icon IconOf(Control c) => c is Form f ? f.Icon : (c as PaletteSetBar)?.Icon;

        private static void SetIconOf(Control c, Icon icon)
        {
            if (c is Form f)
                f.Icon = icon;
            else if (c is PaletteSetBar bar)
                bar.Icon = icon;
        }

        public static int IsWindowVisible(HWND__* h) => ControlOf(h)?.Visible == true ? 1 : 0;
        public static int IsIconic(HWND__* h) => (ControlOf(h) as Form)?.WindowState == FormWindowState.Minimized ? 1 : 0;
        public static int IsZoomed(HWND__* h) => (ControlOf(h) as Form)?.WindowState == FormWindowState.Maximized ? 1 : 0;

        /// <summary>A window's parent, or for a top-level window its owner.</summary>
        public static HWND__* GetParent(HWND__* h)
        {
            Control c = ControlOf(h);
            Control parent = c?.Parent ?? (c as Form)?.Owner;
            return parent == null ? null : (HWND__*)parent.Handle;
        }

        public static HWND__* SetParent(HWND__* child, HWND__* parent)
        {
            HWND__* old = GetParent(child);
            Control c = ControlOf(child);
            if (c == null)
                return null;
            c.Parent = ControlOf(parent);
            return old;
        }

        private static Control s_desktop;

        /// <summary>The screen, played by a window of its size that is never shown.</summary>
        public static HWND__* GetDesktopWindow()
        {
            if (s_desktop == null)
                s_desktop = new Control { Bounds = Screen.PrimaryScreen.Bounds };
            return (HWND__*)s_desktop.Handle;
        }

        public static int GetWindowRect(HWND__* h, tagRECT* rect)
        {
            Control c = ControlOf(h);
            if (c == null)
                return 0;
            Rectangle r = c.Parent == null ? c.Bounds : c.Parent.RectangleToScreen(c.Bounds);
            rect->left = r.Left; rect->top = r.Top; rect->right = r.Right; rect->bottom = r.Bottom;
            return 1;
        }

        /// <summary>A device context is the window's Graphics.</summary>
        public static HDC__* GetWindowDC(HWND__* h) => ControlOf(h) == null ? null : (HDC__*)NativeBlock.Alloc(Graphics.FromHwnd((IntPtr)h));

        /// <summary>LOGPIXELSX (88) and LOGPIXELSY (90); 0 for what is not served.</summary>
        public static int GetDeviceCaps(HDC__* dc, int index)
        {
            Graphics g = NativeBlock.Target((IntPtr)dc) as Graphics;
            return g == null ? 0 : index == 88 ? (int)g.DpiX : index == 90 ? (int)g.DpiY : 0;
        }

        public static int ReleaseDC(HWND__* h, HDC__* dc)
        {
            (NativeBlock.Target((IntPtr)dc) as Graphics)?.Dispose();
            NativeBlock.Free((IntPtr)dc);
            return 1;
        }

        // ---- MFC windows: the permanent map from window handles to CWnd objects ----

        private static readonly Dictionary<IntPtr, IntPtr> s_windows = new Dictionary<IntPtr, IntPtr>();
        private static CRuntimeClass* s_cwndClass, s_floatingFrameClass;
        private static CObjectVtbl* s_cwndVtbl, s_floatingFrameVtbl;

        private static CRuntimeClass* NewRuntimeClass(string name, int size, CRuntimeClass* baseClass)
        {
            CRuntimeClass* c = (CRuntimeClass*)Allocate((ulong)sizeof(CRuntimeClass));
            c->m_lpszClassName = (char*)Marshal.StringToHGlobalUni(name);
            c->m_nObjectSize = size;
            c->m_pBaseClass = baseClass;
            return c;
        }

        private static void MakeClasses()
        {
            if (s_cwndClass != null)
                return;
            s_cwndClass = NewRuntimeClass("CWnd", sizeof(CWnd), null);
            s_floatingFrameClass = NewRuntimeClass("CZdUiFloatingFrame", sizeof(CWnd), s_cwndClass);
            s_cwndVtbl = (CObjectVtbl*)Allocate((ulong)sizeof(CObjectVtbl));
            s_cwndVtbl->runtimeClass = s_cwndClass;
            s_floatingFrameVtbl = (CObjectVtbl*)Allocate((ulong)sizeof(CObjectVtbl));
            s_floatingFrameVtbl->runtimeClass = s_floatingFrameClass;
        }

        public static CRuntimeClass* GetFloatingFrameRuntimeClass()
        {
            MakeClasses();
            return s_floatingFrameClass;
        }

        /// <summary>The CWnd of a window: the object made with it, or one the map makes for it.</summary>
        public static CWnd* CWnd_FromHandle(HWND__* h)
        {
            IntPtr wnd;
            if (h == null)
                return null;
            if (s_windows.TryGetValue((IntPtr)h, out wnd))
                return (CWnd*)wnd;
            Control c = ControlOf(h);
            if (c == null)
                return null;
            MakeClasses();
            CWnd* w = (CWnd*)Allocate((ulong)sizeof(CWnd));
            *(CObjectVtbl**)w = c is PaletteFloatingFrame ? s_floatingFrameVtbl : s_cwndVtbl;
            w->m_hWnd = h;
            wnd = (IntPtr)w;
            s_windows[(IntPtr)h] = wnd;
            IntPtr handle = (IntPtr)h;
            c.HandleDestroyed += (s, e) => { s_windows.Remove(handle); Free((void*)wnd); };
            return w;
        }

        internal static void MapWindow(HWND__* h, void* wnd) { s_windows[(IntPtr)h] = (IntPtr)wnd; }

        internal static void UnmapWindow(HWND__* h) { s_windows.Remove((IntPtr)h); }

        public static int CObject_IsKindOf(void* obj, CRuntimeClass* runtimeClass)
        {
            CObjectVtbl* vtbl = obj == null ? null : ((CObject*)obj)->vtbl;
            for (CRuntimeClass* c = vtbl == null ? null : vtbl->runtimeClass; c != null; c = c->m_pBaseClass)
                if (c == runtimeClass)
                    return 1;
            return 0;
        }

        public static CObject* AfxDynamicDownCast(CRuntimeClass* runtimeClass, CObject* obj) =>
            CObject_IsKindOf(obj, runtimeClass) != 0 ? obj : null;

        public static HICON__* CWnd_SetIcon(CWnd* wnd, HICON__* icon, int big)
        {
            Control c = ControlOf(wnd->m_hWnd);
            Icon old = IconOf(c);
            SetIconOf(c, icon == null ? null : Icon.FromHandle((IntPtr)icon));
            return old == null ? null : (HICON__*)old.Handle;
        }

        /// <summary>SWP_NOSIZE (1) keeps the size, SWP_NOMOVE (2) the position; the z-order is not played.</summary>
        public static int CWnd_SetWindowPos(CWnd* wnd, CWnd* insertAfter, int x, int y, int cx, int cy, uint flags)
        {
            Control c = ControlOf(wnd->m_hWnd);
            if (c == null)
                return 0;
            if ((flags & 2) == 0)
                c.Location = new Point(x, y);
            if ((flags & 1) == 0)
                c.Size = new Size(cx, cy);
            return 1;
        }

        /// <summary>SW_HIDE (0) hides; SW_MAXIMIZE (3), SW_MINIMIZE (6) and SW_SHOWNORMAL (1) set a form's state and show it.</summary>
        public static int CWnd_ShowWindow(CWnd* wnd, int command)
        {
            Control c = ControlOf(wnd->m_hWnd);
            if (c == null)
                return 0;
            bool was = c.Visible;
            Form f = c as Form;
            if (command == 0)
            {
                c.Visible = false;
                return was ? 1 : 0;
            }
            if (f != null && (command == 1 || command == 3 || command == 6 || command == 9))
                f.WindowState = command == 3 ? FormWindowState.Maximized : command == 6 ? FormWindowState.Minimized : FormWindowState.Normal;
            c.Visible = true;
            return was ? 1 : 0;
        }

        // ---- palette sets and palettes ----

        private static PaletteSetBar Bar(CZdUiPaletteSet* set) => (PaletteSetBar)GCHandle.FromIntPtr(set->state).Target;

        /// <summary>Makes the palette set's window (not yet docked or shown); a tool id makes it persistent.</summary>
        public static void CZdUiPaletteSet_Construct(CZdUiPaletteSet* set, char* name, char* toolId)
        {
            PaletteSetBar bar = new PaletteSetBar((IntPtr)set, new string(name), toolId == null ? null : new string(toolId));
            set->vtbl = null;
            set->m_hWnd = (HWND__*)bar.Handle;
            set->m_dwStyle = 0xF000;
            set->state = GCHandle.ToIntPtr(GCHandle.Alloc(bar));
            MapWindow(set->m_hWnd, set);
        }

        public static int CZdUiPaletteSet_AddPalette(CZdUiPaletteSet* set, CZdUiPalette* palette) => Bar(set).AddPalette((IntPtr)palette);
        public static int CZdUiPaletteSet_ItemCount(CZdUiPaletteSet* set) => Bar(set).Palettes.Count;

        public static CZdUiPalette* CZdUiPaletteSet_GetPalette(CZdUiPaletteSet* set, int index)
        {
            List<IntPtr> palettes = Bar(set).Palettes;
            return index >= 0 && index < palettes.Count ? (CZdUiPalette*)palettes[index] : null;
        }

        public static bool CZdUiPaletteSet_SetActivePalette(CZdUiPaletteSet* set, int index) => Bar(set).Activate(index);
        public static bool CZdUiPaletteSet_RemoveByIndex(CZdUiPaletteSet* set, int index) => Bar(set).Remove(index);
        public static int CZdUiPaletteSet_AutoRollUp(CZdUiPaletteSet* set) => Bar(set).AutoRollUp ? 1 : 0;

        public static bool CZdUiPaletteSet_SetAutoRollUp(CZdUiPaletteSet* set, int value)
        {
            Bar(set).AutoRollUp = value != 0;
            return true;
        }

        /// <summary>Keeps the allowed docking sides (CBRS_ALIGN_*) in the style word.</summary>
        public static void CZdUiPaletteSet_EnableDocking(CZdUiPaletteSet* set, uint sides) { set->m_dwStyle = (set->m_dwStyle & ~0xF000u) | (sides & 0xF000u); }

        public static int CZdUiPaletteSet_Opacity(CZdUiPaletteSet* set) => Bar(set).OpacityPercent;
        public static void CZdUiPaletteSet_SetOpacity(CZdUiPaletteSet* set, int percent) { Bar(set).OpacityPercent = percent; }
        public static int CZdUiPaletteSet_IsRolledUp(CZdUiPaletteSet* set) => Bar(set).RolledUp ? 1 : 0;
        public static void CZdUiPaletteSet_RollUp(CZdUiPaletteSet* set) { Bar(set).RolledUp = true; }
        public static void CZdUiPaletteSet_RollDown(CZdUiPaletteSet* set, bool animate) { Bar(set).RolledUp = false; }
        public static uint CZdUiPaletteSet_Style(CZdUiPaletteSet* set) => Bar(set).PaletteStyle;
        public static void CZdUiPaletteSet_SetStyle(CZdUiPaletteSet* set, uint style) { Bar(set).PaletteStyle = style; }
        public static int CZdUiPaletteSet_TitleBarLocation(CZdUiPaletteSet* set) => (int)Bar(set).TitleBarLocation;

        public static void CZdUiPaletteSet_SetTitleBarLocation(CZdUiPaletteSet* set, CZdUiPaletteSet.ZdUiTitleBarLocation location) { Bar(set).TitleBarLocation = location; }

        public static int CZdUiDockControlBar_IsFloating(CZdUiPaletteSet* set) => Bar(set).Floating ? 1 : 0;

        /// <summary>
        /// Docks to the dock bar named by its id (AFX_IDW_DOCKBAR_TOP 59419 ... BOTTOM 59422), or for
        /// another id to the first side the bar's style allows; a side the style does not allow floats it.
        /// </summary>
        public static void CZdUiDockControlBar_DockControlBar(CZdUiPaletteSet* set, uint dockBarId, tagRECT* rect)
        {
            uint allowed = set->m_dwStyle & 0xF000u;
            uint side = dockBarId == 59419 ? 0x2000u : dockBarId == 59420 ? 0x1000u : dockBarId == 59421 ? 0x4000u : dockBarId == 59422 ? 0x8000u
                : (allowed & 0x1000u) != 0 ? 0x1000u : (allowed & 0x2000u) != 0 ? 0x2000u : (allowed & 0x4000u) != 0 ? 0x4000u : allowed & 0x8000u;
            Bar(set).DockTo((side & allowed) == 0 ? DockStyle.None
                : side == 0x1000u ? DockStyle.Left : side == 0x2000u ? DockStyle.Top : side == 0x4000u ? DockStyle.Right : DockStyle.Bottom);
        }

        public static void CFrameWnd_ShowControlBar(void* frame, CZdUiPaletteSet* set, int show, int delay) { Bar(set).ShowBar(show != 0); }

        /// <summary>Makes the palette's window; the set puts it on a tab page of its own when the palette is added.</summary>
        public static void CZdUiPalette_Construct(CZdUiPalette* palette, char* name)
        {
            Panel window = new Panel { Dock = DockStyle.Fill, Text = new string(name) };
            palette->vtbl = null;
            palette->m_hWnd = (HWND__*)window.Handle;
            MapWindow(palette->m_hWnd, palette);
        }

        /// <summary>Saves the workspace: every palette set with a tool id saves its state.</summary>
        public static void SavePaletteSets()
        {
            foreach (PaletteSetBar bar in PaletteSetBar.All.ToArray())
                bar.SaveState();
        }

        /// <summary>The registry key where a palette set's state is kept; the one called closes it.</summary>
        internal static IUnknown* PaletteSection(string toolId) =>
            (IUnknown*)NativeBlock.Alloc(Registry.CurrentUser.CreateSubKey(HostApplicationServices.Current.UserRegistryProductRootKey + "\\Palettes\\" + toolId));

        // ---- the status bar ----

        private static IntPtr s_statusBar;

        private static HostStatusBar StatusBarOf(ZcApStatusBar* bar) => (HostStatusBar)NativeBlock.Target((IntPtr)bar);
        private static StatusBarLabel Label(ZcStatusBarItem* item) => item == null ? null : (StatusBarLabel)GCHandle.FromIntPtr(item->state).Target;

        public static ZcApStatusBar* zcedGetApplicationStatusBar()
        {
            if (s_statusBar == IntPtr.Zero)
            {
                HostStatusBar bar = new HostStatusBar();
                MainForm.Controls.Add(bar);
                s_statusBar = NativeBlock.Alloc(bar);
            }
            return (ZcApStatusBar*)s_statusBar;
        }

        public static HWND__* ZcApStatusBar_Window(ZcApStatusBar* bar) => (HWND__*)StatusBarOf(bar).Handle;
        public static int ZcApStatusBar_Count(ZcApStatusBar* bar, bool tray) => StatusBarOf(bar).ItemsOf(tray).Count;

        public static ZcStatusBarItem* ZcApStatusBar_Item(ZcApStatusBar* bar, bool tray, int index)
        {
            List<StatusBarLabel> items = StatusBarOf(bar).ItemsOf(tray);
            return index >= 0 && index < items.Count ? (ZcStatusBarItem*)items[index].Item : null;
        }

        public static int ZcApStatusBar_IndexOf(ZcApStatusBar* bar, bool tray, ZcStatusBarItem* item) => StatusBarOf(bar).ItemsOf(tray).IndexOf(Label(item));

        /// <summary>Puts an item at the index (the count appends); -1 when it is there already or of the other kind.</summary>
        public static int ZcApStatusBar_Insert(ZcApStatusBar* bar, bool tray, int index, ZcStatusBarItem* item) => StatusBarOf(bar).Insert(tray, index, Label(item));

        /// <summary>Takes an item off the bar; the item is told it is deleted.</summary>
        public static bool ZcApStatusBar_RemoveAt(ZcApStatusBar* bar, bool tray, int index) => StatusBarOf(bar).RemoveAt(tray, index);

        public static void ZcStatusBarItem_Construct(ZcStatusBarItem* item, bool tray)
        {
            StatusBarLabel label = new StatusBarLabel((IntPtr)item, tray);
            item->vtbl = null;
            item->state = GCHandle.ToIntPtr(GCHandle.Alloc(label));
        }

        public static char* ZcStatusBarItem_Text(ZcStatusBarItem* item) => Label(item).NativeText(false);
        public static void ZcStatusBarItem_SetText(ZcStatusBarItem* item, char* text) { Label(item).Text = text == null ? "" : new string(text); }
        public static char* ZcStatusBarItem_ToolTipText(ZcStatusBarItem* item) => Label(item).NativeText(true);
        public static void ZcStatusBarItem_SetToolTipText(ZcStatusBarItem* item, char* text) { Label(item).ToolTipText = text == null ? "" : new string(text); }
        public static HICON__* ZcStatusBarItem_Icon(ZcStatusBarItem* item) => Label(item).Icon == null ? null : (HICON__*)Label(item).Icon.Handle;
        public static void ZcStatusBarItem_SetIcon(ZcStatusBarItem* item, HICON__* icon) { Label(item).Icon = icon == null ? null : Icon.FromHandle((IntPtr)icon); }
        public static bool ZcStatusBarItem_IsEnabled(ZcStatusBarItem* item) => Label(item).Enabled;
        public static void ZcStatusBarItem_Enable(ZcStatusBarItem* item, bool enable) { Label(item).Enabled = enable; }
        public static bool ZcStatusBarItem_IsVisible(ZcStatusBarItem* item) => Label(item).Available;
        public static void ZcStatusBarItem_SetVisible(ZcStatusBarItem* item, bool visible) { Label(item).Available = visible; }

        /// <summary>A mouse press on the pane with that text, or the tray item with that tooltip.</summary>
        public static void ClickStatusBarItem(string name, MouseButtons button, bool doubleClick)
        {
            HostStatusBar bar = s_statusBar == IntPtr.Zero ? null : StatusBarOf((ZcApStatusBar*)s_statusBar);
            StatusBarLabel label = bar?.ItemsOf(false).Concat(bar.ItemsOf(true)).FirstOrDefault(l =>
                string.Equals(l.Tray ? l.ToolTipText : l.Text, name, StringComparison.OrdinalIgnoreCase));
            if (label == null)
                CommandLine.Write("No status bar item \"" + name + "\"." + Environment.NewLine);
            else
                label.Press(button, doubleClick);
        }

        // ---- menus: Win32 popup menus over WinForms, and the default shortcut menu ----

        public static HMENU__* CreatePopupMenu() => (HMENU__*)NativeBlock.Alloc(new HostMenu());

        /// <summary>MF_GRAYED (1), MF_CHECKED (8), MF_POPUP (0x10: the id is a submenu), MF_SEPARATOR (0x800).</summary>
        public static int AppendMenuW(HMENU__* menu, uint flags, ulong idOrSubMenu, char* text)
        {
            HostMenu m = NativeBlock.Target((IntPtr)menu) as HostMenu;
            if (m == null)
                return 0;
            m.Entries.Add(new HostMenu.Entry
            {
                Flags = flags,
                Id = (flags & 0x10) != 0 ? 0 : (uint)idOrSubMenu,
                SubMenu = (flags & 0x10) != 0 ? NativeBlock.Target((IntPtr)(long)idOrSubMenu) as HostMenu : null,
                SubMenuHandle = (flags & 0x10) != 0 ? (IntPtr)(long)idOrSubMenu : IntPtr.Zero,
                Text = text == null ? "" : new string(text),
            });
            return 1;
        }

        /// <summary>Destroys a menu and its submenus.</summary>
        public static int DestroyMenu(HMENU__* menu)
        {
            HostMenu m = NativeBlock.Target((IntPtr)menu) as HostMenu;
            if (m == null)
                return 0;
            foreach (HostMenu.Entry e in m.Entries)
                if (e.SubMenuHandle != IntPtr.Zero)
                    DestroyMenu((HMENU__*)e.SubMenuHandle);
            NativeBlock.Free((IntPtr)menu);
            return 1;
        }

        /// <summary>Shows the menu and gives back the id of the item chosen (TPM_RETURNCMD), 0 when none.</summary>
        public static int TrackPopupMenu(HMENU__* menu, uint flags, int x, int y, int reserved, HWND__* owner, tagRECT* rect)
        {
            HostMenu m = NativeBlock.Target((IntPtr)menu) as HostMenu;
            return m == null ? 0 : (int)m.Track(ControlOf(owner) ?? MainForm, new Point(x, y));
        }

        private static readonly List<KeyValuePair<IntPtr, string>> s_contextMenus = new List<KeyValuePair<IntPtr, string>>();

        public static bool zcedAddDefaultContextMenu(void* context, char* title)
        {
            if (s_contextMenus.Any(c => c.Key == (IntPtr)context))
                return false;
            s_contextMenus.Add(new KeyValuePair<IntPtr, string>((IntPtr)context, title == null ? "" : new string(title)));
            return true;
        }

        public static bool zcedRemoveDefaultContextMenu(void* context) => s_contextMenus.RemoveAll(c => c.Key == (IntPtr)context) > 0;

        /// <summary>
        /// The drawing area's shortcut menu: each registered context gives its menu, under its title
        /// when it has one; the context whose item is chosen runs it.
        /// </summary>
        public static void ShowDefaultContextMenu()
        {
            HostMenu menu = new HostMenu();
            Dictionary<HostMenu, IntPtr> owners = new Dictionary<HostMenu, IntPtr>();
            foreach (KeyValuePair<IntPtr, string> c in s_contextMenus.ToArray())
            {
                ZcEdUIContextVtbl* vtbl = *(ZcEdUIContextVtbl**)c.Key;
                HostMenu items = NativeBlock.Target((IntPtr)((delegate*<void*, HMENU__*>)vtbl->getMenuContext)((void*)c.Key)) as HostMenu;
                if (items == null)
                    continue;
                owners[items] = c.Key;
                if (c.Value.Length > 0)
                    menu.Entries.Add(new HostMenu.Entry { Flags = 0x10, Text = c.Value, SubMenu = items });
                else
                    menu.Entries.AddRange(items.Entries);
            }
            uint id = menu.Track(MainForm, Point.Empty);
            if (id == 0)
                return;
            foreach (KeyValuePair<HostMenu, IntPtr> o in owners)
                if (o.Key.Contains(id))
                {
                    ((delegate*<void*, uint, void>)(*(ZcEdUIContextVtbl**)o.Value)->onCommand)((void*)o.Value, id);
                    return;
                }
        }

        // ---- the CAD's dialogs: each shown modally and answered by the typed lines ----

        /// <summary>
        /// The file dialog. Flags: 1 a file to save, 4 any extension, 32 no warning before replacing a
        /// file, 0x1000 several files (names typed with ';' between them). A name without extension
        /// gets the first of the dialog's extensions. Gives RTNORM (5100) and the names, or RTCAN (-5002).
        /// </summary>
        public static int zcedGetFileNavDialog(char* title, char* defaultName, char* extension, char* dialogName, int flags, resbuf** result)
        {
            string[] extensions = (extension == null ? "" : new string(extension)).Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(e => e.Trim().TrimStart('*', '.')).Where(e => e.Length > 0).ToArray();
            string defaultFile = defaultName == null ? "" : new string(defaultName);
            bool save = (flags & 1) != 0, anyExtension = (flags & 4) != 0, multiple = !save && (flags & 0x1000) != 0;
            List<string> chosen = null;
            using (HostFileDialog dialog = new HostFileDialog(title == null ? "" : new string(title), defaultFile, extensions))
            {
                bool ok = HostDialogs.Run(dialog, "Enter file name" + (defaultFile.Length > 0 ? " <" + defaultFile + ">" : "") + ": ", line =>
                {
                    List<string> names = new List<string>();
                    string answer = line.Length > 0 ? line : defaultFile;
                    foreach (string typed in multiple ? answer.Split(';') : new[] { answer })
                    {
                        string name = typed.Trim();
                        if (name.Length == 0)
                            continue;
                        if (extensions.Length > 0 && Path.GetExtension(name).Length == 0)
                            name += "." + extensions[0];
                        if (!anyExtension && extensions.Length > 0 && !extensions.Contains(Path.GetExtension(name).TrimStart('.'), StringComparer.OrdinalIgnoreCase))
                            return HostDialogs.Refuse("\"" + name + "\" is not a ." + string.Join(" or .", extensions) + " file.");
                        name = Path.GetFullPath(name);
                        if (!save && !File.Exists(name))
                            return HostDialogs.Refuse(name + " was not found.");
                        if (save && File.Exists(name) && (flags & 32) == 0 && !HostDialogs.Confirm(name + " already exists. Replace it?"))
                            return false;
                        names.Add(name);
                    }
                    dialog.FileName.Text = string.Join(";", names);
                    chosen = names;
                    return names.Count > 0;
                });
                if (!ok)
                    return -5002;
            }
            *result = (resbuf*)Marshaler.TypedValuesToResbuf(chosen.Select(n => new TypedValue(5005, n)).ToArray());
            return 5100;
        }

        /// <summary>
        /// The colour dialog: an index 1-255 (index tab, 1), "r,g,b" (true-colour tab, 2), and ByLayer
        /// or ByBlock when meta colours are allowed; the stand-in has no colour books (4).
        /// </summary>
        public static bool zcedSetColorDialogTrueColor(ZcCmColor* color, bool allowMetaColor, int tabs)
        {
            ZcCmColor picked = *color;
            using (HostListDialog dialog = new HostListDialog("Select Color", new string[0]))
            {
                if (!HostDialogs.Run(dialog, "Enter a color (index" + ((tabs & 2) != 0 ? ", r,g,b" : "") + (allowMetaColor ? ", ByLayer or ByBlock" : "") + "): ", line =>
                {
                    string[] rgb = line.Split(',');
                    byte r, g, b;
                    short index;
                    if (line.Length == 0)
                        return true;
                    if (allowMetaColor && (line.Equals("ByLayer", StringComparison.OrdinalIgnoreCase) || line.Equals("ByBlock", StringComparison.OrdinalIgnoreCase)))
                        picked = line.Equals("ByLayer", StringComparison.OrdinalIgnoreCase) ? new ZcCmColor { method = 192, index = 256 } : new ZcCmColor { method = 193, index = 0 };
                    else if ((tabs & 1) != 0 && short.TryParse(line, out index) && index >= 1 && index <= 255)
                        picked = new ZcCmColor { method = 195, index = index };
                    else if ((tabs & 2) != 0 && rgb.Length == 3 && byte.TryParse(rgb[0], out r) && byte.TryParse(rgb[1], out g) && byte.TryParse(rgb[2], out b))
                        picked = new ZcCmColor { method = 194, index = -1, red = r, green = g, blue = b };
                    else
                        return HostDialogs.Refuse("Not a color this dialog offers.");
                    dialog.Choice.Text = line;
                    return true;
                }))
                    return false;
            }
            *color = picked;
            return true;
        }

        /// <summary>The linetype dialog over the current drawing's linetypes; ByBlock and ByLayer when asked.</summary>
        public static bool zcedLinetypeDialog(ZcDbObjectId* linetype, bool includeByBlockByLayer)
        {
            LinetypeTableRecord[] records = LinetypeTable.Records(DocManager.Current.Database)
                .Where(r => includeByBlockByLayer || (r.Name != "ByBlock" && r.Name != "ByLayer")).ToArray();
            return PickFromList("Select Linetype", records.Select(r => r.Name).ToArray(), records.Select(r => (int)r.ObjectId.OldIdPtr).ToArray(), &linetype->m_id);
        }

        /// <summary>The lineweight dialog: a width in millimetres (0.25), Default, and ByLayer or ByBlock when asked.</summary>
        public static bool zcedLineWeightDialog(int* lineWeight, bool includeByBlockByLayer)
        {
            int[] values = ((LineWeight[])Enum.GetValues(typeof(LineWeight))).Select(w => (int)w)
                .Where(w => w >= -3 && (includeByBlockByLayer || w < -2 || w >= 0)).Distinct().ToArray();
            string[] names = values.Select(w => w == -1 ? "ByLayer" : w == -2 ? "ByBlock" : w == -3 ? "Default" : (w / 100.0).ToString("0.00", CultureInfo.InvariantCulture)).ToArray();
            return PickFromList("Lineweight", names, values, lineWeight);
        }

        /// <summary>The plot style dialog over the stand-in's plot style table, which holds "Normal".</summary>
        public static bool zcedPlotStyleDialog(char* current, bool includeByBlockByLayer, char* result, int size)
        {
            string[] names = includeByBlockByLayer ? new[] { "ByLayer", "ByBlock", "Normal" } : new[] { "Normal" };
            string currentName = current == null ? "" : new string(current);
            int picked = Array.FindIndex(names, n => n.Equals(currentName, StringComparison.OrdinalIgnoreCase));
            if (!PickFromList("Current Plot Style", names, Enumerable.Range(0, names.Length).ToArray(), &picked) || picked < 0 || names[picked].Length >= size)
                return false;
            fixed (char* name = names[picked])
                Buffer.MemoryCopy(name, result, size * 2L, (names[picked].Length + 1) * 2L);
            return true;
        }

        /// <summary>A list dialog: a typed name picks its value; Enter keeps the current one when it is listed.</summary>
        private static bool PickFromList(string title, string[] names, int[] values, int* value)
        {
            int current = *value, picked = Array.IndexOf(values, current);
            using (HostListDialog dialog = new HostListDialog(title, names))
            {
                if (picked >= 0)
                    dialog.List.SelectedIndex = picked;
                if (!HostDialogs.Run(dialog, title + " (" + string.Join(", ", names) + "): ", line =>
                {
                    int i = line.Length == 0 ? picked : Array.FindIndex(names, n => n.Equals(line, StringComparison.OrdinalIgnoreCase));
                    if (i < 0)
                        return HostDialogs.Refuse("\"" + line + "\" is not in the list.");
                    dialog.List.SelectedIndex = i;
                    return true;
                }))
                    return false;
                *value = values[dialog.List.SelectedIndex];
            }
            return true;
        }
    }
}
