/*
 * Exposes a stored native window pointer through the IWin32Window interface by returning it,
 * unchanged, as an IntPtr from Handle.
 */
using System;
using System.Windows.Forms;

namespace Microsoft.VisualC.MFC
{
	public class CWin32Window : IWin32Window
	{
		private unsafe HWND__* m_hWnd;

		public unsafe virtual IntPtr Handle => (IntPtr)(void*)m_hWnd;

		public unsafe CWin32Window(HWND__* hWnd)
		{
			m_hWnd = hWnd;
		}
	}
}
