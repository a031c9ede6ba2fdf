/*
 * Drives an installer window through three states (pre-install, installing and post-install) held
 * in an InstallStep object that also serves as the window's data context. The public underscore
 * methods set up the choices and push description, progress, result bits and completion into the
 * window; the ones that change controls or state run their work on the UI thread through
 * Dispatcher.Invoke. Button handlers check the location, build a product bitmask and pass it to
 * the wrapper object. Result bits gathered by _UpdateState are read again when the window closes,
 * to decide whether to save the interface style and launch ZALDELIX. A shared timer and storyboard
 * rotate slider images, and two converters and a radio button subclass support the XAML.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Effects;
using System.Windows.Shapes;
using System.Windows.Threading;
using System.Windows.Media.Animation;
using System.Windows.Controls.Primitives;
using WpfUIMgdWrapper;

using WpfUI;


namespace WpfUI
{
    /// <summary>
    /// Interaction logic for InstallUI.xaml
    /// </summary>
    public partial class InstallUI : Window
    {
        /// <summary>
        /// Static slide position shared by all instances; starting at -1 makes the first TimerProc
        /// call show image 0.
        /// </summary>
        static int m_snIndex = -1;
        static DispatcherTimer m_timer = new DispatcherTimer();

        /// <summary>
        /// Exposes the shared static timer so code outside this window can start or stop the slide
        /// rotation.
        /// </summary>
        public static DispatcherTimer TimerSlider
        {
            get { return m_timer; }
        }

        /// <summary>
        /// Every install, cancel, help, space, registry and localized-string action in this window
        /// goes through this wrapper instance.
        /// </summary>
        public CWpfUIMgdWprCppWrapper MgdWprObj = new CWpfUIMgdWprCppWrapper();

        private InstallStep m_step;
        /// <summary>
        /// Bitmask of reported results, OR-ed by _UpdateState and read in InstallUI_Closing.
        /// </summary>
        private uint m_result;
        private int g_nExitCode;
        private Storyboard m_slider; 
        /// <summary>
        /// Set only when the user confirms Exit during installation; _Finished reads it to close
        /// the window instead of moving to post-install.
        /// </summary>
        private bool m_bExitClicked ;

        public InstallUI()
        {
            this.InitializeComponent();
            m_step = new InstallStep();
            
            Icon = ZwRes.ZwResInstance.ImgMain;
            // Bindings read the current step through the data context, so the state changes made
            // below and in the handlers go through m_step.
            DataContext = m_step;
            m_result = 0;
            Background = new ImageBrush(ZwRes.ZwResInstance.ImgBkGrd);

            // Pressing the left mouse button anywhere on the window that reaches this handler
            // starts a drag of the whole window.
            MouseLeftButtonDown += delegate { DragMove(); };

            m_step.InstallState = InstallStep.InstallStateType.kPreInstall;

            this.KeyDown += new KeyEventHandler(WndKeyDown);

            this.Closing += new CancelEventHandler(InstallUI_Closing);

            m_slider = (Storyboard)this.Resources["IntroductionBoard"];
            m_timer.Tick += new EventHandler(TimerProc);
            // TimeSpan ticks are 100 ns, so 50,000,000 ticks equal 5 seconds between slides.
            m_timer.Interval = new TimeSpan(50000000); //5s

            Txt_Vernum.Foreground = new SolidColorBrush(ZwRes.ZwResInstance.ColorVernumFG);
            Txt_Company.Foreground = new SolidColorBrush(ZwRes.ZwResInstance.ColorCopyRightFG);

            //Force the window to draw the shadow on windows platform that version is later that WinXP SP3
            if (Environment.OSVersion.Version.Major >= 6)
            {
                // AllowsTransparency can only be changed before the window is shown, which is why
                // it is set here in the constructor.
                this.AllowsTransparency = true;
                this.Width = 700;
                this.Height = 530;
                // The 25-pixel border on each side leaves room inside the 700 by 530 window for
                // the drop shadow to be drawn.
                this.BorderThickness = new Thickness(25);
                DropShadowEffect myDropShadowEffect = new DropShadowEffect();
                myDropShadowEffect.BlurRadius = 18.0;
                myDropShadowEffect.Color = Color.FromArgb(255, 133, 132, 132);
                myDropShadowEffect.Direction = 60;
                myDropShadowEffect.ShadowDepth = 5.0;
                this.Effect = myDropShadowEffect;
            }
        }
        private void TimerProc(object sender, EventArgs e)
        {
            // Pre-increment then modulo wraps the index: with three images the calls show 0, 1, 2,
            // 0. The list must hold at least one image, since a count of zero makes the modulo
            // throw.
            m_snIndex = (++m_snIndex) % (ZwRes.ZwResInstance.ImgSliderImages.Count);
            ImgSlider.Source = ZwRes.ZwResInstance.ImgSliderImages[m_snIndex];
            // Restarts the introduction animation so each new image gets the same transition.
            m_slider.Begin();
        }

        private void InstallUI_Closing(object sender, CancelEventArgs e)
        {
            // The preferred interface style is saved only when the ZALDELIX bit succeeded. A null
            // check state on the Ribbon button saves the classic style.
            if (m_step.InstallState == InstallStep.InstallStateType.kPostIntall &&
                Convert.ToBoolean(m_result & 0x01))
            {
                MgdWprObj.SetRegForWSCURRENT(ZwRdBtnRibbon.IsChecked ?? false);
            }

            // The launch happens only after a finished install and only if the checkbox is both
            // enabled and checked.
            if (m_step.InstallState == InstallStep.InstallStateType.kPostIntall &&
                ZwChkBoxLaunchZALDELIXLater.IsEnabled &&
                ZwChkBoxLaunchZALDELIXLater.IsChecked)
            {
                MgdWprObj.LaunchZALDELIX(); 
            }
        }
        private void WndKeyDown(object sender, KeyEventArgs e)
        {
            // Alt+F4 arrives as Key.System with the real key in SystemKey; marking it handled
            // stops the keyboard close, so closing goes through the buttons, where Exit asks for
            // confirmation during installation.
            if (e.Key == Key.System && e.SystemKey == Key.F4)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Returns false for any path that throws, such as null or invalid characters. A relative
        /// path like "foo\bar" has an empty root, so Directory.Exists fails and false is returned.
        /// As a side effect, a valid path is created on disk.
        /// </summary>
        private bool IsPathValid(string path)
        {
            try
            {
                string full_path = System.IO.Path.GetFullPath(path);
                if (!System.IO.Directory.Exists(System.IO.Path.GetPathRoot(path)) ||
                    !System.IO.Path.IsPathRooted(full_path))
                {
                    return false;
                }
                System.IO.Directory.CreateDirectory(path);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        private bool IsEnoughSpace(int products, string InstallLocation)
        {
            // The products argument uses the same bitmask as the install selection: 1, 2 or 3.
            return MgdWprObj.IsEnoughSpace(products, InstallLocation);
        }

        private void Grid_PreInstall_Loaded(object sender, RoutedEventArgs e)
        {
            ImgLogo.Source = ZwRes.ZwResInstance.ImgLogo;

            // Each Init call takes the images in the same order: normal, hover, pressed, disabled.
            ZwBtnHelp.Init(ZwRes.ZwResInstance.ImgHelpNormal, ZwRes.ZwResInstance.ImgHelpHover,
                ZwRes.ZwResInstance.ImgHelpPressed, ZwRes.ZwResInstance.ImgHelpDisable);
            ZwBtnExit.Init(ZwRes.ZwResInstance.ImgCloseNormal, ZwRes.ZwResInstance.ImgCloseHover,
                ZwRes.ZwResInstance.ImgClosePressed, ZwRes.ZwResInstance.ImgCloseDisable);

            ZwBtnInstall.Init(ZwRes.ZwResInstance.ImgInstallNormal, ZwRes.ZwResInstance.ImgInstallHover,
                ZwRes.ZwResInstance.ImgInstallPressed, ZwRes.ZwResInstance.ImgInstallDisable);
            ZwBtnBrowse.Init(ZwRes.ZwResInstance.ImgBrowseNormal, ZwRes.ZwResInstance.ImgBrowseHover,
                ZwRes.ZwResInstance.ImgBrowsePressed, ZwRes.ZwResInstance.ImgBrowseDisable);
            ZwBtnDone.Init(ZwRes.ZwResInstance.ImgCompleteNormal, ZwRes.ZwResInstance.ImgCompleteHover, 
                ZwRes.ZwResInstance.ImgCompletePressed, ZwRes.ZwResInstance.ImgCompleteDisable);
        }

        private void Grid_Installing_Loaded(object sender, RoutedEventArgs e)
        {
            BtnCancel.Init(ZwRes.ZwResInstance.ImgCancelNormal, ZwRes.ZwResInstance.ImgCancelHover,
                ZwRes.ZwResInstance.ImgCancelPressed, ZwRes.ZwResInstance.ImgCancelDisable);

            // A gradient angle of 0 runs the two progress colors from left to right.
            progBar.Foreground = new LinearGradientBrush(ZwRes.ZwResInstance.ColorProgressBarFG,
                ZwRes.ZwResInstance.ColorProgressBarFG2, 0);
        }

        private void Grid_PostInstall_Loaded(object sender, RoutedEventArgs e)
        {
            // The two radio buttons get opposite checked states from IsRibbonStyle, so exactly one
            // starts selected.
            ZwRdBtnRibbon.Init(ZwRes.ZwResInstance.ImgUIRibbon, m_step.m_postInstall.IsRibbonStyle);
            ZwRdBtnClassic.Init(ZwRes.ZwResInstance.ImgUIClassic, !m_step.m_postInstall.IsRibbonStyle);
        }

        private void ShowLicense(object sender, RoutedEventArgs e)
        {
            License dlgLicense = new License();
            dlgLicense.ShowDialog(); 
        }

        private static bool first = true;
        private void Border_MouseEnter(object sender, MouseEventArgs e)
        {
            // The popup offset is computed once for all instances, on the first hover, because the
            // static flag is cleared afterwards.
            if (first)
            {
                System.Windows.Point pt = bd_more.TranslatePoint(new System.Windows.Point(0, 0), sp_result_display);
                // Places sp_result above bd_more: left is 10 pixels left of bd_more's X, and the
                // negative top lifts it by its own height plus pt.Y plus 16. For example, pt (120,
                // 40) and a height of 80 give a margin of (110, -136).
                sp_result.Margin = new Thickness(pt.X - 10, -(sp_result.ActualHeight + pt.Y + 16), 0, 0);
                first = false;
            }
            
            sp_result.Visibility = Visibility.Visible;
            bd_more.BorderBrush = new SolidColorBrush(Color.FromArgb(200, 255, 255, 255));
        }

        private void Border_MouseLeave(object sender, MouseEventArgs e)
        {
            // Hidden, unlike Collapsed, keeps the panel's layout space, so ActualHeight stays
            // available for the offset computation.
            sp_result.Visibility = Visibility.Hidden;
            bd_more.BorderBrush = new SolidColorBrush(Color.FromArgb(70, 255, 255, 255));
        }

        private string NeedLocalString(string strName)
        {
            return MgdWprObj.NeedLocalString(strName);
        }

        public int _GetAppExitCode()
        {
            return g_nExitCode;
        }

        public void _Initialize(string strVersion, string strInstallLocation, string strYear, bool bNLMExist,
            bool bNLMInstalled, bool bZALDELIXExist, bool bZALDELIXInstalled, bool bZALDELIXSameLang)
        {
            // Invoke blocks the caller until the delegate has run on the UI thread; the nested
            // _Set calls are already on that thread and run at once.
            this.Dispatcher.Invoke(new Action(delegate()
                {
                    //Set install path
                    _SetInstallLocation(strInstallLocation);

                    //Set version number
                    _SetVersionString(strVersion);

                    //Set NLM checkbox
                    if (!bNLMInstalled && bNLMExist)
                    {
                        m_step.m_preInstall.IsInstallNLM = true;
                        m_step.m_preInstall.IsInstallNLMEnable = true;
                    }
                    else if (bNLMExist)
                    {
                        m_step.m_preInstall.IsInstallNLM = true;
                        m_step.m_preInstall.IsInstallNLMEnable = false;
                    }
                    else  // not exist or no pkg to install
                    {
                        m_step.m_preInstall.IsInstallNLM = false;
                        m_step.m_preInstall.IsInstallNLMEnable = false;
                        ZwChkBoxNLM.Visibility = System.Windows.Visibility.Hidden;
                    }

                    //Set ZALDELIX checkbox
                    if (!bZALDELIXSameLang &&  bZALDELIXExist)
                    {
                        m_step.m_preInstall.IsInstallZALDELIX = true;
                        m_step.m_preInstall.IsInstallZALDELIXEnable = true;
                    }
                    else if (bZALDELIXSameLang)
                    {
                        m_step.m_preInstall.IsInstallZALDELIX = true;
                        m_step.m_preInstall.IsInstallZALDELIXEnable = false;
                    }
                    else
                    {
                        m_step.m_preInstall.IsInstallZALDELIX = false;
                        m_step.m_preInstall.IsInstallZALDELIXEnable = false;
                    }

                    // Once ZALDELIX is installed the location is fixed, so browsing is disabled with
                    // it.
                    TB_Location.IsEnabled = !bZALDELIXInstalled;
                    ZwBtnBrowse.IsEnabled = TB_Location.IsEnabled;
                }
            ));

        }

        public void _SetVersionString(string strVersion)
        {
            this.Dispatcher.Invoke(new Action(
                delegate()
                {
                    Txt_Vernum.Text = strVersion; 
                }
            ));
        }

        public void _SetInstallLocation(string strInstallLocation)
        {
            this.Dispatcher.Invoke(new Action(
                delegate()
                {
                    TB_Location.Text = strInstallLocation;
                }
            ));
        }

        public int _MsgBoxShowString(string strString)
        {
            // The MessageBoxResult is returned as its integer value, so Yes gives 6 and No gives
            // 7.
            return (int)MessageBox.Show(strString, "", MessageBoxButton.YesNo);
        }

        public void _UpdateDescription(string strDesc)
        {
            this.Dispatcher.Invoke(new Action(
            delegate()
            {
                Txt_InstallDesc.Text = strDesc;                
            }));
        }

        public void _UpdateProgress(uint nProgress)
        {
            this.Dispatcher.Invoke(new Action(
            delegate()
            {
                // The uint widens to double with no loss; the bar's Maximum decides what the value
                // means as a fraction.
                progBar.Value = (double)nProgress;
            }));
        }

        public void _UpdateState(uint uResult)
        {
            this.Dispatcher.Invoke(new Action(
                delegate()
                {
                    // Results are OR-accumulated and never cleared. Bit 0x01 means ZALDELIX
                    // succeeded and 0x02 means NLM succeeded, so calls with 1 and then 2 leave 3,
                    // with both flags true.
                    m_result |= uResult;
                    m_step.m_postInstall.IsInstallZALDELIXSucceed = Convert.ToBoolean(m_result & 0x01);
                    m_step.m_postInstall.IsInstallNlmSucceed = Convert.ToBoolean(m_result & 0x02);
                }
            ));
        }

        public void _Finished()
        {
            this.Dispatcher.Invoke(new Action(
            delegate()
            {
                // Calls in any state other than installing are ignored, so a repeated _Finished
                // changes nothing.
                if (m_step.InstallState == InstallStep.InstallStateType.kInstalling)
                {
                    if (m_bExitClicked)
                    {
                        Close();
                        return;
                    }
                    // Without a confirmed exit, installation ends by showing the post-install
                    // step, where Done or Exit closes the window and triggers InstallUI_Closing.
                    m_step.InstallState = InstallStep.InstallStateType.kPostIntall;
                }
            }));
        }

        private void Btn_Help_Click(object sender, RoutedEventArgs e)
        {
            MgdWprObj.Help();
        }

        private void Btn_Exit_Click(object sender, RoutedEventArgs e)
        {
            if (InstallStep.InstallStateType.kInstalling == m_step.InstallState)
            {
                // During installation Exit only asks the wrapper to cancel and leaves the window
                // open; _Finished closes it later because of m_bExitClicked.
                if (MessageBoxResult.Yes == MessageBox.Show(NeedLocalString("ExitAffirm"), "", MessageBoxButton.YesNo))
                {
                    m_bExitClicked = true;
                    MgdWprObj.Cancel(); 
                } 
            }
            else
            {
                Close();
            }
        }

        public void Btn_Install_Click(object sender, RoutedEventArgs e)
        {
            // Checks run in order: path (which also creates the folder), then disk space for the
            // chosen products, then the state change, so a failed check leaves the window in
            // pre-install.
            if (!IsPathValid(TB_Location.Text))
            {
                MessageBox.Show(NeedLocalString("InvalidPath"));
                return;
            }

            // The selection is a bitmask with the same layout as the result bits: 1 is ZALDELIX, 2
            // is NLM, 3 is both. A checkbox that is checked but disabled (a component already
            // installed) is not counted.
            int productselection = 0;
            if (ZwChkBoxZALDELIX.IsEnabled && ZwChkBoxZALDELIX.IsChecked) 
            {
                productselection++;
            }
            if (ZwChkBoxNLM.IsEnabled && ZwChkBoxNLM.IsChecked)
            {
                productselection += 2;
            }
            if (!IsEnoughSpace(productselection, TB_Location.Text))
            {
                MessageBox.Show(NeedLocalString("DiskSpaceNeeded"));
                return;
            }

            // The state only moves forward from pre-install; pressing Install in another state
            // skips this change but still calls Install.
            if (m_step.InstallState == InstallStep.InstallStateType.kPreInstall)
            {
                m_step.InstallState = InstallStep.InstallStateType.kInstalling;
            }

            // Calling the tick handler directly shows the first slide at once, without waiting for
            // the 5-second interval.
            TimerProc(this, null);

            MgdWprObj.Install(productselection, TB_Location.Text); 
            
        }

        private void Btn_Deploy_Click(object sender, RoutedEventArgs e)
        {
            // Deployment.exe is expected in the same folder as the running executable.
            System.Diagnostics.Process.Start(System.Windows.Forms.Application.StartupPath + "\\Deployment.exe"); 
        }

        private void Btn_Browse_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog dlg = new System.Windows.Forms.FolderBrowserDialog();

            // Only Cancel is treated as no choice; any other result replaces the location with the
            // selected path, trimmed of surrounding spaces.
            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                return;
            }

            TB_Location.Text = dlg.SelectedPath.Trim();
        }

        private void Btn_Cancel_Click(object sender, RoutedEventArgs e)
        {
            // Unlike Exit, Cancel does not set m_bExitClicked, so when _Finished arrives the
            // window moves to post-install rather than closing.
            if (m_step.InstallState == InstallStep.InstallStateType.kInstalling)
            {
                if (MessageBoxResult.Yes == MessageBox.Show(NeedLocalString("CancelAffirm"), "", MessageBoxButton.YesNo))
                {
                    MgdWprObj.Cancel(); 
                }
            }
        }

        private void Btn_Done_Click(object sender, RoutedEventArgs e)
        {
            // Closing raises InstallUI_Closing, which may still save the style and launch ZALDELIX
            // after a completed install.
            Close();
        }
        
    }


    [ValueConversion(typeof(bool), typeof(Visibility))]
    public class InverseVisibility : IValueConverter
    {
        public object Convert(object value, Type targetType,
            object parameter, CultureInfo culture)
        {
            // True maps to Hidden, which keeps layout space, and false maps to Visible. A value
            // that is not a bool, including null, makes the cast throw.
            return (bool)value ? Visibility.Hidden : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType,
            object parameter, CultureInfo culture)
        {
            // One-way only: converting back always throws.
            throw new NotSupportedException();
        }
    }

    public class ValueToPercentConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            Double value = System.Convert.ToDouble(values[0]);
            Double maximum = System.Convert.ToDouble(values[1]);
            // P0 multiplies by 100 and rounds to a whole percent: 45.6 of 100 gives 46 percent. A
            // maximum of 0 produces infinity or NaN rather than an exception.
            return String.Format("{0:P0}", value / maximum);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    public partial class ZwRadioBtn : RadioButton
    {
        private ImageBrush m_imgBkGrd;
        /// <summary>
        /// The brush is static, so every instance shares it; each constructor replaces it with a
        /// new brush of the same resource color.
        /// </summary>
        private static SolidColorBrush m_BorderBrush;

        public ZwRadioBtn()
            : base()
        {
            InitializeComponent();
            m_BorderBrush = new SolidColorBrush(ZwRes.ZwResInstance.ColorRibbonClassicBorder);
        }

        public ImageBrush ImgBkGrd
        {
            get { return m_imgBkGrd; }
            set { m_imgBkGrd = value; }
        }

        public Brush ZwRBBorderBrush
        {
            get { return m_BorderBrush; }
        }

        /// <summary>
        /// Sets the background image and checked state together; the catch rethrows the exception
        /// unchanged, so errors from a bad image reach the caller.
        /// </summary>
        public void Init(BitmapImage biBkGrd, bool bIsChecked = false)
        {
            try
            {
                ImgBkGrd = new ImageBrush(biBkGrd);
                Background = ImgBkGrd;
                IsChecked = bIsChecked;
            }
            catch (System.Exception)
            {
                throw;
            }
        }
    };
}
