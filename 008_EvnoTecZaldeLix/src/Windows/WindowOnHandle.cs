using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// Defines a window that wraps an already existing window handle.
	/// </summary>
	internal class WindowOnHandle : Window
	{
        /// <summary>
        /// Creates a window for the given existing window handle.
        /// </summary>
		public unsafe WindowOnHandle(HWND__* hWnd) : base(hWnd, false)
		{
		}

		/// <summary>
		/// Here the wrapped pointer is a window handle, not a CWnd, so it is converted through CWnd_FromHandle
		/// on every call.
		/// </summary>
		internal override unsafe CWnd* GetWnd()
		{
			return Module1.CWnd_FromHandle((HWND__*)base.UnmanagedObject.ToPointer());
		}

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// Both branches forward the flag unchanged to the base Dispose.
			if (disposing)
			{
				base.Dispose(true);
				return;
			}
			base.Dispose(false);
		}
	}
}
