using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Windows;
using ZaldeLix.Host;

/// <summary>
/// The windows area's native glue: the palette set and palette classes (MgPaletteSetImp,
/// MgPaletteImp) that hand the CAD's notifications to PaletteSet, the status bar items that hand
/// theirs to StatusBarItem, and the context-menu extension (ContextMenuExtImpl), which builds its
/// menu from the MenuItems each time the CAD shows it. Each table's entries are the thunks below.
/// </summary>
internal partial class Module1
{
    // ---- palette sets and palettes ----

    private static unsafe CRuntimeClass* s_paletteClass;
    private static unsafe ZcUiPaletteSetVtbl* s_paletteSetVtbl;
    private static unsafe ZcUiPaletteVtbl* s_paletteVtbl;

    private static unsafe CRuntimeClass* NewRuntimeClass(string name, int size)
    {
        CRuntimeClass* c = (CRuntimeClass*)@new((ulong)sizeof(CRuntimeClass));
        c->m_lpszClassName = (char*)Marshal.StringToHGlobalUni(name);
        c->m_nObjectSize = size;
        return c;
    }

    /// <summary>The run-time class of the API's palettes.</summary>
    internal static unsafe CRuntimeClass* PaletteRuntimeClass()
    {
        if (s_paletteClass == null)
            s_paletteClass = NewRuntimeClass("MgPaletteImp", sizeof(MgPaletteImp));
        return s_paletteClass;
    }

    private static unsafe ZcUiPaletteSetVtbl* PaletteSetVtbl()
    {
        if (s_paletteSetVtbl == null)
        {
            ZcUiPaletteSetVtbl* v = (ZcUiPaletteSetVtbl*)@new((ulong)sizeof(ZcUiPaletteSetVtbl));
            v->runtimeClass = NewRuntimeClass("MgPaletteSetImp", sizeof(MgPaletteSetImp));
            v->load = (delegate*<void*, IUnknown*, void>)&PaletteSetLoad;
            v->saving = (delegate*<void*, IUnknown*, void>)&PaletteSetSaving;
            v->save = (delegate*<void*, IUnknown*, void>)&PaletteSetSave;
            v->stateChanged = (delegate*<void*, int, void>)&PaletteSetStateChanged;
            v->paletteActivated = (delegate*<void*, CZdUiPalette*, CZdUiPalette*, void>)&PaletteSetPaletteActivated;
            v->sizeChanged = (delegate*<void*, int, int, void>)&PaletteSetSizeChanged;
            v->moved = (delegate*<void*, int, int, void>)&PaletteSetMoved;
            v->titleBarLocationChanged = (delegate*<void*, void>)&PaletteSetTitleBarLocationChanged;
            v->destroyed = (delegate*<void*, void>)&PaletteSetDestroyed;
            s_paletteSetVtbl = v;
        }
        return s_paletteSetVtbl;
    }

    /// <summary>Constructs the CAD's palette set for a PaletteSet; a tool id other than empty makes it persistent.</summary>
    internal static unsafe MgPaletteSetImp* MgPaletteSetImpCreate(PaletteSet set, string name, Guid toolId)
    {
        MgPaletteSetImp* imp = (MgPaletteSetImp*)@new((ulong)sizeof(MgPaletteSetImp));
        fixed (char* n = name, id = toolId == Guid.Empty ? null : toolId.ToString("B"))
            CZdUiPaletteSet_Construct((CZdUiPaletteSet*)imp, n, id);
        imp->vtbl = PaletteSetVtbl();
        imp->m_set = GCHandle.ToIntPtr(GCHandle.Alloc(set));
        return imp;
    }

    /// <summary>Asks for the notifications of an event (a bit of the flags); the others are not handed on.</summary>
    internal static unsafe void MgPaletteSetImp_AddReactor(MgPaletteSetImp* imp, int flag) { imp->m_flags |= flag; }

    internal static unsafe void MgPaletteSetImp_RemoveReactor(MgPaletteSetImp* imp, int flag) { imp->m_flags &= ~flag; }

    private static unsafe PaletteSet PaletteSetOf(void* imp, int flag) =>
        (((MgPaletteSetImp*)imp)->m_flags & flag) != 0 ? (PaletteSet)GCHandle.FromIntPtr(((MgPaletteSetImp*)imp)->m_set).Target : null;

