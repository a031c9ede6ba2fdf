/*
 * Wraps a registry key handle as a configuration section with a read-only flag; the disposing and
 * non-disposing paths both release the handle through Close.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.ApplicationServices;

internal sealed partial class ConfigurationSectionOnRegistry : IConfigurationSection
{
	public unsafe ConfigurationSectionOnRegistry(HKEY__* hKey, bool readOnly)
	{
		this.mhKey = hKey;
		this.mRdOnly = readOnly;
	}

	public bool IsReadOnly
	{
		get
		{
			return this.mRdOnly;
		}
	}

	public unsafe void Close()
	{
		HKEY__* ptr = this.mhKey;
		if (ptr != null)
		{
			// A nonzero result means the close failed, and the exception is thrown before the
			// handle is cleared, so the handle stays set.
			if (Module1.RegCloseKey(ptr) != 0)
			{
				Marshal.ThrowExceptionForHR(Marshal.GetHRForLastWin32Error());
			}
			// Clearing the handle makes any later Close, including the one Dispose makes, do
			// nothing.
			this.mhKey = null;
		}
	}

	[HandleProcessCorruptedStateExceptions]
	protected void Dispose(bool disposing)
	{
		if (disposing)
		{
			this.OnDispose();
		}
		else
		{
			this.OnFinalize();
		}
	}

	private void OnFinalize()
	{
		this.Close();
	}

	private void OnDispose()
	{
		this.Close();
	}

	private void throwErrorIfReadOnly()
	{
		if (this.mRdOnly)
		{
			throw new InvalidOperationException("The object is read-only.");
		}
	}

	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}

	private unsafe HKEY__* mhKey;

	private bool mRdOnly;
}
