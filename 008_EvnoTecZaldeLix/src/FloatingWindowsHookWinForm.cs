/*
 * Ties the floating-window hook to a Windows Forms Form: Load disables the hook and Closed enables
 * it again, and UnhookEvents removes both handlers.
 */
using System;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using System.Runtime.CompilerServices;

internal class FloatingWindowsHookWinForm : FloatingWindowsHook
{
	public FloatingWindowsHookWinForm(Form form) : base(form)
	{
	}

	protected override void HookEvents()
	{
		// The cast throws InvalidCastException if the stored target is not a Form; a null target
		// skips hooking.
		Form form = (Form)this.TargetWindow;
		if (null != form)
		{
			form.Load += this.OnFormLoad;
		    form.Closed += this.OnFormClosed;
		}
	}

	protected override void UnhookEvents()
	{
		Form form = (Form)this.TargetWindow;
		if (null != form)
		{
			form.Load -= this.OnFormLoad;
			form.Closed -= this.OnFormClosed;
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
