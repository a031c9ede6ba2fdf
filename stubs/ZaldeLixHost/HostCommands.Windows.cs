// Stand-in for the CAD program (not rebuilt here): the windows' commands a CAD has itself. The
// mouse on its windows is played by typed lines: a right click in the drawing area (CONTEXTMENU)
// and a press on a status bar item (STATUSBARCLICK name [LEFT|RIGHT|MIDDLE] [DOUBLE]).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace ZaldeLix.Host
{
    internal static partial class HostCommands
    {
        static partial void AddWindowsCommands(Dictionary<string, Action<string[]>> table)
        {
            table["CONTEXTMENU"] = args => Native.ShowDefaultContextMenu();
            table["STATUSBARCLICK"] = args =>
            {
                string name = args.Length > 0 ? args[0] : CommandLine.Prompt("Status bar item: ");
                if (string.IsNullOrEmpty(name))
                    return;
                MouseButtons button = args.Contains("RIGHT", StringComparer.OrdinalIgnoreCase) ? MouseButtons.Right
                    : args.Contains("MIDDLE", StringComparer.OrdinalIgnoreCase) ? MouseButtons.Middle : MouseButtons.Left;
                Native.ClickStatusBarItem(name, button, args.Contains("DOUBLE", StringComparer.OrdinalIgnoreCase));
            };
            table["WSSAVE"] = args => Native.SavePaletteSets();
        }
    }
}
