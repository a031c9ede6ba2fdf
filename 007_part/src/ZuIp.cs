/*
 * Declares the result codes and two field-less dispatch structs through which the classic UI
 * reaches the customization manager and its databases. Each struct's This property treats the
 * struct's own address as a pointer to the matching implementation. Every member passes that
 * pointer and its arguments unchanged to a Module1 Manager_ or Database_ function and returns that
 * function's result. The manager hands out databases and has ReleaseDatabase to take them back. A
 * database likewise hands out menu items through GetMenus and GetToolbars and takes them back with
 * ReleaseMenuItem.
 */
using ZcadClassicCUI;

namespace ZuIp
{
    /// <summary>
    /// Result of SaveToCuix; Ok is the first member, so it has the value 0.
    /// </summary>
    internal enum eCuixSave
    {
        Ok,
        AlreadyExists,
        WriteFailed,
        InvalidInput,
        NotLoaded,
        UnknownError
    }

    /// <summary>
    /// Result of LoadCuix; Ok again has the value 0, and the failure codes follow in declared
    /// order.
    /// </summary>
    internal enum FilerStatus
    {
        Ok,
        FileNotFound,
        OtherFileError,
        MissingSignature,
        MissingSection,
        SectionIsEmpty,
        ElementNotFound,
        InvalidReplacement,
        DuplicateID,
        DuplicateName,
        InvalidSyntaxTrait,
        UnsupportedVersion,
        UndefinedError,
        GeneralError
    }

    internal enum eRibbonContextTab
    {
        None,
        Solid,
        Surface,
        Mesh,
        Document,
        Cell
    }

    /// <summary>
    /// The customization manager that the classic UI gets from zuipGetCuiManager. Its one
    /// implementation is ZcadCuiManager, so each member runs the module's Manager_ function for it.
    /// </summary>
    internal unsafe struct IZcadCuiManager
    {
        /// <summary>
        /// The pointer is taken inside fixed but returned out of it, so it is right only while the
        /// struct is used in place through a pointer; a copied value would give the copy's address.
        /// </summary>
        private ZcadCuiManager* This
        {
            get { fixed (IZcadCuiManager* p = &this) return (ZcadCuiManager*)p; }
        }

        public FilerStatus LoadCuix(char* pCuixFile) => Module1.Manager_LoadCuix(This, pCuixFile);

        public IZcadCuixInterOpDatabase* GetMainDatabase() => Module1.Manager_GetMainDatabase(This);

        public void ReleaseDatabase(IZcadCuixInterOpDatabase* pDatabase) => Module1.Manager_ReleaseDatabase(This, pDatabase);

        public int IsLoaded() => Module1.Manager_IsLoaded(This);

        /// <summary>
        /// The names land in the caller's array of nBufSize pointers; the int result comes straight
        /// from the module unchanged.
        /// </summary>
        public int GetMenuGroupNames(char** pNameBuf, uint nBufSize) => Module1.Manager_GetMenuGroupNames(This, pNameBuf, nBufSize);

        public int GetCurrentWorkspace(char* pBuf, int bufLen) => Module1.Manager_GetCurrentWorkspace(This, pBuf, bufLen);

        public eCuixSave SaveToCuix(char* pCuixFile, char* pName, int bOverwriteIfExist) =>
            Module1.Manager_SaveToCuix(This, pCuixFile, pName, bOverwriteIfExist);
    }

    /// <summary>
    /// A customization database as the classic UI reads it. Its one implementation is
    /// ZcadCuixInterOpDatabase, so each member runs the module's Database_ function for it.
    /// </summary>
    internal unsafe struct IZcadCuixInterOpDatabase
    {
        private ZcadCuixInterOpDatabase* This
        {
            // Same reinterpretation as in the manager: the struct's address is read as the
            // database implementation's address.
            get { fixed (IZcadCuixInterOpDatabase* p = &this) return (ZcadCuixInterOpDatabase*)p; }
        }

        public uint GetCuixFilePath(char* buf) => Module1.Database_GetCuixFilePath(This, buf);

        public uint GetDefaultWorkspaceName(char* buf) => Module1.Database_GetDefaultWorkspaceName(This, buf);

        public uint GetWorkspaceNames(char* pWorkspace, char** pNameBuf, uint nBufSize) =>
            Module1.Database_GetWorkspaceNames(This, pWorkspace, pNameBuf, nBufSize);

        public int HasWorkspace(char* pWorkspace, int bVisibleOnly) => Module1.Database_HasWorkspace(This, pWorkspace, bVisibleOnly);

        public int IsMenubarVisible(char* pWorkspace) => Module1.Database_IsMenubarVisible(This, pWorkspace);

        public int IsNavigationBarVisible(char* pWorkspace) => Module1.Database_IsNavigationBarVisible(This, pWorkspace);

        public int IsRibbonMenuBarVisible(char* pWorkspace) => Module1.Database_IsRibbonMenuBarVisible(This, pWorkspace);

        public uint GetMenus(char* pMenuGroupName, IZcadClassicMenuItem** ppItems, uint nSize) =>
            Module1.Database_GetMenus(This, pMenuGroupName, ppItems, nSize);

        public uint GetToolbars(char* pMenuGroupName, IZcadClassicMenuItem** ppItems, uint nSize) =>
            Module1.Database_GetToolbars(This, pMenuGroupName, ppItems, nSize);

        /// <summary>
        /// Same address, retyped, because the module's release function takes the interop item type
        /// rather than the classic item type.
        /// </summary>
        public void ReleaseMenuItem(IZcadClassicMenuItem* pItem) =>
            Module1.Database_ReleaseMenuItem(This, (IZcadClassicInterOpMenuItem*)pItem);
    }
}
