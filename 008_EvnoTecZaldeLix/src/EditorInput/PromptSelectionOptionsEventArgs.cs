/*
 * Event data for a selection prompt that is about to run: the options in use, plus the points and
 * filter converted from native data once at construction.
 */
using System;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed class PromptSelectionOptionsEventArgs : EventArgs {
		// Fields
		private SelectionFilter mSelFltr;
		private PromptSelectionOptions mSelOptions;
		private Point3d[] mPts;

		unsafe internal PromptSelectionOptionsEventArgs(PromptSelectionOptions selOptions, NativePoint3dArray* pts, resbuf* resbuffer) {
			this.mSelOptions = selOptions;
			// Converted once; GetPoints returns this same array each time, so a caller's changes
			// to it are seen by later callers.
			this.mPts = NativeHelpers.ToPoint3dArray(pts);
			// A null resbuf gives a filter whose GetFilter returns null.
			this.mSelFltr = new SelectionFilter(resbuffer);
		}

		public Point3d[] GetPoints() {
			return this.mPts;
		}

		// Properties
		public SelectionFilter Filter {
			get {
				return this.mSelFltr;
			}
		}

		public PromptSelectionOptions Options {
			get {
				return this.mSelOptions;
			}
		}
	}
}
