using System;
using System.Runtime.InteropServices;
using ZcUd;
using ZcadClassicCUI;

internal partial class Module1
{
    /// <summary>
    /// The native structs keep the x86 layout in 4-byte slots. A slot must hold a pointer, so on
    /// 64-bit every slot offset is scaled by 2.
    /// </summary>
    internal static readonly int PtrScale = IntPtr.Size / 4;

    /// <summary>
    /// The x86 offsets of the menu item's strings, each a malloc'd copy that MenuItemDestruct frees.
    /// </summary>
    private static readonly int[] MenuItemStrings = { 4, 8, 12, 48, 68, 72, 76, 80, 84, 88, 116, 120, 124, 128, 132, 136, 140, 144, 156 };

    /// <summary>The shared manager, made on first use.</summary>
    internal unsafe static ZcadCuiManager* SharedCuiManager;

    /// <summary>operator new and malloc: native memory, zeroed.</summary>
    internal unsafe static void* AllocZeroed(uint size)
    {
        byte* p = (byte*)Marshal.AllocHGlobal((IntPtr)(long)size);
        for (uint index = 0u; index < size; index++)
        {
            p[index] = 0;
        }
        return p;
    }

    /// <summary>Builds the manager in p: a new ZwCui.Manager held at +4, no main database yet.</summary>
    internal unsafe static ZcadCuiManager* ManagerConstruct(ZcadCuiManager* p)
    {
        ManagerRootAssign(ManagerRootInit((ManagerRoot*)((nint)p + 4)), new ZwCui.Manager());
        return p;
    }

    /// <summary>Tears the manager down: its main database, then the hold on the ZwCui.Manager.</summary>
    internal unsafe static void ManagerDestruct(ZcadCuiManager* p)
    {
        Manager_FreeMainDatabase(p);
        ManagerRootFree((ManagerRoot*)((nint)p + 4));
    }

    private unsafe static void Manager_FreeMainDatabase(ZcadCuiManager* p)
    {
        ZcadCuixInterOpDatabase** mainDatabase = (ZcadCuixInterOpDatabase**)((nint)p + 8 * PtrScale);
        if (*mainDatabase != null)
        {
            DatabaseDestruct(*mainDatabase);
            delete((void*)*mainDatabase);
            *mainDatabase = null;
        }
    }

    /// <summary>Makes a database object (8 bytes) that holds the given ZcUd.Database.</summary>
    internal unsafe static ZcadCuixInterOpDatabase* DatabaseConstruct(ZcUd.Database database)
    {
        ZcadCuixInterOpDatabase* p = (ZcadCuixInterOpDatabase*)@new(8u);
        *(int*)((nint)p + 4) = ((IntPtr)GCHandle.Alloc(database)).ToInt32();
        return p;
    }

    /// <summary>Tears a database object down: frees the hold on its ZcUd.Database.</summary>
    internal unsafe static void DatabaseDestruct(ZcadCuixInterOpDatabase* p)
    {
        DatabaseRootFree((DatabaseRoot*)((nint)p + 4));
    }

    /// <summary>
    /// Reads a customization file as the main one. On success the main database (+8) is made anew
    /// for it; on failure the one before stays.
    /// </summary>
    internal unsafe static ZuIp.FilerStatus Manager_LoadCuix(ZcadCuiManager* p, char* pCuixFile)
    {
        ZwCui.Manager manager = ManagerRootTarget((ManagerRoot*)((nint)p + 4));
        ZuIp.FilerStatus status = ConvertFilerStatus(manager.loadCuix(PtrToString(pCuixFile)));
        if (status == ZuIp.FilerStatus.Ok)
        {
            Manager_FreeMainDatabase(p);
            *(ZcadCuixInterOpDatabase**)((nint)p + 8 * PtrScale) = DatabaseConstruct(manager.MainDatabase);
        }
        return status;
    }

    /// <summary>The main database, owned by the manager; null until a file is loaded.</summary>
    internal unsafe static ZuIp.IZcadCuixInterOpDatabase* Manager_GetMainDatabase(ZcadCuiManager* p)
    {
        return *(ZuIp.IZcadCuixInterOpDatabase**)((nint)p + 8 * PtrScale);
    }

    /// <summary>
    /// Reads the pull-down and image menus of a menu group into new items, which the caller releases
    /// with Database_ReleaseMenuItem. No buffer gives the count only; otherwise it is clamped to nSize.
    /// </summary>
    internal unsafe static uint Database_GetMenus(ZcadCuixInterOpDatabase* p, char* pMenuGroupName, IZcadClassicMenuItem** ppItems, uint nSize)
    {
        MenuGroup menuGroup = Database_FindMenuGroup(p, pMenuGroupName);
        return menuGroup == null ? 0u : Database_ReadMenus(p, menuGroup.Menus, pMenuGroupName, ppItems, nSize);
    }

