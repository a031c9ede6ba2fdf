/*
 * Event data for objects being added to a selection. It wraps two native id arrays: the newly
 * added objects, created with the flag set to true and exposed as AddedObjects, and the current
 * selection, created with the flag false and exposed as Selection. The flags int is cast to
 * SelectionFlags. Disposing disposes both wrappers and clears the service pointer, so neither set
 * should be read after Dispose.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed class SelectionAddedEventArgs : EventArgs, IDisposable {
    // Fields
    private SelectionSetEventContextMarshalled mSSetEvent;
    private SelectionFlags mSelFlags;
    private SelectionSetEventContextMarshalled mSSetEventCtxt;
    private unsafe ZcEdSelectionSetService* mSSetService;

    // Methods
    unsafe internal SelectionAddedEventArgs(int ssetFlags, ZcEdSelectionSetService* ssetService, NativeObjectIdArray* objIds, NativeObjectIdArray* subSSet) {
        // Despite its name, this field holds the added objects, built from subSSet, not from
        // objIds.
        mSSetEvent = new SelectionSetEventContextMarshalled(subSSet, ssetService, true);
        mSelFlags = (SelectionFlags) ssetFlags;
        mSSetEventCtxt = new SelectionSetEventContextMarshalled(objIds, ssetService, false);
        mSSetService = ssetService;
    }

    unsafe private void DisposeImpl() {
		IDisposable disposable;
		IDisposable disposable2;
		// The added-objects wrapper is disposed first, then the selection wrapper; the service
		// pointer is only nulled, never freed.
		disposable = this.mSSetEvent;
		if ((disposable != null)) {
			disposable.Dispose();
		}
		disposable2 = this.mSSetEventCtxt;
		if ((disposable2 != null)) {
			disposable2.Dispose();
		}
		this.mSSetService = null;
    }

    protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
		if (disposing) {
			this.DisposeImpl();
		}
    }

    public void Dispose() {
		this.Dispose(true);
		GC.SuppressFinalize(this);
    }

    // Properties
    public SelectionSet AddedObjects {
    	get {
            return this.mSSetEvent;
        }
    }
    
    public SelectionFlags Flags {
    	get {
            return this.mSelFlags;
        }
    }

	public SelectionSet Selection {
    	get {
            return this.mSSetEventCtxt;
        }
    }
}
}
