// Stand-in for the native setup host that shows the WpfUI installer window: it finds which
// components the payload holds and which are installed, joins the engine's reports to the window,
// shows it and returns its exit code.
using System;
using System.IO;
using Microsoft.Win32;
using WpfUI;
using WpfUIMgdWrapper;

namespace WpfUISetup
{
    internal static class Program
    {
        /// <summary>WpfUISetup [location]: the location is used unless ZALDELIX is installed already.</summary>
        [STAThread]
        private static int Main(string[] args)
        {
            string installedAt = InstalledLocation("ZALDELIX");
            string location = installedAt ?? (args.Length > 0 ? args[0] : Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "EvnoTec", "ZALDELIX"));

            InstallUI window = new InstallUI();
            CWpfUIMgdWprCppWrapper engine = window.MgdWprObj;
            engine.DescriptionUpdated += window._UpdateDescription;
            engine.ProgressUpdated += window._UpdateProgress;
            engine.StateUpdated += window._UpdateState;
            engine.Finished += window._Finished;

            // The setup carries one language, so an installed ZALDELIX is of the same language.
            window._Initialize(typeof(Program).Assembly.GetName().Version.ToString(), location,
                DateTime.Now.Year.ToString(),
                HasPayload("NLM"), InstalledLocation("NLM") != null,
                HasPayload("ZALDELIX"), installedAt != null, installedAt != null);
            window.ShowDialog();
            return window._GetAppExitCode();
        }

        private static bool HasPayload(string component)
        {
            return Directory.Exists(Path.Combine(CWpfUIMgdWprCppWrapper.PayloadFolder, component));
        }

        /// <summary>Where the engine recorded the component at its install, or null.</summary>
        private static string InstalledLocation(string component)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(CWpfUIMgdWprCppWrapper.RegistryRoot + component))
            {
                return key == null ? null : key.GetValue("InstallLocation") as string;
            }
        }
    }
}