    /// <summary>The section the CAD hands a palette set: its registry key, which the palette set closes.</summary>
    internal static unsafe IConfigurationSection PaletteSetSection(IUnknown* pUnk) => new ConfigurationSectionOnRegistry((HKEY__*)pUnk, false);

    private static unsafe void PaletteSetPersist(void* imp, IUnknown* section, int flag, Action<PaletteSet> fire)
    {
        PaletteSet set = PaletteSetOf(imp, flag);
        if (set != null)
            fire(set);
        else
            RegCloseKey((HKEY__*)section);
    }

    internal static unsafe void PaletteSetLoad(void* imp, IUnknown* section) => PaletteSetPersist(imp, section, 2, s => s.ZwFireLoad(section));
    internal static unsafe void PaletteSetSaving(void* imp, IUnknown* section) => PaletteSetPersist(imp, section, 1, s => s.ZwFireSaving(section));
    internal static unsafe void PaletteSetSave(void* imp, IUnknown* section) => PaletteSetPersist(imp, section, 1, s => s.ZwFireSave(section));
    internal static unsafe void PaletteSetStateChanged(void* imp, int state) => PaletteSetOf(imp, 4)?.ZwFireStateChange((StateEventIndex)state);
    internal static unsafe void PaletteSetPaletteActivated(void* imp, CZdUiPalette* activated, CZdUiPalette* deactivated) => PaletteSetOf(imp, 8)?.ZwFirePaletteActivated(activated, deactivated);
    internal static unsafe void PaletteSetSizeChanged(void* imp, int cx, int cy) => PaletteSetOf(imp, 32)?.ZwFireSizeChange(cx, cy);
    internal static unsafe void PaletteSetMoved(void* imp, int x, int y) => PaletteSetOf(imp, 256)?.ZwFireMoved(x, y);

    /// <summary>This notification needs no reactor: it always reaches the PaletteSet.</summary>
    internal static unsafe void PaletteSetTitleBarLocationChanged(void* imp) =>
        ((PaletteSet)GCHandle.FromIntPtr(((MgPaletteSetImp*)imp)->m_set).Target).ZwFireTitleBarLocationChange();

    /// <summary>The CAD destroyed the palette set: its PaletteSet lets go of it, then it is freed.</summary>
    internal static unsafe void PaletteSetDestroyed(void* imp)
    {
        GCHandle handle = GCHandle.FromIntPtr(((MgPaletteSetImp*)imp)->m_set);
        PaletteSet set = (PaletteSet)handle.Target;
        PaletteSetOf(imp, 64)?.ZwFireDestroy();
        set.ZwDisconnect();
        handle.Free();
        delete(imp);
    }

    /// <summary>Constructs a palette of the API and puts its content into the palette's window.</summary>
    internal static unsafe MgPaletteImp* MgPaletteImpCreate(string name, MgPaletteContent content)
    {
        if (s_paletteVtbl == null)
        {
            s_paletteVtbl = (ZcUiPaletteVtbl*)@new((ulong)sizeof(ZcUiPaletteVtbl));
            s_paletteVtbl->runtimeClass = PaletteRuntimeClass();
            s_paletteVtbl->destroyed = (delegate*<void*, void>)&PaletteDestroyed;
        }
        MgPaletteImp* palette = (MgPaletteImp*)@new((ulong)sizeof(MgPaletteImp));
        fixed (char* n = name)
            CZdUiPalette_Construct((CZdUiPalette*)palette, n);
        palette->vtbl = s_paletteVtbl;
        palette->m_content = GCHandle.ToIntPtr(GCHandle.Alloc(content));
        content.Attach(palette->m_hWnd);
        return palette;
    }

    internal static unsafe void PaletteDestroyed(void* palette)
    {
        GCHandle.FromIntPtr(((MgPaletteImp*)palette)->m_content).Free();
        delete(palette);
    }

    // ---- status bar items ----

    private static unsafe ZcStatusBarItemVtbl* s_statusBarItemVtbl;

