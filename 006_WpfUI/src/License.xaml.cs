/*
 * Opens a window whose browser control, once its XAML parts load, navigates to License.html in the
 * application's startup directory.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;

namespace WpfUI
{
    /// <summary>
    /// License.xaml 的交互逻辑
    /// </summary>
    public partial class License : Window
    {
        public License()
        {
            InitializeComponent();
            string url = System.Windows.Forms.Application.StartupPath + "\\License.html";
            LicenseBrowser.Navigate(url);
        }
    }
}
