/*
 * Ties the floating-window hook to a WPF Window: the hook is disabled once the window's Win32
 * source is initialized and enabled again when the window closes.
 */
using System;
using System.Windows;
using EvnoTec.ZaldeLix.Runtime;
using System.Windows.Interop;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using System.Runtime.CompilerServices;

internal class FloatingWindowsHookWPF : FloatingWindowsHook
{
	public FloatingWindowsHookWPF(System.Windows.Window form) : base(form)
	{
	}

	protected override void HookEvents()
	{
		System.Windows.Window window = (System.Windows.Window)this.TargetWindow;
		if (null != window)
		{
			// SourceInitialized fires once the window's native handle exists, earlier than Loaded.
			window.SourceInitialized += this.OnFormLoad;
		    window.Closed += this.OnFormClosed;
		}
	}

	protected override void UnhookEvents()
	{
		// Removes the same handlers HookEvents added, so the window stops calling into this hook.
		System.Windows.Window window = (System.Windows.Window)this.TargetWindow;
		if (null != window)
		{
			window.SourceInitialized -= this.OnFormLoad;
			window.Closed -= this.OnFormClosed;
		}
	}

	public void OnFormClosed(object sender, EventArgs e)
	{
		this.Enable();
	}

	public void OnFormLoad(object sender, EventArgs e)
	{
		this.Disable();
	}
}
