using System;
using System.Windows;
using System.Windows.Interop;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
	/// <summary>
	/// Provides event information for the <see cref="E:EvnoTec.ZaldeLix.ApplicationServices.Workstation.PreTranslateMessage" /> event.
	/// </summary>
	public sealed class PreTranslateMessageEventArgs : EventArgs
	{
		/// <summary>
		/// Gets and sets the Win32 message details.
		/// 
		/// Message A win32 message. The Hwnd field indicates which window the message was originally sent to. This will either be the WindowHandle of Zrx or one of its child windows. The LParam, WParam and Msg fields give the detailed information about what happened.
		/// </summary>
		public MSG Message
		{
			get
			{
				return this.mMessage;
			}
			set
			{
				this.mMessage = value;
			}
		}

		/// <summary>
		/// Gets and sets whether the Windows message is handled by ZRX.
		/// Set the property if you want to handle the message in .NET.
		/// If the value is set to false which means ZRX will handle it further.
		/// </summary>
		public bool Handled
		{
			get
			{
				return this.mbIsHandled;
			}
			set
			{
				this.mbIsHandled = value;
			}
		}

		/// <summary>
		/// Handled starts as false, so a message passes on unless a handler sets it to true.
		/// </summary>
		internal PreTranslateMessageEventArgs(MSG message)
		{
			this.mMessage = message;
			this.mbIsHandled = false;
		}

		private MSG mMessage;

		private bool mbIsHandled;
	}
}
