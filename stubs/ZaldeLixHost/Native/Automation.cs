// Stand-in for the CAD program's automation object (not rebuilt here): the application, its
// preferences and their files in one object, with the printer configuration and plot style
// folders (folders of the program, settable). The program hands it out through ZaldelixGetIDispatch.
using System;
using System.IO;

namespace ZaldeLix.Host
{
    /// <summary>The folders start as "Plotters" and "Plot Styles" beside the program.</summary>
    public sealed class ZcadApplicationObject : ZALDELIX.ZcadApplication, ZALDELIX.ZcadPreferences, ZALDELIX.ZcadPreferencesFiles
    {
        public static readonly ZcadApplicationObject Instance = new ZcadApplicationObject();

        public ZALDELIX.ZcadPreferences Preferences => this;
        public ZALDELIX.ZcadPreferencesFiles Files => this;
        public string PrinterConfigPath { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plotters");
        public string PrinterStyleSheetPath { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plot Styles");
    }
}
