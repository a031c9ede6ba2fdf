// Stand-in for the CAD's customization manager (ZwCui) and its ribbon (ZwRibbonBase), state kept in fields.
using System;
using System.Collections.Generic;
using System.IO;
using ZcUd;
using ZwRibbonBase;

namespace ZwRibbonBase
{
    /// <summary>The context a ribbon tab is shown for.</summary>
    public enum RibbonContextTab
    {
        None,
        Solid,
        Surface,
        Mesh,
        Document,
        Cell
    }
}

namespace ZwCui
{
    public enum eCuixSave
    {
        Ok,
        AlreadyExists,
        WriteFailed,
        InvalidInput,
        NotLoaded
    }

    /// <summary>Starts the ribbon's window; the module only holds one.</summary>
    public class CuiLauncher
    {
    }

    /// <summary>The customization files that are loaded.</summary>
    public class NamedDatabaseSet
    {
        internal readonly List<Database> Databases = new List<Database>();

        /// <summary>Writes every loaded database back to its file.</summary>
        public void saveToCuix()
        {
            foreach (Database database in Databases)
                database.Write(database.CuixFilePathName);
        }
    }

    public class Manager
    {
        /// <summary>A ribbon tab of a loaded menu group; its handle is its place in the list, from 1.</summary>
        private sealed class Tab
        {
            internal string Name;
            internal RibbonContextTab Context;
            internal bool Shown;
            internal List<string> VisibilityStates;
            internal int CurrentVisibilityState;
        }

        private readonly NamedDatabaseSet databases = new NamedDatabaseSet();
        private readonly List<Tab> tabs = new List<Tab>();
        private string captionHead;
        private string childTitle;
        private string languageShortName;
        private string programPath;
        private int mainframeSizeState;
        private string ribbonState = "normal";
        private bool ribbonCloseButtonEnabled;

        /// <summary>The main customization file, once one is loaded.</summary>
        public Database MainDatabase { get; private set; }

        public bool IsLoaded => MainDatabase != null;

        public string CurrentWorkSpace { get; set; }

        public int CurrentTab { get; set; }

        public NamedDatabaseSet InternalNamedDatabaseSet => databases;

        /// <summary>Reads a customization file and makes it the main one, its default workspace current.</summary>
        public FilerStatus loadCuix(string fileName)
        {
            var database = new Database();
            FilerStatus status = database.Read(fileName);
            if (status != FilerStatus.Ok)
                return status;
            MainDatabase = database;
            databases.Databases.Clear();
            databases.Databases.Add(database);
            CurrentWorkSpace = database.DefaultWorkspaceName;
            refreshRibbonUI();
            return FilerStatus.Ok;
        }

        /// <summary>Writes the database of the named menu group to a file.</summary>
        public eCuixSave saveToCuix(string fileName, string menuGroupName, bool overwriteIfExist)
        {
            if (!IsLoaded)
                return eCuixSave.NotLoaded;
            Database database = getDatabaseByName(menuGroupName);
            if (database == null)
                return eCuixSave.InvalidInput;
            if (File.Exists(fileName) && !overwriteIfExist)
                return eCuixSave.AlreadyExists;
            try
            {
                database.Write(fileName);
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException || e is NotSupportedException)
            {
                return eCuixSave.WriteFailed;
            }
            return eCuixSave.Ok;
        }

        public List<string> getMenuGroupNames() => Collect("MenuGroup", "Name");

        public List<string> getAcceleratorList() => Collect("Accelerator", "Keys");

        public List<string> getLispFilesList() => Collect("LispFile", "Name");

        /// <summary>The given values of the elements of one kind, in every loaded menu group.</summary>
        private List<string> Collect(string kind, string key)
        {
            var list = new List<string>();
            foreach (Database database in databases.Databases)
            {
                foreach (CuiObject menuGroup in database.MenuGroups)
                {
                    if (kind == "MenuGroup")
                        list.Add(menuGroup.Value(key));
                    foreach (CuiObject item in menuGroup.Items)
                    {
                        if (item.Name == kind)
                            list.Add(item.Value(key));
                    }
                }
            }
            return list;
        }

        public Database getDatabaseByName(string menuGroupName) =>
            databases.Databases.Find(database => database.GetMenuGroupByName(menuGroupName) != null);