    /// <summary>Same as Database_GetMenus, for the toolbars of a menu group.</summary>
    internal unsafe static uint Database_GetToolbars(ZcadCuixInterOpDatabase* p, char* pMenuGroupName, IZcadClassicMenuItem** ppItems, uint nSize)
    {
        MenuGroup menuGroup = Database_FindMenuGroup(p, pMenuGroupName);
        return menuGroup == null ? 0u : Database_ReadMenus(p, menuGroup.Toolbars, pMenuGroupName, ppItems, nSize);
    }

    private unsafe static MenuGroup Database_FindMenuGroup(ZcadCuixInterOpDatabase* p, char* pMenuGroupName)
    {
        DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
        if (DatabaseRootValue(pDatabase) == null)
        {
            return null;
        }
        return DatabaseRootTarget(pDatabase).GetMenuGroupByName(PtrToString(pMenuGroupName));
    }

    private unsafe static uint Database_ReadMenus(ZcadCuixInterOpDatabase* p, CuiObjectContainer menus, char* pMenuGroupName, IZcadClassicMenuItem** ppItems, uint nSize)
    {
        uint count = (uint)menus.ChildCount;
        if (ppItems != null && nSize != 0u)
        {
            if (count > nSize)
            {
                count = nSize;
            }
            for (uint index = 0u; index < count; index++)
            {
                ppItems[index] = (IZcadClassicMenuItem*)Database_ReadMenu(p, menus[(int)index], pMenuGroupName, null);
            }
        }
        return count;
    }

    /// <summary>
    /// Makes the item for one element under pParent (null for a menu or toolbar): a menu with its
    /// items, an image menu with its image items, a toolbar with its orientation and buttons, a
    /// control with its type, an item or button with its macro, or a separator. Other elements give
    /// no item (null).
    /// </summary>
    internal unsafe static ZcadClassicMenuItemInterOp* Database_ReadMenu(ZcadCuixInterOpDatabase* p, CuiObject cuiObject, char* pMenuGroupName, ZcadClassicMenuItemInterOp* pParent)
    {
        ZcadClassicMenuItemInterOp* item = null;
        CuiObjectContainer children = null;
        switch (cuiObject.Name)
        {
        case "PopMenu":
            item = Database_NewMenuItem(p, eClassicUiType.Menu, cuiObject, pMenuGroupName, pParent);
            children = ((PopMenu)cuiObject).PopMenuItems;
            break;
        case "ImageMenu":
            item = Database_NewMenuItem(p, eClassicUiType.ImageMenu, cuiObject, pMenuGroupName, pParent);
            Database_ReadImageMenu(p, (ImageMenu)cuiObject, pMenuGroupName, item);
            break;
        case "Toolbar":
            item = Database_NewMenuItem(p, eClassicUiType.Toolbar, cuiObject, pMenuGroupName, pParent);
            MenuItem_SetOrient(item, Database_ParseToolbarOrient(p, ((Toolbar)cuiObject).ToolbarOrient));
            children = ((Toolbar)cuiObject).ToolbarItems;
            break;
        case "ToolbarControl":
            item = Database_NewMenuItem(p, eClassicUiType.ToolbarControl, cuiObject, pMenuGroupName, pParent);
            MenuItem_SetControlType(item, Database_ParseControlType(p, ((ToolbarControl)cuiObject).ControlType));
            break;
        case "PopMenuItem":
            item = Database_NewMenuItem(p, eClassicUiType.MenuItem, cuiObject, pMenuGroupName, pParent);
            break;
        case "ToolbarButton":
            item = Database_NewMenuItem(p, eClassicUiType.ToolbarButton, cuiObject, pMenuGroupName, pParent);
            break;
        case "MenuSeparator":
        case "ToolbarSeparator":
            item = Database_NewMenuItem(p, eClassicUiType.Separator, cuiObject, pMenuGroupName, pParent);
            break;
        }
        for (int index = 0; children != null && index < children.ChildCount; index++)
        {
            Database_ReadMenu(p, children[index], pMenuGroupName, item);
        }
        return item;
    }

