/*
 * Event data for the end of an entity prompt: it carries the PromptEntityResult and a native
 * selection set service pointer, and disposing only clears that pointer.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed class PromptForEntityEndingEventArgs : EventArgs, IDisposable {
		// Fields
		private PromptEntityResult mEntRet;
		private unsafe ZcEdSelectionSetService* mpSSetService;

		unsafe internal PromptForEntityEndingEventArgs(PromptEntityResult entRet, ZcEdSelectionSetService* ssetService) {
			this.mEntRet = entRet;
			this.mpSSetService = ssetService;
		}

		unsafe private void DisposeImpl() {
			// The pointer is set to null here and not freed, so this object never releases the
			// native service.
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
		public PromptEntityResult Result {
			get {
				return this.mEntRet;
			}
		}
	}
}
