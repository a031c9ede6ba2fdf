// Stand-in for the CAD program's automation type library interop (ZALDELIX, not shipped here): only
// the interfaces and members the parts name; the program's automation object implements them.
namespace ZALDELIX
{
    public interface ZcadApplication
    {
        ZcadPreferences Preferences { get; }
    }

    public interface ZcadPreferences
    {
        ZcadPreferencesFiles Files { get; }
    }

    public interface ZcadPreferencesFiles
    {
        /// <summary>The folder of the plot style tables (.ctb/.stb).</summary>
        string PrinterStyleSheetPath { get; set; }
        /// <summary>The folder of the plot configurations (.pc5).</summary>
        string PrinterConfigPath { get; set; }
    }
}
