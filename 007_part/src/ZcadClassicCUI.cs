namespace ZcadClassicCUI
{
    internal enum eClassicUiOrient
    {
        Unknown,
        Top,
        Bottom,
        Left,
        Right,
        Floating
    }

    internal enum eClassicUiControl
    {
        None,
        LineTypeControl,
        LineWeightControl,
        PlotStyleControl,
        LayerControl,
        OPTColorControl,
        TxtStyleControl,
        DimStyleControl,
        TblStyleControl,
        MldStyleControl,
        ViewControl,
        NamedViewControl,
        ViewportScaleControl,
        RefblknameControl,
        UndoSkinnyButtonControl,
        RedoSkinnyButtonControl,
        UCSControl
    }

    /// <summary>What a menu item stands for in the classic UI.</summary>
    internal enum eClassicUiType
    {
        Menu,
        MenuItem,
        Separator,
        ImageMenu,
        ImageMenuItem,
        Toolbar,
        ToolbarButton,
        ToolbarControl
    }

    /// <summary>Stored in a menu item as the UI gives it; the module reads no value of its own.</summary>
    internal enum eClassicUiContext
    {
    }

    /// <summary>Stored in a menu item as the UI gives it; the module reads no value of its own.</summary>
    internal enum eProgramItem
    {
    }

    /// <summary>
    /// A menu, toolbar or item as the classic UI sees it. Its one implementation is
    /// ZcadClassicMenuItemInterOp, so each member runs the module's MenuItem_ function for it.
    /// </summary>
    internal unsafe struct IZcadClassicMenuItem
    {
        private ZcadClassicMenuItemInterOp* This
        {
            get { fixed (IZcadClassicMenuItem* p = &this) return (ZcadClassicMenuItemInterOp*)p; }
        }

        public new eClassicUiType GetType() => Module1.MenuItem_GetType(This);

        public char* GetDisplayName() => Module1.MenuItem_GetDisplayName(This);

        public char* GetCommand() => Module1.MenuItem_GetCommand(This);

        public char* GetDclForEnable() => Module1.MenuItem_GetDclForEnable(This);

        public char* GetDclForCheck() => Module1.MenuItem_GetDclForCheck(This);

        public eClassicUiOrient GetOrient() => Module1.MenuItem_GetOrient(This);

        public eClassicUiControl GetControlType() => Module1.MenuItem_GetControlType(This);

        public int GetChildCount() => Module1.MenuItem_GetChildCount(This);

        public IZcadClassicMenuItem* GetChild(int index) => Module1.MenuItem_GetChild(This, index);
    }

    /// <summary>A menu item as the database that made it releases it.</summary>
    internal struct IZcadClassicInterOpMenuItem
    {
    }

    /// <summary>
    /// The module's menu item, in native memory. Its fields sit at the 4-byte slots of the x86
    /// layout (4 Puid ... 176 ItemCreateFromExternal, 180 bytes); a slot is pointer-wide, so every
    /// offset is scaled by Module1.PtrScale. Slot 0 belongs to the interface, whose members dispatch
    /// statically here, so it stays empty; the same holds for the two structs below.
    /// </summary>
    internal struct ZcadClassicMenuItemInterOp
    {
    }

    /// <summary>The module's database object: +4 a GCHandle (int) to a ZcUd.Database; 8 bytes.</summary>
    internal struct ZcadCuixInterOpDatabase
    {
    }

    /// <summary>
    /// The module's manager, 24 bytes: +4 a GCHandle (int) to a ZwCui.Manager,
    /// +8 (pointer-wide slot) the main database, +12 an int that Reset clears.
    /// </summary>
    internal struct ZcadCuiManager
    {
    }

    /// <summary>Holds a ZcUd.Database: a GCHandle stored as an int.</summary>
    internal struct DatabaseRoot
    {
    }

    /// <summary>Holds a ZwCui.Manager: a GCHandle stored as an int.</summary>
    internal struct ManagerRoot
    {
    }

    /// <summary>Holds an HwndSource: a GCHandle stored as an int.</summary>
    internal struct HwndSourceRoot
    {
    }

    /// <summary>Holds a ZwCui.CuiLauncher: a GCHandle stored as an int.</summary>
    internal struct LauncherRoot
    {
    }

    /// <summary>An iterator over UI style items: the current item pointer.</summary>
    internal struct StyleItemIterator
    {
    }
}
