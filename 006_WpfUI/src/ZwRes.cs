/*
 * Loads button-state images, icons, slider pictures and theme colors from the Images folder beside
 * the executable, and serves localized text through a native wrapper object. A single shared
 * instance is built lazily through ZwResInstance. Its private constructor reads every image file
 * and color swatch in one pass, so a missing or bad file surfaces as an exception on that first
 * access. Colors are not written in code but sampled from the top-left pixel of small swatch PNGs.
 * The two static brushes load during type initialization, apart from the instance, and the string
 * properties ask the wrapper afresh on every read.
 */
using System;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using System.Drawing;
using WpfUIMgdWrapper;
using System.Windows.Controls;
using System.Windows;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace WpfUI
{
    /// <summary>
    /// Holds one loaded set of UI resources; the constructor is private, so callers reach it only
    /// through ZwResInstance.
    /// </summary>
    internal class ZwRes
    {
        /// <summary>
        /// Object locked while the shared instance is being created.
        /// </summary>
        private static readonly object LockHelper = new object();

        /// <summary>
        /// Shared instance; stays null until a construction started from ZwResInstance finishes
        /// without throwing.
        /// </summary>
        private static ZwRes m_ZwResInstance;
        /// <summary>
        /// Each button has four image fields, one per state (Disable, Normal, Hover, Pressed),
        /// loaded in the constructor from a file named Btn_&lt;Name&gt;_&lt;State&gt;.png.
        /// </summary>
        private BitmapImage m_imgBkGrd;
        private BitmapImage m_imgMain;
        private BitmapImage m_imgInstallDisable;
        private BitmapImage m_imgInstallNormal;
        private BitmapImage m_imgInstallHover;
        private BitmapImage m_imgInstallPressed;
        private BitmapImage m_imgBrowseDisable;
        private BitmapImage m_imgBrowseNormal;
        private BitmapImage m_imgBrowseHover;
        private BitmapImage m_imgBrowsePressed;
        private BitmapImage m_imgHelpDisable;
        private BitmapImage m_imgHelpNormal;
        private BitmapImage m_imgHelpHover;
        private BitmapImage m_imgHelpPressed;
        private BitmapImage m_imgCloseDisable;
        private BitmapImage m_imgCloseNormal;
        private BitmapImage m_imgCloseHover;
        private BitmapImage m_imgClosePressed;
        private BitmapImage m_imgCancelDisable;
        private BitmapImage m_imgCancelNormal;
        private BitmapImage m_imgCancelHover;
        private BitmapImage m_imgCancelPressed;
        private BitmapImage m_imgCompleteDisable;
        private BitmapImage m_imgCompleteNormal;
        private BitmapImage m_imgCompleteHover;
        private BitmapImage m_imgCompletePressed;
        private BitmapImage m_imgChkBoxChecked;
        private BitmapImage m_imgChkBoxUnCheck;
        private BitmapImage m_imgIconCompleteSuccess;
        private BitmapImage m_imgIconCompleteFail;
        private BitmapImage m_imgIconCompleteWarning;
        private BitmapImage m_imgLogo;
        private BitmapImage m_imgUIActive;
        private BitmapImage m_imgUIClassic;
        private BitmapImage m_imgUIRibbon;
        /// <summary>
        /// Each color holds the RGB of the top-left pixel of a swatch PNG, read by GetColorFromImg;
        /// alpha is dropped, so every one is fully opaque.
        /// </summary>
        private System.Windows.Media.Color m_ColorRibbonClassicBorder;
        private System.Windows.Media.Color m_ColorDeployBtnFG;
        private System.Windows.Media.Color m_ColorDisBtnFG;
        private System.Windows.Media.Color m_ColorVernumFG;
        private System.Windows.Media.Color m_ColorCopyRightFG;
        private System.Windows.Media.Color m_ColorProgressBarFG;
        private System.Windows.Media.Color m_ColorProgressBarFG2;


        /// <summary>
        /// Built during type initialization from fixed file names under the Images folder, so these
        /// brushes exist before and apart from the shared instance; any exception thrown here
        /// reaches callers as a TypeInitializationException.
        /// </summary>
        private static System.Windows.Media.Brush m_brushBtnNormalFG = new ImageBrush(new BitmapImage(new Uri(GetImageFullPath("FG_NormalBtn.png"))));
        private static System.Windows.Media.Brush m_brushEditBoxBG = new ImageBrush(new BitmapImage(new Uri(GetImageFullPath("BG_EditBox.png"))));


        /// <summary>
        /// Returns a brand-new wrapper object on every read; nothing is cached, so each localized
        /// string lookup constructs its own wrapper.
        /// </summary>
        private static CWpfUIMgdWprCppWrapper MgdWprObj
        {
            get
            {
                return new CWpfUIMgdWprCppWrapper();
            }
        }
        /// <summary>
        /// Creates the shared instance on a read that finds the field null and returns that same
        /// object afterwards; if the constructor throws, the field stays null and the next read
        /// tries again.
        /// </summary>
        public static ZwRes ZwResInstance
        {
            get
            {
                if (m_ZwResInstance == null)
                {
                    // The lock covers only the construction; the null test above runs outside it.
                    lock (LockHelper)
                    {
                        m_ZwResInstance = new ZwRes();
                    }
                }
                return m_ZwResInstance;
            }
        }
        /// <summary>
        /// Gets the text for a key by passing it to the wrapper's NeedLocalString; the keys used
        /// are the literals in the Str properties below.
        /// </summary>
        private static String GetStringFromINI(string strName)
        {
            return MgdWprObj.NeedLocalString(strName);
        }

        /// <summary>
        /// Gathers one image per file in Images\sliders, in the order GetFiles returns them, with
        /// no extension filter; a missing folder yields an empty list rather than an error.
        /// </summary>
        private static List<BitmapImage> GetBitMapList()
        {
            List<BitmapImage> imageList = new List<BitmapImage>();

            // The folder is fixed relative to the startup path, not to the current working
            // directory.
            string strDirPath = System.Windows.Forms.Application.StartupPath + "\\Images\\sliders";
            DirectoryInfo dirInfo = new DirectoryInfo(strDirPath);

            // This check lets a layout without a sliders folder still start, with no slider
            // images.
            if (dirInfo.Exists)
            {
                // GetFiles lists only files directly in the folder; subfolders are not searched.
                foreach (FileInfo fInfo in dirInfo.GetFiles())
                {
                    if ((fInfo.Name != "..") && (fInfo.Name != "."))
                    {
                        imageList.Add(new BitmapImage(new Uri(fInfo.FullName)));
                    }
                }
            }

            return imageList;
        }
        /// <summary>
        /// Joins the startup directory, the Images subfolder and the given name with no checks; for
        /// example "BG_EditBox.png" becomes &lt;startup path&gt;\Images\BG_EditBox.png, whether or
        /// not that file exists.
        /// </summary>
        public static string GetImageFullPath(string imagename)
        {
            string strImagePath = System.Windows.Forms.Application.StartupPath + "\\Images\\";
            return strImagePath + imagename;
        }
        /// <summary>
        /// Opens the image with System.Drawing and takes the pixel at (0,0) as the color of the
        /// whole swatch, so only that corner matters; a pixel of R=10, G=20, B=30 with any alpha
        /// yields the opaque WPF color #FF0A141E.
        /// </summary>
        private System.Windows.Media.Color GetColorFromImg(string FileName)
        {
            Bitmap ImgBmp = new Bitmap(FileName);
            System.Drawing.Color c = ImgBmp.GetPixel(0, 0);
            return System.Windows.Media.Color.FromRgb(c.R, c.G, c.B);
        }
        /// <summary>
        /// Loads each image and samples each color in sequence; the first file that fails stops the
        /// remaining assignments, and the catch below reports it.
        /// </summary>
        private ZwRes()
        {
            try
            {
                // Same folder that GetImageFullPath builds, written out inline here.
                string strImagePath = System.Windows.Forms.Application.StartupPath + "\\Images\\";
                m_imgBkGrd = new BitmapImage(new Uri(strImagePath + @"BkGrd.png"));
                m_imgMain = new BitmapImage(new Uri(strImagePath + @"MainIcon.ico"));
                m_imgInstallDisable = new BitmapImage(new Uri(strImagePath + @"Btn_Install_Disable.png"));
                m_imgInstallNormal = new BitmapImage(new Uri(strImagePath + @"Btn_Install_Normal.png"));
                m_imgInstallHover = new BitmapImage(new Uri(strImagePath + @"Btn_Install_Hover.png"));
                m_imgInstallPressed = new BitmapImage(new Uri(strImagePath + @"Btn_Install_Pressed.png"));
                m_imgBrowseDisable = new BitmapImage(new Uri(strImagePath + @"Btn_Browse_Disable.png"));
                m_imgBrowseNormal = new BitmapImage(new Uri(strImagePath + @"Btn_Browse_Normal.png"));
                m_imgBrowseHover = new BitmapImage(new Uri(strImagePath + @"Btn_Browse_Hover.png"));
                m_imgBrowsePressed = new BitmapImage(new Uri(strImagePath + @"Btn_Browse_Pressed.png"));
                m_imgHelpDisable = new BitmapImage(new Uri(strImagePath + @"Btn_Help_Disable.png"));
                m_imgHelpNormal = new BitmapImage(new Uri(strImagePath + @"Btn_Help_Normal.png"));
                m_imgHelpHover = new BitmapImage(new Uri(strImagePath + @"Btn_Help_Hover.png"));
                m_imgHelpPressed = new BitmapImage(new Uri(strImagePath + @"Btn_Help_Pressed.png"));
                m_imgCloseDisable = new BitmapImage(new Uri(strImagePath + @"Btn_Close_Disable.png"));
                m_imgCloseNormal = new BitmapImage(new Uri(strImagePath + @"Btn_Close_Normal.png"));
                m_imgCloseHover = new BitmapImage(new Uri(strImagePath + @"Btn_Close_Hover.png"));
                m_imgClosePressed = new BitmapImage(new Uri(strImagePath + @"Btn_Close_Pressed.png"));
                m_imgCancelDisable = new BitmapImage(new Uri(strImagePath + @"Btn_Cancel_Disable.png"));
                m_imgCancelNormal = new BitmapImage(new Uri(strImagePath + @"Btn_Cancel_Normal.png"));
                m_imgCancelHover = new BitmapImage(new Uri(strImagePath + @"Btn_Cancel_Hover.png"));
                m_imgCancelPressed = new BitmapImage(new Uri(strImagePath + @"Btn_Cancel_Pressed.png"));
                m_imgCompleteDisable = new BitmapImage(new Uri(strImagePath + @"Btn_Complete_Disable.png"));
                m_imgCompleteNormal = new BitmapImage(new Uri(strImagePath + @"Btn_Complete_Normal.png"));
                m_imgCompleteHover = new BitmapImage(new Uri(strImagePath + @"Btn_Complete_Hover.png"));
                m_imgCompletePressed = new BitmapImage(new Uri(strImagePath + @"Btn_Complete_Pressed.png"));
                m_imgChkBoxChecked = new BitmapImage(new Uri(strImagePath + @"CB_Checked.png"));
                m_imgChkBoxUnCheck = new BitmapImage(new Uri(strImagePath + @"CB_UnCheck.png"));
                m_imgIconCompleteSuccess = new BitmapImage(new Uri(strImagePath + @"Icon_Complete_Success.png"));
                m_imgIconCompleteFail = new BitmapImage(new Uri(strImagePath + @"Icon_Complete_Fail.png"));
                m_imgIconCompleteWarning = new BitmapImage(new Uri(strImagePath + @"Icon_warning.png"));
                
                m_imgLogo = new BitmapImage(new Uri(strImagePath + @"Logo.png"));
                m_imgUIActive = new BitmapImage(new Uri(strImagePath + @"ZALDELIXUI_Active.png"));
                m_imgUIClassic = new BitmapImage(new Uri(strImagePath + @"ZALDELIXUI_Classic.png"));
                m_imgUIRibbon = new BitmapImage(new Uri(strImagePath + @"ZALDELIXUI_Ribbon.png"));
                // Color sampling comes after all image loads; each call opens its own Bitmap from
                // the swatch file.
                m_ColorRibbonClassicBorder = this.GetColorFromImg(strImagePath + @"BD_RibbonClassic.png");
                m_ColorDeployBtnFG = this.GetColorFromImg(strImagePath + @"FG_DeployBtn.png");
                m_ColorCopyRightFG = this.GetColorFromImg(strImagePath + @"FG_Copyright.png");
                m_ColorDisBtnFG = this.GetColorFromImg(strImagePath + @"FG_DisableBtn.png");
                m_ColorVernumFG = this.GetColorFromImg(strImagePath + @"FG_Vernum.png");
                m_ColorProgressBarFG = this.GetColorFromImg(strImagePath + @"FG_ProgressBar.png");
                m_ColorProgressBarFG2 = this.GetColorFromImg(strImagePath + @"FG_ProgressBar2.png");
                // m_bmList is static but assigned only here, so it stays null until an instance
                // has been constructed.
                m_bmList = ZwRes.GetBitMapList();
            }
            catch (System.Exception ex)
            {
                // Shows the exception message to the user, then rethrows the same exception, so
                // ZwResInstance leaves its field unset and the caller still sees the failure.
                System.Windows.MessageBox.Show(ex.Message);
                throw;
            }
            
        }
        /// <summary>
        /// Getters hand out the objects loaded in the constructor; every caller shares these same
        /// BitmapImage instances.
        /// </summary>
        public BitmapImage ImgBkGrd { get { return m_imgBkGrd; } }
        public BitmapImage ImgMain { get { return m_imgMain; } }
        public BitmapImage ImgInstallDisable { get { return m_imgInstallDisable; } }
        public BitmapImage ImgInstallNormal { get { return m_imgInstallNormal; } }
        public BitmapImage ImgInstallHover { get { return m_imgInstallHover; } }
        public BitmapImage ImgInstallPressed { get { return m_imgInstallPressed; } }
        public BitmapImage ImgBrowseDisable { get { return m_imgBrowseDisable; } }
        public BitmapImage ImgBrowseNormal { get { return m_imgBrowseNormal; } }
        public BitmapImage ImgBrowseHover { get { return m_imgBrowseHover; } }
        public BitmapImage ImgBrowsePressed { get { return m_imgBrowsePressed; } }
        public BitmapImage ImgHelpDisable { get { return m_imgHelpDisable; } }
        public BitmapImage ImgHelpNormal { get { return m_imgHelpNormal; } }
        public BitmapImage ImgHelpHover { get { return m_imgHelpHover; } }
        public BitmapImage ImgHelpPressed { get { return m_imgHelpPressed; } }
        public BitmapImage ImgCloseDisable { get { return m_imgCloseDisable; } }
        public BitmapImage ImgCloseNormal { get { return m_imgCloseNormal; } }
        public BitmapImage ImgCloseHover { get { return m_imgCloseHover; } }
        public BitmapImage ImgClosePressed { get { return m_imgClosePressed; } }
        public BitmapImage ImgCancelDisable { get { return m_imgCancelDisable; } }
        public BitmapImage ImgCancelNormal { get { return m_imgCancelNormal; } }
        public BitmapImage ImgCancelHover { get { return m_imgCancelHover; } }
        public BitmapImage ImgCancelPressed { get { return m_imgCancelPressed; } }
        public BitmapImage ImgCompleteDisable { get { return m_imgCompleteDisable; } }
        public BitmapImage ImgCompleteNormal { get { return m_imgCompleteNormal; } }
        public BitmapImage ImgCompleteHover { get { return m_imgCompleteHover; } }
        public BitmapImage ImgCompletePressed { get { return m_imgCompletePressed; } }
        public BitmapImage ImgChkBoxChecked { get { return m_imgChkBoxChecked; } }
        public BitmapImage ImgChkBoxUnCheck { get { return m_imgChkBoxUnCheck; } }
        public BitmapImage ImgIconCompleteSuccess { get { return m_imgIconCompleteSuccess; } }
        public BitmapImage ImgIconCompleteFail { get { return m_imgIconCompleteFail; } }
        public BitmapImage ImgIconCompleteWarning { get { return m_imgIconCompleteWarning; } }
        public BitmapImage ImgLogo { get { return m_imgLogo; } }
        public BitmapImage ImgUIActive { get { return m_imgUIActive; } }
        public BitmapImage ImgUIClassic { get { return m_imgUIClassic; } }
        public BitmapImage ImgUIRibbon { get { return m_imgUIRibbon; } }


        /// <summary>
        /// Colors are value types, so each read returns a copy of the sampled color.
        /// </summary>
        public System.Windows.Media.Color ColorRibbonClassicBorder { get { return m_ColorRibbonClassicBorder; } }
        public System.Windows.Media.Color ColorDeployBtnFG { get { return m_ColorDeployBtnFG; } }
        public System.Windows.Media.Color ColorDisBtnFG { get { return m_ColorDisBtnFG; } }
        public System.Windows.Media.Color ColorVernumFG { get { return m_ColorVernumFG; } }
        public System.Windows.Media.Color ColorCopyRightFG { get { return m_ColorCopyRightFG; } }
        public System.Windows.Media.Color ColorProgressBarFG { get { return m_ColorProgressBarFG; } }
        public System.Windows.Media.Color ColorProgressBarFG2 { get { return m_ColorProgressBarFG2; } }
        /// <summary>
        /// Static, so these brushes are usable without building the shared instance.
        /// </summary>
        public static System.Windows.Media.Brush BrushBtnNormalFG { get { return m_brushBtnNormalFG; } }
        public static System.Windows.Media.Brush BrushEditBoxBG { get { return m_brushEditBoxBG; } }

        /// <summary>
        /// Returns the static list itself, so a change one caller makes to it is seen by every
        /// other reader.
        /// </summary>
        public List<BitmapImage> ImgSliderImages { get { return m_bmList; } }

        /// <summary>
        /// Static storage for the slider images, written only by the constructor.
        /// </summary>
        private static List<BitmapImage> m_bmList;
        /// <summary>
        /// StrTitle and StrInstallZALDELIX read the same key, so they always return the same text.
        /// </summary>
        public static string StrTitle { get { return GetStringFromINI("ZALDELIX"); } }
        /// <summary>
        /// Each string property calls GetStringFromINI on every read, which creates a new wrapper
        /// each time; no value is cached between reads.
        /// </summary>
        public static string StrCancel { get { return GetStringFromINI("Cancel"); } }
        public static string StrExit { get { return GetStringFromINI("Exit"); } }
        public static string StrInstall { get { return GetStringFromINI("Install"); } }
        public static string StrDeply { get { return GetStringFromINI("Deployment"); } }
        public static string StrInstallProduct { get { return GetStringFromINI("Product"); } }
        public static string StrInstallZALDELIX { get { return GetStringFromINI("ZALDELIX"); } }
        public static string StrInstallNLM { get { return GetStringFromINI("NLM"); } }
        public static string StrInsallLocation { get { return GetStringFromINI("InstallLocation"); } }
        public static string StrLicenseAgree { get { return GetStringFromINI("LicAccept"); } }
        /// <summary>
        /// Pads the looked-up text with two spaces on each side; for a value "X" it returns "  X
        /// ", five characters long.
        /// </summary>
        public static string StrReadLicense 
        { 
            get 
            { 
                string forma = "  " + GetStringFromINI("ReadLic") + "  ";
                return forma; 
            } 
        }
        /// <summary>
        /// The key Change backs this property, so property name and key differ here.
        /// </summary>
        public static string StrBrowse { get { return GetStringFromINI("Change"); } }
        public static string StrCompany { get { return GetStringFromINI("Company"); } }
        public static string StrInProcess { get { return GetStringFromINI("InstallProducts"); } }
        public static string StrInstallFail { get { return GetStringFromINI("Failed"); } }
        public static string StrInstallSucceed { get { return GetStringFromINI("Successfully"); } }
        public static string StrLanchZALDELIX { get { return GetStringFromINI("LaunchAfterInstall"); } }
        public static string StrComplete { get { return GetStringFromINI("Finish"); } }
        public static string StrSpecialEdition { get { return GetStringFromINI("SpecialEdition"); } }
        /// <summary>
        /// Like the others, passes its key straight to the wrapper with no fallback text of its
        /// own.
        /// </summary>
        public static string StrUI { get { return GetStringFromINI("UI"); } }

    }
}
