/*
 * Holds the settings for a save-file dialog: title, default name, extension, dialog name, and
 * option flags. The constructor turns each null string into an empty one, so the stored strings
 * are never null. ShowDialog converts ShowModal's bool into a DialogResult, and Filename exposes
 * the stored file name.
 */
using System;
using System.Windows.Forms;

namespace EvnoTec.ZaldeLix.Windows
{
    public sealed partial class SaveFileDialog
    {
        /// <summary>
        /// Each null string argument becomes "", and flags are stored as given. m_Sfile starts as
        /// "", so Filename returns an empty string until something assigns it.
        /// </summary>
        public SaveFileDialog(string title, string defaultName, string extension, string dialogName, SaveFileDialog.SaveFileDialogFlags flags)
        {
            if (title != null)
            {
                this.m_Stitle = title;
            }
            else
            {
                this.m_Stitle = "";
            }
            if (defaultName != null)
            {
                this.m_SdefaultName = defaultName;
            }
            else
            {
                this.m_SdefaultName = "";
            }

            if (extension != null)
            {
                this.m_Sext = extension;
            }
            else
            {
                this.m_Sext = "";
            }
            if (dialogName != null)
            {
                this.m_SdialogName = dialogName;
            }
            else
            {
                this.m_SdialogName = "";
            }
            this.m_SFDFflags = flags;
            this.m_Sfile = "";
        }

        /// <summary>
        /// Only two outcomes: ShowModal true gives OK, anything else gives Cancel.
        /// </summary>
        public DialogResult ShowDialog()
        {
            bool flag = true;
            DialogResult i;
            if (this.ShowModal() != flag)
            {
                i = DialogResult.Cancel;
            }
            else
            {
                i = DialogResult.OK;
            }
            return i;
        }



		/// <summary>
		/// Read-only view of m_Sfile; it is never null after construction.
		/// </summary>
		public string Filename
        {
            get
            {
                return this.m_Sfile;
            }
        }

        private string m_SdefaultName;

        private string m_SdialogName;

        private string m_Sext;

        /// <summary>
        /// Holds the selected path; the constructor initializes it to "".
        /// </summary>
        private string m_Sfile;

        /// <summary>
        /// Option bits stored unchanged from the constructor.
        /// </summary>
        private SaveFileDialog.SaveFileDialogFlags m_SFDFflags;

        private string m_Stitle;

        /// <summary>
        /// Option bits for the dialog. No member is 0, and bits 1, 2, and 8 are unused, so a value
        /// of 0 means no options. Members are combined with |; for example, AllowAnyExtension |
        /// DoNotWarnIfFileExist is 36.
        /// </summary>
        [Flags]
        public enum SaveFileDialogFlags
        {
            AllowAnyExtension = 4,

            DefaultIsFolder = 16,

            DoNotTransferRemoteFiles = 64,

            DoNotWarnIfFileExist = 32,

            ForceDefaultFolder = 256,

            NoFtpSites = 512,

            NoShellExtensions = 1024,

            NoUrls = 128
        }
    }
}
