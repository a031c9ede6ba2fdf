/*
 * The outcome of a selection prompt. NormalInit maps the native result code to a PromptStatus,
 * with unknown codes becoming Error, and only a result that maps to OK gets a
 * SelectionSetDelayMarshalled built from the native data. For every other status Value is null.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed class PromptSelectionResult {
		// Fields
		private PromptStatus mPromptStatus;
		private SelectionSet mSSet;

		unsafe internal PromptSelectionResult(int result, NativeObjectIdArray* objectIds) {
			this.NormalInit(result);
			if ((result == 0x13ec)) {
				this.mSSet = new SelectionSetDelayMarshalled(objectIds);
			}
		}

		unsafe internal PromptSelectionResult(int result, SSet* sset) {
			this.NormalInit(result);
			if ((result == 0x13ec)) {
				// After the wrapper is built from the native name, the name's first two ints are
				// set to zero.
				this.mSSet = new SelectionSetDelayMarshalled((int*) sset);
				int* name = (int*) sset;
				name[1] = 0;
				name[0] = 0;
			}
		}

		private void NormalInit(int result) {
			this.mPromptStatus = PromptStatus.Error;
			if ((result != -5002)) {
				switch (result) {
					case 0x1388:
						this.mPromptStatus = PromptStatus.None;
						break;
					case 0x13a3:
						this.mPromptStatus = PromptStatus.Modeless;
						break;
					case 0x13ec:
						this.mPromptStatus = PromptStatus.OK;
						break;
				}
			}
			else {
				this.mPromptStatus = PromptStatus.Cancel;
			}
		}

		public string ToString(IFormatProvider provider) {
			// Gives "(status,set)"; the set is formatted by its own ToString, and a null set
			// yields an empty second field.
			return string.Format(provider, "({0},{1})", new object[] { this.mPromptStatus, this.mSSet });
		}

		public sealed override string ToString() {
			return this.ToString(null);
		}

		// Properties
		public PromptStatus Status {
			get {
				return this.mPromptStatus;
			}
		}

		public SelectionSet Value {
			get {
				return this.mSSet;
			}
		}
	}
}
