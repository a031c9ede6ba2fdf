// Stand-in for the setup's deployment tool, started by the installer window's Deploy link: it
// copies the whole setup beside it, payload included, into a folder that the user chooses, from
// which other machines can run the setup.
using System;
using System.IO;
using System.Windows.Forms;

namespace Deployment
{
    internal static class Program
    {
        [STAThread]
        private static int Main()
        {
            string source = AppDomain.CurrentDomain.BaseDirectory;
            using (FolderBrowserDialog dlg = new FolderBrowserDialog())
            {
                if (dlg.ShowDialog() != DialogResult.OK)
                {
                    return 1;
                }
                foreach (string file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
                {
                    string target = Path.Combine(dlg.SelectedPath, file.Substring(source.Length));
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    File.Copy(file, target, true);
                }
                MessageBox.Show(dlg.SelectedPath, "Deployment");
            }
            return 0;
        }
    }
}
