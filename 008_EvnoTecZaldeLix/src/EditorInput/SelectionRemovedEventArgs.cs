/*
 * Event data for objects being removed from a selection. The removed objects, created with the
 * flag set to true, and the remaining selection, created with the flag false, are each wrapped in
 * a SelectionSetEventContextMarshalled. Two native int array pointers are stored alongside them.
 * Disposing disposes both wrappers, removed objects first, and clears the stored pointers without
 * freeing them.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.EditorInput {
    
	public sealed class SelectionRemovedEventArgs : EventArgs, IDisposable {
		// Fields
		private SelectionFlags mSelMode;
		private unsafe NativeIntArray* mpIntArr;
		private unsafe NativeSubIntArray* mpSubIntArr;
		private SelectionSetEventContextMarshalled mDelObjs;
		private SelectionSetEventContextMarshalled mSelSetEvent;

		// Methods
		unsafe internal SelectionRemovedEventArgs(int ssetModes, ZcEdSelectionSetService* ssetService, NativeObjectIdArray* ssObjIds, NativeObjectIdArray* subSSObjIds, NativeIntArray* intArray, NativeSubIntArray* subIntArray) {
			this.mSelMode = (SelectionFlags) ssetModes;
			this.mSelSetEvent = new SelectionSetEventContextMarshalled(ssObjIds, ssetService, false);
			// RemovedObjects comes from subSSObjIds and Selection from ssObjIds, so the argument
			// order decides which set is which.
			this.mDelObjs = new SelectionSetEventContextMarshalled(subSSObjIds, ssetService, true);
			this.mpIntArr = intArray;
			this.mpSubIntArr = subIntArray;
		}

		unsafe private void DisposeImpl() {
		IDisposable disposable, disposable2;
			disposable = this.mDelObjs;
			if ((disposable != null)) {
				disposable.Dispose();
			}
			disposable2 = this.mSelSetEvent;
			if ((disposable2 != null)) {
				disposable2.Dispose();
			}
			// The native arrays are only forgotten here; their memory is left to its native owner.
			this.mpIntArr = null;
			this.mpSubIntArr = null;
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
		public SelectionFlags Flags {
			get {
				return this.mSelMode;
			}
		}

		public SelectionSet RemovedObjects {
			get {
				return this.mDelObjs;
			}
		}

		public SelectionSet Selection {
			get {
				return this.mSelSetEvent;
			}
		}
	}
}
