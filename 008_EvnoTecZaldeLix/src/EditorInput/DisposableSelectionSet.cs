/*
 * Keeps the ZdsName taken from a SelectionSetDelayMarshalled and runs DisposeImpl only on an
 * explicit Dispose, after which finalization is suppressed.
 */
using System;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed partial class DisposableSelectionSet : IDisposable {
		// Fields
		private ZdsName mZdsName;

		// Methods
		public DisposableSelectionSet(SelectionSetDelayMarshalled selectionSet) {
			this.mZdsName = selectionSet.Name;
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
	}
}