        public bool isSameMenuGroupNameWithMainDb(string menuGroupName) =>
            IsLoaded && MainDatabase.GetMenuGroupByName(menuGroupName) != null;

        /// <summary>Rebuilds the ribbon's tabs from the loaded menu groups; the first one becomes current.</summary>
        public void refreshRibbonUI()
        {
            tabs.Clear();
            foreach (Database database in databases.Databases)
            {
                foreach (CuiObject menuGroup in database.MenuGroups)
                {
                    foreach (CuiObject item in menuGroup.Items)
                    {
                        if (item.Name != "RibbonTab")
                            continue;
                        RibbonContextTab context;
                        Enum.TryParse(item.Value("Context"), out context);
                        tabs.Add(new Tab { Name = item.NameRef, Context = context, Shown = context == RibbonContextTab.None });
                    }
                }
            }
            CurrentTab = tabs.Count > 0 ? 1 : 0;
        }

        public int getTabHandle(string tabDisplayName) =>
            tabs.FindIndex(tab => string.Equals(tab.Name, tabDisplayName, StringComparison.OrdinalIgnoreCase)) + 1;

        public int getTabHandle(RibbonContextTab context) => tabs.FindIndex(tab => tab.Context == context) + 1;

        public bool hasTabHandle(int tabHandle) => tabHandle > 0 && tabHandle <= tabs.Count;

        /// <summary>Shows or hides a tab; a context tab is shown only while something is picked for it.</summary>
        public void modifyTabStatus(int tabHandle, bool show) => modifyTabStatus(tabHandle, show, 0, 0);

        public void modifyTabStatus(int tabHandle, bool show, int numbOfEntsInPickfirst) =>
            modifyTabStatus(tabHandle, show, numbOfEntsInPickfirst, 0);

        public void modifyTabStatus(int tabHandle, bool show, int numbOfEntsInPickfirst, int numbOfTableCellSelected)
        {
            if (!hasTabHandle(tabHandle))
                return;
            Tab tab = tabs[tabHandle - 1];
            tab.Shown = show && (tab.Context == RibbonContextTab.None || numbOfEntsInPickfirst > 0 || numbOfTableCellSelected > 0);
        }

        public void hideRibbonContextTab()
        {
            foreach (Tab tab in tabs)
            {
                if (tab.Context != RibbonContextTab.None)
                    tab.Shown = false;
            }
        }

        public void updateBEditorVisibilityPanel(int tabHandle, bool hasVisibilityParameter, int currentStateIndex, List<string> states)
        {
            if (!hasTabHandle(tabHandle))
                return;
            tabs[tabHandle - 1].VisibilityStates = hasVisibilityParameter ? states : new List<string>();
            tabs[tabHandle - 1].CurrentVisibilityState = currentStateIndex;
        }

        public void hideRibbonMenu(bool closeButtonEnabled)
        {
            ribbonState = "hidden";
            ribbonCloseButtonEnabled = closeButtonEnabled;
        }

        public void minimizeRibbonMenu() => ribbonState = "minimized";

        public void restoreRibbonMenu() => ribbonState = "normal";

        public void MainframeSizeStateChanged(int newState) => mainframeSizeState = newState;

        /// <summary>The stand-in ribbon has no edit box that could keep the focus.</summary>
        public bool CheckCanLostFocus() => true;

        public void setCaptionHead(string caption) => captionHead = caption;

        public string getCaptionHead() => captionHead;

        public void setChildTitle(string title) => childTitle = title;

        public void setLanguageShortName(string name) => languageShortName = name;

        public void setZcadProgramPath(string path) => programPath = path;

        /// <summary>Reads a customization file of another program and writes it as one of these.</summary>
        public static FilerStatus convertAcadCuix(string sourceFile, string targetFile)
        {
            var database = new Database();
            FilerStatus status = database.Read(sourceFile);
            if (status != FilerStatus.Ok)
                return status;
            try
            {
                database.Write(targetFile);
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
            {
                return FilerStatus.OtherFileError;
            }
            return FilerStatus.Ok;
        }

        public static bool isSameWorkspaceName(string name1, string name2) =>
            string.Equals(name1, name2, StringComparison.OrdinalIgnoreCase);
    }
}
