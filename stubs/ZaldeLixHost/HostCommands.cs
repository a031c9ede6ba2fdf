// Stand-in for the CAD program (not rebuilt here): the commands a CAD has itself. The render
// module and the classic UI add theirs through the partial methods below, each in a file of its own.
using System;
using System.Collections.Generic;

namespace ZaldeLix.Host
{
    internal static partial class HostCommands
    {
        /// <summary>Host commands by upper-case name; each gets the words typed after the name.</summary>
        internal static readonly Dictionary<string, Action<string[]>> Table = Build();

        static partial void AddRenderCommands(Dictionary<string, Action<string[]>> table);
        static partial void AddClassicUiCommands(Dictionary<string, Action<string[]>> table);
        static partial void AddPlotCommands(Dictionary<string, Action<string[]>> table);
        static partial void AddWindowsCommands(Dictionary<string, Action<string[]>> table);

        private static Dictionary<string, Action<string[]>> Build()
        {
            var table = new Dictionary<string, Action<string[]>>(StringComparer.OrdinalIgnoreCase);
            AddCadCommands(table);
            AddRenderCommands(table);
            AddClassicUiCommands(table);
            AddPlotCommands(table);
            AddWindowsCommands(table);
            return table;
        }
    }
}