    /// <summary>Constructs the CAD's pane or tray item for a wrapper of the API; Attach ties the two.</summary>
    internal static unsafe ZcStatusBarItem* StatusBarItemCreate(bool tray)
    {
        if (s_statusBarItemVtbl == null)
        {
            s_statusBarItemVtbl = (ZcStatusBarItemVtbl*)@new((ulong)sizeof(ZcStatusBarItemVtbl));
            s_statusBarItemVtbl->mouseDown = (delegate*<void*, int, int, int, bool, void>)&StatusBarItemMouseDown;
            s_statusBarItemVtbl->deleted = (delegate*<void*, void>)&StatusBarItemDeleted;
        }
        MgStatusBarItemImp* item = (MgStatusBarItemImp*)@new((ulong)sizeof(MgStatusBarItemImp));
        ZcStatusBarItem_Construct((ZcStatusBarItem*)item, tray);
        item->vtbl = s_statusBarItemVtbl;
        return (ZcStatusBarItem*)item;
    }

    internal static unsafe void StatusBarItemAttach(ZcStatusBarItem* item, StatusBarItem wrapper)
    {
        ((MgStatusBarItemImp*)item)->m_wrapper = GCHandle.ToIntPtr(GCHandle.Alloc(wrapper));
    }

    /// <summary>The wrapper of an item on the status bar: its own for the API's items, a new one for the CAD's.</summary>
    internal static unsafe StatusBarItem StatusBarItemWrapper(ZcStatusBarItem* item, bool tray)
    {
        if (item == null)
            return null;
        if (item->vtbl == s_statusBarItemVtbl && ((MgStatusBarItemImp*)item)->m_wrapper != IntPtr.Zero)
            return (StatusBarItem)GCHandle.FromIntPtr(((MgStatusBarItemImp*)item)->m_wrapper).Target;
        return tray ? (StatusBarItem)TrayItem.Create((IntPtr)item, false) : Pane.Create((IntPtr)item, false);
    }

    internal static unsafe void StatusBarItemMouseDown(void* item, int x, int y, int button, bool doubleClick) =>
        StatusBarItemWrapper((ZcStatusBarItem*)item, false).ZwFireMouseDown(new StatusBarMouseDownEventArgs(doubleClick, x, y, (MouseButtons)button));

    internal static unsafe void StatusBarItemDeleted(void* item) => StatusBarItemWrapper((ZcStatusBarItem*)item, false).ZwFireDeleted(EventArgs.Empty);

    /// <summary>Shows a WinForms shortcut menu as the CAD's popup menu over the status bar and clicks the item chosen.</summary>
    internal static unsafe void StatusBarItemDisplayContextMenu(ContextMenu menu, System.Drawing.Point p)
    {
        List<System.Windows.Forms.MenuItem> items = new List<System.Windows.Forms.MenuItem>();
        HMENU__* hMenu = CreatePopupMenu();
        AppendMenuItems(hMenu, menu.MenuItems, items);
        int id = TrackPopupMenu(hMenu, 256u, p.X, p.Y, 0, ZcApStatusBar_Window(zcedGetApplicationStatusBar()), null);
        DestroyMenu(hMenu);
        if (id > 0)
            items[id - 1].PerformClick();
    }

    private static unsafe void AppendMenuItems(HMENU__* hMenu, System.Windows.Forms.Menu.MenuItemCollection menuItems, List<System.Windows.Forms.MenuItem> items)
    {
        foreach (System.Windows.Forms.MenuItem item in menuItems)
        {
            if (!item.Visible)
                continue;
            uint flags = (item.Checked ? 8u : 0u) | (item.Enabled ? 0u : 1u);
            ulong id;
            if (item.MenuItems.Count > 0)
            {
                HMENU__* sub = CreatePopupMenu();
                AppendMenuItems(sub, item.MenuItems, items);
                flags |= 0x10u;
                id = (ulong)sub;
            }
            else
            {
                items.Add(item);
                id = (ulong)items.Count;
            }
            fixed (char* text = item.Text)
                AppendMenuW(hMenu, flags, id, text);
        }
    }

    // ---- context-menu extensions ----

    private static unsafe ZcEdUIContextVtbl* s_uiContextVtbl;