    /// <summary>
    /// Makes an item of the given type for an element and hangs it under pParent: its name reference
    /// split into display name, enable and check expressions, its group, its macro id and what that
    /// macro runs.
    /// </summary>
    internal unsafe static ZcadClassicMenuItemInterOp* Database_NewMenuItem(ZcadCuixInterOpDatabase* p, eClassicUiType type, CuiObject cuiObject, char* pMenuGroupName, ZcadClassicMenuItemInterOp* pParent)
    {
        ZcadClassicMenuItemInterOp* item = (ZcadClassicMenuItemInterOp*)@new((uint)(180 * PtrScale));
        MenuItem_SetType(item, type);
        MenuItem_SetGroupName(item, pMenuGroupName);
        string sDclForEnable = null;
        string sDclForCheck = null;
        string sDisplayName = null;
        Database_SplitNameReference(p, cuiObject.NameRef, ref sDclForEnable, ref sDclForCheck, ref sDisplayName);
        fixed (char* pDisplayName = sDisplayName, pDclForEnable = sDclForEnable, pDclForCheck = sDclForCheck, pMacroId = cuiObject.MenuMacroID)
        {
            MenuItem_SetDisplayName(item, pDisplayName);
            MenuItem_SetDclForEnable(item, pDclForEnable);
            MenuItem_SetDclForCheck(item, pDclForCheck);
            MenuItem_SetMacroId(item, pMacroId);
        }
        Database_ReadMenuMacro(p, cuiObject.MenuMacroID, pMenuGroupName, item);
        if (pParent != null)
        {
            MenuItem_SetParentItem(item, (IZcadClassicMenuItem*)pParent);
            ItemVectorPushBack((std.ItemVector*)((nint)pParent + 24 * PtrScale), (IZcadClassicMenuItem**)&item);
        }
        return item;
    }

    /// <summary>Reads one image item of an image menu into a new child of pChildMenuItem.</summary>
    internal unsafe static void Database_ReadImageMenuItem(ZcadCuixInterOpDatabase* p, ImageMenuItem imageMenuItem, char* pMenuGroupName, ZcadClassicMenuItemInterOp* pChildMenuItem)
    {
        Database_NewMenuItem(p, eClassicUiType.ImageMenuItem, imageMenuItem, pMenuGroupName, pChildMenuItem);
    }

    /// <summary>Fills an item from the macro it runs: the command string and the help text.</summary>
    internal unsafe static void Database_ReadMacro(ZcadCuixInterOpDatabase* p, Macro macro, ZcadClassicMenuItemInterOp* pChildMenuItem)
    {
        fixed (char* pCommand = macro.Command, pHelpText = macro.HelpString)
        {
            MenuItem_SetCommand(pChildMenuItem, pCommand);
            MenuItem_SetHelpText(pChildMenuItem, pHelpText);
        }
    }

    /// <summary>The child at index; the caller keeps index below MenuItem_GetChildCount.</summary>
    internal unsafe static IZcadClassicMenuItem* MenuItem_GetChild(ZcadClassicMenuItemInterOp* p, int index)
    {
        return (*(IZcadClassicMenuItem***)((nint)p + 24 * PtrScale))[index];
    }

    /// <summary>Tears an item down: releases its children, empties both vectors and frees its strings.</summary>
    internal unsafe static void MenuItemDestruct(ZcadClassicMenuItemInterOp* p)
    {
        int childCount = MenuItem_GetChildCount(p);
        for (int index = 0; index < childCount; index++)
        {
            Database_ReleaseMenuItem(null, (IZcadClassicInterOpMenuItem*)MenuItem_GetChild(p, index));
        }
        ItemVectorTidy((std.ItemVector*)((nint)p + 24 * PtrScale));
        StringVectorTidy((std.StringVector*)((nint)p + 52 * PtrScale));
        foreach (int offset in MenuItemStrings)
        {
            char** field = (char**)((nint)p + offset * PtrScale);
            if (*field != null)
            {
                free(*field);
                *field = null;
            }
        }
    }

    internal unsafe static void StringVectorGrow(std.StringVector* p, uint count)
    {
        VectorGrow(p, count);
    }

    internal unsafe static void ItemVectorGrow(std.ItemVector* p, uint count)
    {
        VectorGrow(p, count);
    }

    /// <summary>
    /// Grows a vector of pointers (first, last, end) so that count more fit: the capacity grows by
    /// half, or to what is needed if that is more, and the elements move to the new storage.
    /// </summary>
    private unsafe static void VectorGrow(void* p, uint count)
    {
        void** first = *(void***)p;
        uint size = (uint)(*(void***)((nint)p + 4 * PtrScale) - first);
        uint capacity = (uint)(*(void***)((nint)p + 8 * PtrScale) - first);
        uint newCapacity = Math.Max(capacity + capacity / 2, size + count);
        void** storage = (void**)@new(newCapacity * (uint)sizeof(void*));
        memmove(storage, first, size * (uint)sizeof(void*));
        if (first != null)
        {
            ContainerOrphanAll((std._Container_base0*)p);
            delete(first);
        }
        *(void***)p = storage;
        *(void***)((nint)p + 4 * PtrScale) = storage + size;
        *(void***)((nint)p + 8 * PtrScale) = storage + newCapacity;
    }
}
