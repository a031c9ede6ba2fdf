// Stand-in for the CAD's native classic UI (not rebuilt here): it gets the CUIX helpers' manager through zuipGetCuiManager and shows what the module's interfaces give it.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using ZcadClassicCUI;
using ZuIp;

namespace ZaldeLix.Host
{
    internal static unsafe partial class HostCommands
    {
        static partial void AddClassicUiCommands(Dictionary<string, Action<string[]>> table)
        {
            // The CAD loads the CUIX module at its start; the module's load hook says whether it may be used.
            if (!Module1.zcrxDelegatedLoadEntry())
                return;
            table["CUILOAD"] = LoadClassicUi;
            table["CUISAVE"] = SaveClassicUi;
        }

        /// <summary>
        /// CUILOAD [file]: loads a customization file as the main one, then shows the manager's state,
        /// the workspaces and, for each menu group, its menus and toolbars.
        /// </summary>
        private static void LoadClassicUi(string[] args)
        {
            string file = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Customization file: ");
            if (string.IsNullOrEmpty(file))
                return;
            IZcadCuiManager* manager = Module1.zuipGetCuiManager();
            FilerStatus status;
            fixed (char* pFile = file)
                status = manager->LoadCuix(pFile);
            if (status != FilerStatus.Ok)
            {
                CommandLine.Write("Cannot load \"" + file + "\": " + status + "." + Environment.NewLine);
                return;
            }
            IZcadCuixInterOpDatabase* database = manager->GetMainDatabase();
            var text = new StringBuilder();
            char* buf = stackalloc char[1024];
            database->GetCuixFilePath(buf);
            text.AppendLine("Customization file: " + new string(buf));
            text.AppendLine("Loaded: " + (manager->IsLoaded() != 0 ? "yes" : "no"));
            int groupCount = manager->GetMenuGroupNames(null, 0u);
            char** groupNames = stackalloc char*[groupCount];
            List<string> menuGroups = TakeNames(groupNames, manager->GetMenuGroupNames(groupNames, (uint)groupCount));
            text.AppendLine("Menu groups: " + string.Join(", ", menuGroups));

            int currentSize = manager->GetCurrentWorkspace(null, 0);
            char* pCurrent = stackalloc char[currentSize + 1];
            manager->GetCurrentWorkspace(pCurrent, currentSize);
            database->GetDefaultWorkspaceName(buf);
            text.AppendLine("Workspaces (default " + new string(buf) + ", current " + new string(pCurrent) + "):");
            uint workspaceCount = database->GetWorkspaceNames(null, null, 0u);
            char** workspaceNames = stackalloc char*[(int)workspaceCount];
            foreach (string name in TakeNames(workspaceNames, database->GetWorkspaceNames(null, workspaceNames, workspaceCount)))
            {
                fixed (char* pName = name)
                {
                    text.Append("  " + name);
                    if (database->HasWorkspace(pName, 1) == 0)
                        text.Append(" (hidden)");
                    if (Module1.zuipIsSameWorkspaceName(pName, pCurrent) != 0)
                        text.Append(" (current)");
                    text.AppendLine(": menu bar " + OnOff(database->IsMenubarVisible(pName)) + ", navigation bar "
                        + OnOff(database->IsNavigationBarVisible(pName)) + ", ribbon " + OnOff(database->IsRibbonMenuBarVisible(pName)));
                }
            }
            foreach (string group in menuGroups)
            {
                fixed (char* pGroup = group)
                {
                    text.AppendLine("Menus of " + group + ":");
                    WriteMenus(text, database, pGroup, false);
                    text.AppendLine("Toolbars of " + group + ":");
                    WriteMenus(text, database, pGroup, true);
                }
            }
            manager->ReleaseDatabase(database);
            CommandLine.Write(text.ToString());
        }

        /// <summary>CUISAVE [menugroup [file]]: writes the customization of a loaded menu group to a file.</summary>
        private static void SaveClassicUi(string[] args)
        {
            string group = args.Length > 0 ? args[0] : CommandLine.Prompt("Menu group: ");
            string file = args.Length > 1 ? string.Join(" ", args, 1, args.Length - 1) : CommandLine.Prompt("Save to file: ");
            if (string.IsNullOrEmpty(group) || string.IsNullOrEmpty(file))
                return;
            IZcadCuiManager* manager = Module1.zuipGetCuiManager();
            eCuixSave result;
            fixed (char* pFile = file, pGroup = group)
            {
                result = manager->SaveToCuix(pFile, pGroup, 0);
                if (result == eCuixSave.AlreadyExists
                    && CommandLine.Prompt("\"" + file + "\" exists. Replace it? [Yes/No] <No>: ")?.StartsWith("Y", StringComparison.OrdinalIgnoreCase) == true)
                    result = manager->SaveToCuix(pFile, pGroup, 1);
            }
            CommandLine.Write((result == eCuixSave.Ok ? "Saved " + group + " to \"" + file + "\"." : "Not saved: " + result + ".") + Environment.NewLine);
        }

        /// <summary>Writes the menus or toolbars of a menu group, then releases them.</summary>
        private static void WriteMenus(StringBuilder text, IZcadCuixInterOpDatabase* database, char* pGroup, bool toolbars)
        {
            uint count = toolbars ? database->GetToolbars(pGroup, null, 0u) : database->GetMenus(pGroup, null, 0u);
            IZcadClassicMenuItem** items = stackalloc IZcadClassicMenuItem*[(int)count];
            count = toolbars ? database->GetToolbars(pGroup, items, count) : database->GetMenus(pGroup, items, count);
            for (uint index = 0u; index < count; index++)
            {
                WriteItem(text, items[index], "  ");
                database->ReleaseMenuItem(items[index]);
            }
        }

        /// <summary>Writes one item on a line, then its children indented below it.</summary>
        private static void WriteItem(StringBuilder text, IZcadClassicMenuItem* item, string indent)
        {
            eClassicUiType type = item->GetType();
            text.Append(indent);
            if (type == eClassicUiType.Separator)
                text.Append("----");
            else if (type == eClassicUiType.ToolbarControl)
                text.Append(item->GetControlType() + " (control)");
            else
                text.Append(new string(item->GetDisplayName()));
            if (type == eClassicUiType.Toolbar)
                text.Append(" (" + item->GetOrient() + ")");
            else if (type == eClassicUiType.ImageMenu)
                text.Append(" (image menu)");
            Append(text, "  [", item->GetCommand(), "]");
            Append(text, "  enable ", item->GetDclForEnable(), "");
            Append(text, "  check ", item->GetDclForCheck(), "");
            text.AppendLine();
            for (int index = 0; index < item->GetChildCount(); index++)
                WriteItem(text, item->GetChild(index), indent + "  ");
        }

        private static void Append(StringBuilder text, string before, char* value, string after)
        {
            if (value != null)
                text.Append(before).Append(new string(value)).Append(after);
        }

        private static string OnOff(int visible) => visible != 0 ? "on" : "off";

        /// <summary>Takes the names a count-then-fill call gave; each was allocated for the caller, who frees it.</summary>
        private static List<string> TakeNames(char** names, long count)
        {
            var list = new List<string>();
            for (int index = 0; index < count; index++)
            {
                if (names[index] == null)
                    continue;
                list.Add(new string(names[index]));
                Marshal.FreeHGlobal((IntPtr)names[index]);
            }
            return list;
        }
    }
}
