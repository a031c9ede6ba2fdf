/*
 * Base for hooks that attach to a floating form: the constructor marks the hook enabled, stores
 * the form and then calls the subclass's HookEvents.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using EvnoTec.ZaldeLix.Runtime;

internal abstract partial class FloatingWindowsHook : IDisposable
{
	public FloatingWindowsHook(object form)
	{
		this.m_bEnabled = true;
		this.m_form = form;
		this.HookEvents();
	}

    protected object TargetWindow => this.m_form;

	/// <summary>
	/// Dispose(false) does nothing; only the disposing path runs DisposeManaged.
	/// </summary>
	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
	{
		if (disposing)
		{
			this.DisposeManaged();
		}
	}

	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected abstract void HookEvents();

	protected abstract void UnhookEvents();

	private bool m_bEnabled;

	private object m_form;
}
