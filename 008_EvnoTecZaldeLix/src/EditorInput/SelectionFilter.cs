/*
 * A selection filter held as an array of TypedValue, given directly by callers or copied out of a
 * native resbuf.
 */
using System;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed class SelectionFilter {
		public SelectionFilter(TypedValue[] value) {
			// The caller's array is kept as is, not copied, so later edits to it change this
			// filter.
			this.mTypedVal = value;
		}

		unsafe internal SelectionFilter(resbuf* resBuf) {
			TypedValue[] array;
			if ((resBuf != null)) {
				IntPtr pResbuf = new IntPtr(resBuf);
				// The resbuf is read into a new managed array through ResultBuffer.Create with
				// false, and a null resbuf gives a null filter.
				array = ResultBuffer.Create(pResbuf, false).AsArray();
			}
			else {
				array = null;
			}
			this.mTypedVal = array;
		}

		public TypedValue[] GetFilter() {
			return this.mTypedVal;
		}

		// Fields
		private TypedValue[] mTypedVal;
	}
}
