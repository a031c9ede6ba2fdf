/*
 * Event data that carries the PromptSelectionResult of a finished selection prompt.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed class PromptSelectionResultEventArgs : EventArgs {
		// Fields
		private PromptSelectionResult mSelResult;

		internal PromptSelectionResultEventArgs(PromptSelectionResult selResult) {
			this.mSelResult = selResult;
		}

		// Properties
		public PromptSelectionResult Result {
			get {
				return this.mSelResult;
			}
		}
	}
}
