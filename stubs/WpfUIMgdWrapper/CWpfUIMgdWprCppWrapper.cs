// Stand-in for the installer engine behind WpfUI (its managed wrapper, not shipped here): a plain
// string table, a free-space check, the copy of the setup's payload on a thread of its own, and the
// registry value and launch that the window asks for when it closes.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Microsoft.Win32;

namespace WpfUIMgdWrapper
{
    public class CWpfUIMgdWprCppWrapper
    {
        // The components by bit of the product selection and of the results: 1, then 2. Each has a
        // payload folder of that name beside the setup program and a registry key of that name.
        private static readonly string[] s_components = { "ZALDELIX", "NLM" };

        public const string RegistryRoot = @"Software\EvnoTec\";

        private static readonly Dictionary<string, string> s_strings = new Dictionary<string, string>
        {
            { "ZALDELIX", "ZALDELIX" },
            { "NLM", "Network License Manager" },
            { "Cancel", "Cancel" },
            { "Exit", "Exit" },
            { "Install", "Install" },
            { "Deployment", "Deployment" },
            { "Product", "Products to install:" },
            { "InstallLocation", "Install location:" },
            { "LicAccept", "I accept the license agreement" },
            { "ReadLic", "Read the license" },
            { "Change", "Change" },
            { "Company", "Copyright EvnoTec" },
            { "InstallProducts", "Installing the products..." },
            { "Failed", "The installation failed." },
            { "Successfully", "The installation completed successfully." },
            { "LaunchAfterInstall", "Start ZALDELIX now" },
            { "Finish", "Finish" },
            { "SpecialEdition", "" },
            { "UI", "Ribbon" },
            { "ExitAffirm", "Stop the installation and exit?" },
            { "CancelAffirm", "Cancel the installation?" },
            { "InvalidPath", "The install location is not a valid folder." },
            { "DiskSpaceNeeded", "There is not enough free space on the drive of the install location." },
        };

        // The reports of an install, joined to the window by the setup program.
        public event Action<string> DescriptionUpdated;
        public event Action<uint> ProgressUpdated;
        public event Action<uint> StateUpdated;
        public event Action Finished;

        private volatile bool m_bCancel;
        private string m_location;

        public static string PayloadFolder
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Payload"); }
        }

        /// <summary>The text of a key in the setup's language; a key the table lacks answers itself.</summary>
        public string NeedLocalString(string key)
        {
            string text;
            return key != null && s_strings.TryGetValue(key, out text) ? text : key ?? "";
        }

        public bool IsEnoughSpace(int products, string location)
        {
            long needed = 0;
            for (int i = 0; i < s_components.Length; i++)
            {
                if ((products & (1 << i)) != 0)
                {
                    needed += PayloadSize(s_components[i]);
                }
            }
            DriveInfo drive = new DriveInfo(Path.GetPathRoot(Path.GetFullPath(location)));
            return drive.AvailableFreeSpace >= needed;
        }

        /// <summary>
        /// Copies the payload of each chosen component into the location on a thread of its own,
        /// reporting each file, the progress in percent and each component that is fully copied,
        /// then Finished, also after a failure or a cancel.
        /// </summary>
        public void Install(int products, string location)
        {
            m_bCancel = false;
            m_location = location;
            Thread worker = new Thread(() => Run(products, location));
            worker.IsBackground = true;
            worker.Start();
        }

        public void Cancel()
        {
            m_bCancel = true;
        }

        public void Help()
        {
            Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help.html"));
        }

        /// <summary>The workspace the installed program starts with.</summary>
        public void SetRegForWSCURRENT(bool ribbon)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(RegistryRoot + s_components[0]))
            {
                key.SetValue("WSCURRENT", ribbon ? "Ribbon" : "Classic");
            }
        }

        public void LaunchZALDELIX()
        {
            if (m_location != null)
            {
                Open(Path.Combine(m_location, "zaldelix.exe"));
            }
        }

        private void Run(int products, string location)
        {
            long total = 0, done = 0;
            for (int i = 0; i < s_components.Length; i++)
            {
                if ((products & (1 << i)) != 0)
                {
                    total += PayloadSize(s_components[i]);
                }
            }
            Report(ProgressUpdated, 0u);

            for (int i = 0; i < s_components.Length && !m_bCancel; i++)
            {
                if ((products & (1 << i)) == 0)
                {
                    continue;
                }
                string name = s_components[i];
                string source = Path.Combine(PayloadFolder, name);
                try
                {
                    foreach (string file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
                    {
                        if (m_bCancel)
                        {
                            break;
                        }
                        string relative = file.Substring(source.Length).TrimStart(Path.DirectorySeparatorChar);
                        Report(DescriptionUpdated, NeedLocalString(name) + ": " + relative);
                        string target = Path.Combine(location, relative);
                        Directory.CreateDirectory(Path.GetDirectoryName(target));
                        File.Copy(file, target, true);
                        done += new FileInfo(file).Length;
                        Report(ProgressUpdated, (uint)(total == 0 ? 100 : done * 100 / total));
                    }
                    if (!m_bCancel)
                    {
                        using (RegistryKey key = Registry.CurrentUser.CreateSubKey(RegistryRoot + name))
                        {
                            key.SetValue("InstallLocation", location);
                        }
                        Report(StateUpdated, (uint)(1 << i));
                    }
                }
                catch (Exception e)
                {
                    Report(DescriptionUpdated, NeedLocalString(name) + ": " + e.Message);
                }
            }

            Action finished = Finished;
            if (finished != null)
            {
                finished();
            }
        }

        private static long PayloadSize(string component)
        {
            DirectoryInfo dir = new DirectoryInfo(Path.Combine(PayloadFolder, component));
            long size = 0;
            if (dir.Exists)
            {
                foreach (FileInfo file in dir.GetFiles("*", SearchOption.AllDirectories))
                {
                    size += file.Length;
                }
            }
            return size;
        }

        private static void Report<T>(Action<T> report, T value)
        {
            if (report != null)
            {
                report(value);
            }
        }

        private static void Open(string path)
        {
            if (File.Exists(path))
            {
                Process.Start(path);
            }
        }
    }
}