    internal static unsafe ContextMenuExtImpl* ContextMenuExtImplCreate(ContextMenuExtension extension)
    {
        if (s_uiContextVtbl == null)
        {
            s_uiContextVtbl = (ZcEdUIContextVtbl*)@new((ulong)sizeof(ZcEdUIContextVtbl));
            s_uiContextVtbl->getMenuContext = (delegate*<void*, HMENU__*>)&ContextMenuGetMenu;
            s_uiContextVtbl->onCommand = (delegate*<void*, uint, void>)&ContextMenuOnCommand;
        }
        ContextMenuExtImpl* imp = (ContextMenuExtImpl*)@new((ulong)sizeof(ContextMenuExtImpl));
        imp->vtbl = s_uiContextVtbl;
        imp->m_ext = GCHandle.ToIntPtr(GCHandle.Alloc(extension));
        return imp;
    }

    internal static unsafe void ContextMenuExtImplDestroy(ContextMenuExtImpl* imp)
    {
        if (imp->m_menu != null)
            DestroyMenu(imp->m_menu);
        GCHandle.FromIntPtr(imp->m_ext).Free();
        delete(imp);
    }

    private static unsafe ContextMenuExtension ExtensionOf(void* imp) => (ContextMenuExtension)GCHandle.FromIntPtr(((ContextMenuExtImpl*)imp)->m_ext).Target;

    /// <summary>Before the menu shows, Popup lets the extension change its items; the menu is then built afresh.</summary>
    internal static unsafe HMENU__* ContextMenuGetMenu(void* imp)
    {
        ContextMenuExtImpl* p = (ContextMenuExtImpl*)imp;
        ContextMenuExtension extension = ExtensionOf(imp);
        extension.ZwFirePopup(EventArgs.Empty);
        if (p->m_menu != null)
            DestroyMenu(p->m_menu);
        p->m_menu = CreatePopupMenu();
        AppendMenuItems(p->m_menu, extension.ZwgetMenuItems(), extension);
        return p->m_menu;
    }

    /// <summary>A visible item goes in with its state; a leaf gets its id from the extension when it has none.</summary>
    private static unsafe void AppendMenuItems(HMENU__* hMenu, ArrayList menuItems, ContextMenuExtension extension)
    {
        foreach (EvnoTec.ZaldeLix.Windows.MenuItem item in menuItems)
        {
            if (!item.Visible)
                continue;
            uint flags = (item.Checked ? 8u : 0u) | (item.Enabled ? 0u : 1u);
            ulong id;
            if (item.m_ALmenuItems.Count > 0)
            {
                HMENU__* sub = CreatePopupMenu();
                AppendMenuItems(sub, item.m_ALmenuItems, extension);
                flags |= 0x10u;
                id = (ulong)sub;
            }
            else
            {
                if (item.m_Uid == 0)
                    item.m_Uid = extension.IssueMenuId();
                id = item.m_Uid;
            }
            fixed (char* text = item.Text)
                AppendMenuW(hMenu, flags, id, text);
        }
    }

    internal static unsafe void ContextMenuOnCommand(void* imp, uint id)
    {
        foreach (EvnoTec.ZaldeLix.Windows.MenuItem item in ExtensionOf(imp).ZwgetMenuItems())
            item.OnCommand(id);
    }
}

/// <summary>What a palette shows: PaletteSet.Add and AddVisual hand it to PSAddCore, which puts it into the new palette's window.</summary>
internal abstract class MgPaletteContent
{
    internal abstract unsafe void Attach(HWND__* paletteWindow);
}

/// <summary>A palette showing a WinForms control, which fills the palette's window.</summary>
internal sealed class MgWinformPalette : MgPaletteContent
{
    private readonly Control m_control;

    internal MgWinformPalette(Control control)
    {
        m_control = control;
    }

    internal override unsafe void Attach(HWND__* paletteWindow)
    {
        Module1.SetParent((HWND__*)m_control.Handle, paletteWindow);
        m_control.Dock = DockStyle.Fill;
    }
}

/// <summary>A palette showing a WPF visual, hosted in a child window of the palette's window.</summary>
internal sealed class MgWPFPaletteImp : MgPaletteContent
{
    private readonly System.Windows.Media.Visual m_visual;
    private PaletteHwndSource m_source;

    internal MgWPFPaletteImp(System.Windows.Media.Visual visual)
    {
        m_visual = visual;
    }

    internal override unsafe void Attach(HWND__* paletteWindow)
    {
        m_source = new PaletteHwndSource(paletteWindow);
        m_source.RootVisual = m_visual;
    }
}
