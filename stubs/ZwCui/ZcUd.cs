// Stand-in for the CAD's customization database (ZcUd): a CUIX, read from a plain customization file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace ZcUd
{
    /// <summary>How reading a customization file ended.</summary>
    public enum FilerStatus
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
        UndefinedError
    }

    /// <summary>
    /// An element of the customization: its kind (Name, such as "PopMenu"), its values in file order
    /// and the elements it holds.
    /// </summary>
    public class CuiObject
    {
        internal readonly List<KeyValuePair<string, string>> Values = new List<KeyValuePair<string, string>>();
        internal readonly List<CuiObject> Items = new List<CuiObject>();

        public string Name { get; internal set; }

        /// <summary>The name shown for the element; it may start with enable and check expressions.</summary>
        public string NameRef => Value("NameRef");

        /// <summary>The id of the macro the element runs.</summary>
        public string MenuMacroID => Value("MenuMacroID");

        internal string Value(string key)
        {
            foreach (KeyValuePair<string, string> pair in Values)
            {
                if (pair.Key == key)
                    return pair.Value;
            }
            return null;
        }

        internal bool Flag(string key) => Value(key) == "yes";

        internal CuiObjectContainer Select(Predicate<CuiObject> match) => new CuiObjectContainer(Items.FindAll(match));

        internal static CuiObject Create(string name)
        {
            CuiObject item;
            switch (name)
            {
            case "MenuGroup": item = new MenuGroup(); break;
            case "MacroGroup": item = new MacroGroup(); break;
            case "MenuMacro": item = new MenuMacro(); break;
            case "PopMenu": item = new PopMenu(); break;
            case "ImageMenu": item = new ImageMenu(); break;
            case "ImageMenuItem": item = new ImageMenuItem(); break;
            case "Toolbar": item = new Toolbar(); break;
            case "ToolbarControl": item = new ToolbarControl(); break;
            case "WorkspaceRoot": item = new WorkspaceRoot(); break;
            case "Workspace": item = new Workspace(); break;
            default: item = new CuiObject(); break;
            }
            item.Name = name;
            return item;
        }
    }

    /// <summary>A list of elements, in file order.</summary>
    public class CuiObjectContainer : CuiObject
    {
        internal CuiObjectContainer(List<CuiObject> items)
        {
            Items.AddRange(items);
        }

        public int ChildCount => Items.Count;

        public CuiObject this[int index] => Items[index];
    }

    public class MenuGroup : CuiObject
    {
        public CuiObjectContainer MacroGroups => Select(o => o is MacroGroup);

        /// <summary>The pull-down and image menus, in file order.</summary>
        public CuiObjectContainer Menus => Select(o => o is PopMenu || o is ImageMenu);

        public CuiObjectContainer Toolbars => Select(o => o is Toolbar);
    }

    public class MacroGroup : CuiObject
    {
        public CuiObjectContainer MenuMacros => Select(o => o is MenuMacro);
    }

    public class MenuMacro : CuiObject
    {
        public string UID => Value("UID");

        public Macro Macro => new Macro(this);
    }

    /// <summary>What a menu macro runs: its command string and help text.</summary>
    public class Macro
    {
        private readonly CuiObject menuMacro;

        internal Macro(CuiObject menuMacro)
        {
            this.menuMacro = menuMacro;
        }

        public string Command => menuMacro.Value("Command");

        public string HelpString => menuMacro.Value("HelpString");
    }

    /// <summary>A pull-down menu: items, separators and submenus.</summary>
    public class PopMenu : CuiObject
    {
        public CuiObjectContainer PopMenuItems => Select(o => true);
    }

    /// <summary>An image (tile) menu; besides its image items it may hold other elements.</summary>
    public class ImageMenu : CuiObject
    {
        public CuiObjectContainer ImageMenuItems => Select(o => true);
    }

    public class ImageMenuItem : CuiObject
    {
    }

    public class Toolbar : CuiObject
    {
        /// <summary>"top", "bottom", "left", "right" or "floating".</summary>
        public string ToolbarOrient => Value("ToolbarOrient");

        public CuiObjectContainer ToolbarItems => Select(o => true);
    }

    public class ToolbarControl : CuiObject
    {
        public string ControlType => Value("ControlType");
    }

    public class WorkspaceRoot : CuiObject
    {
        public CuiObjectContainer Workspaces => Select(o => o is Workspace);
    }

    public class Workspace : CuiObject
    {
        /// <summary>Null for a workspace that has no name.</summary>
        public Name WorkspaceName => Value("Name") == null ? null : new Name(Value("Name"));
    }

    public class Name
    {
        internal Name(string text)
        {
            AbcText = text;
        }

        public string AbcText { get; }
    }

    /// <summary>
    /// One customization file. The file holds a signature line, then one element a line: its kind,
    /// a space and Key=Value pairs joined by '|'; an element holds the lines indented below it.
    /// Blank lines and lines starting with '#' are skipped.
    /// </summary>
    public class Database
    {
        internal const string Signature = "CUSTOMIZATION 1";

        private readonly CuiObject root = new CuiObject();

        /// <summary>The full path of the file the database was read from.</summary>
        public string CuixFilePathName { get; private set; }

        /// <summary>The working copy of the file, made in the temporary folder when it was read.</summary>
        public string CuixTempPath { get; private set; }

        public WorkspaceRoot WorkspaceRoot => (WorkspaceRoot)root.Items.Find(o => o is WorkspaceRoot);

        public string DefaultWorkspaceName => WorkspaceRoot?.Value("Default");

        internal List<CuiObject> MenuGroups => root.Items.FindAll(o => o is MenuGroup);

        public MenuGroup GetMenuGroupByName(string name) =>
            (MenuGroup)MenuGroups.Find(o => string.Equals(o.Value("Name"), name, StringComparison.OrdinalIgnoreCase));

        public bool hasWorkSpace(string name, bool visibleOnly)
        {
            Workspace workspace = FindWorkspace(name);
            return workspace != null && (!visibleOnly || !workspace.Flag("Hidden"));
        }

        public bool isMenubarVisible(string name) => FindWorkspace(name)?.Flag("MenuBar") == true;

        public bool isNavigationBarVisible(string name) => FindWorkspace(name)?.Flag("NavigationBar") == true;

        public bool isRibbonMenuBarVisible(string name) => FindWorkspace(name)?.Flag("Ribbon") == true;

        private Workspace FindWorkspace(string name)
        {
            CuiObjectContainer workspaces = WorkspaceRoot?.Workspaces;
            for (int index = 0; workspaces != null && index < workspaces.ChildCount; index++)
            {
                Workspace workspace = (Workspace)workspaces[index];
                if (workspace.WorkspaceName != null && ZwCui.Manager.isSameWorkspaceName(workspace.WorkspaceName.AbcText, name))
                    return workspace;
            }
            return null;
        }

        internal FilerStatus Read(string fileName)
        {
            if (!File.Exists(fileName))
                return FilerStatus.FileNotFound;
            string[] lines;
            string tempPath = Path.Combine(Path.GetTempPath(), "ZwCui", Path.GetFileName(fileName));
            try
            {
                lines = File.ReadAllLines(fileName);
                Directory.CreateDirectory(Path.GetDirectoryName(tempPath));
                File.Copy(fileName, tempPath, true);
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
            {
                return FilerStatus.OtherFileError;
            }
            // The elements still open, each with its indent; the root holds the top-level ones.
            var open = new List<KeyValuePair<int, CuiObject>> { new KeyValuePair<int, CuiObject>(-1, root) };
            bool signed = false;
            foreach (string line in lines)
            {
                string text = line.Trim();
                if (text.Length == 0 || text[0] == '#')
                    continue;
                if (!signed)
                {
                    if (text != Signature)
                        return FilerStatus.MissingSignature;
                    signed = true;
                    continue;
                }
                int indent = line.Length - line.TrimStart().Length;
                while (open[open.Count - 1].Key >= indent)
                    open.RemoveAt(open.Count - 1);
                int space = text.IndexOf(' ');
                CuiObject item = CuiObject.Create(space < 0 ? text : text.Substring(0, space));
                if (space > 0)
                {
                    foreach (string pair in text.Substring(space + 1).Split('|'))
                    {
                        int equals = pair.IndexOf('=');
                        if (equals <= 0)
                            return FilerStatus.InvalidSyntaxTrait;
                        item.Values.Add(new KeyValuePair<string, string>(pair.Substring(0, equals), pair.Substring(equals + 1)));
                    }
                }
                open[open.Count - 1].Value.Items.Add(item);
                open.Add(new KeyValuePair<int, CuiObject>(indent, item));
            }
            if (!signed)
                return FilerStatus.MissingSignature;
            CuixFilePathName = Path.GetFullPath(fileName);
            CuixTempPath = tempPath;
            return FilerStatus.Ok;
        }

        internal void Write(string fileName)
        {
            var text = new StringBuilder(Signature + Environment.NewLine);
            WriteItems(text, root, "");
            File.WriteAllText(fileName, text.ToString());
        }

        private static void WriteItems(StringBuilder text, CuiObject parent, string indent)
        {
            foreach (CuiObject item in parent.Items)
            {
                text.Append(indent).Append(item.Name);
                for (int index = 0; index < item.Values.Count; index++)
                    text.Append(index == 0 ? " " : "|").Append(item.Values[index].Key).Append('=').Append(item.Values[index].Value);
                text.AppendLine();
                WriteItems(text, item, indent + " ");
            }
        }
    }
}
