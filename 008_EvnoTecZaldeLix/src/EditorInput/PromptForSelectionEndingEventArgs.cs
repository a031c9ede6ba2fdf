/*
 * Event data for the end of a selection prompt. The flags arrive as a raw int and are cast to
 * SelectionFlags; the native object id array is wrapped in a SelectionSetEventContextMarshalled
 * that Selection exposes. Disposing disposes that wrapper and clears the service pointer.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.EditorInput {
	
	public sealed class PromptForSelectionEndingEventArgs : EventArgs, IDisposable {
		// Fields
		private SelectionFlags mSelFlags;
		private SelectionSetEventContextMarshalled mSSetEvent;
		private unsafe ZcEdSelectionSetService* mpSSetService;

		// Methods
		unsafe internal PromptForSelectionEndingEventArgs(Zcad.PromptStatus promptStatus, int flags, ZcEdSelectionSetService* ssetService, NativeObjectIdArray* objIds) {
			this.mSelFlags = (SelectionFlags) flags;
			// The wrapper shares the same service pointer that is stored below.
			this.mSSetEvent = new SelectionSetEventContextMarshalled(objIds, ssetService, false);
			this.mpSSetService = ssetService;
		}

		unsafe private void DisposeImpl() {
		IDisposable disposable;
			// The wrapper is disposed before the service pointer is cleared, so Selection must not
			// be used after Dispose.
			disposable = this.mSSetEvent;
			if ((disposable != null)) {
				disposable.Dispose();
			}
			this.mpSSetService = null;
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
				return this.mSelFlags;
			}
		}

		public SelectionSet Selection {
			get {
				return this.mSSetEvent;
			}
		}
	}
}
