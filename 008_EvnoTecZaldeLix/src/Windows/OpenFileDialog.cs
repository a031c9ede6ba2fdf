/*
 * Holds the settings for a file-open dialog and the names chosen in it. The constructor replaces
 * each null string with an empty string. mFileNames starts as null, and Filename reads it.
 * ShowDialog turns the bool result of ShowModal into a DialogResult.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.Windows;
namespace EvnoTec.ZaldeLix.Windows
{
	public sealed partial class OpenFileDialog
	{
		/// <summary>
		/// Bit flags that can be combined with OR. Each member is a distinct single bit, so no two
		/// members overlap.
		/// </summary>
		[Flags]
		public enum OpenFileDialogFlags : int
		{
			AllowAnyExtension = 0x4,
			SearchPathW = 0x8,
			DefaultIsFolder = 0x10,
			NoUrls = 0x80,
			ForceDefaultFolder = 0x100,
			DoNotTransferRemoteFiles = 0x40,
			NoFtpSites = 0x200,
			NoShellExtensions = 0x400,
			AllowFoldersOnly = 0x800,
			AllowMultiple = 0x1000
		}

		private string m_SdefaultName;

		private string m_SdialogName;

		private string m_Sext;

		private string[] mFileNames;

		private OpenFileDialogFlags m_OFDFflags;

		private string m_Stitle;

		public string Filename
		{
			get
			{
				// Returns an empty string while no names are stored. After that it returns element
				// 0 with no length check, so it relies on the stored array being non-empty.
				return ((mFileNames == null) ? "" : mFileNames[0]);
			}
		}

		public OpenFileDialog(string title, string defaultName, string extension, string dialogName, OpenFileDialogFlags flags)
		{
			if (title != null)
			{
				m_Stitle = title;
			}
			else
			{
				m_Stitle = "";
			}
			if (defaultName != null)
			{
				m_SdefaultName = defaultName;
			}
			else
			{
				m_SdefaultName = "";
			}
			if (extension != null)
			{
				m_Sext = extension;
			}
			else
			{
				m_Sext = "";
			}
			if (dialogName != null)
			{
				m_SdialogName = dialogName;
			}
			else
			{
				m_SdialogName = "";
			}
			m_OFDFflags = flags;
			// Null means no selection has been stored yet.
			mFileNames = null;
		}

		/// <summary>
		/// Returns the stored array itself, not a copy, and returns null before any selection. A
		/// caller that edits the array also changes what Filename returns.
		/// </summary>
		public string[] GetFilenames()
		{
			return mFileNames;
		}

		public DialogResult ShowDialog()
		{
			DialogResult dR;
			// A true result maps to OK. Any other result maps to Cancel.
			if (ShowModal())
			{
				dR = DialogResult.OK;
				return dR;
			}
			dR = DialogResult.Cancel;
			return dR;
		}
	}
}
