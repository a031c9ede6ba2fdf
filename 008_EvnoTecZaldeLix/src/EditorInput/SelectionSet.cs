/*
 * Abstract base for selection sets: subclasses supply Count, the indexer, enumeration and object
 * ids, and this class builds copying, formatting and disposal on top of them. FromObjectIds wraps
 * managed ids in a SelectionSetDelayMarshalled. The base Dispose does nothing, so any release of
 * native data rests on a subclass override of Dispose(bool).
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Text;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.EditorInput {
	public abstract partial class SelectionSet : ICollection, IDisposable {
		unsafe internal ZdsName GetZdsNameCopy() {
			return this.GetZdsName();
		}

		protected SelectionSet() {
		}

		virtual public void CopyTo(SelectedObject[] arr, int index) {
			int num = 0;
			if (0 < this.Count) {
				do {
					// Count is read again on each pass, and the target needs Count slots from
					// index onward or the write throws.
					arr[num + index] = this[num];
					num++;
				}
				while (num < this.Count);
			}
		}

		virtual public void CopyTo(Array arr, int index) {
			int num = 0;
			if (0 < this.Count) {
				do {
					arr.SetValue(this[num], num + index);
					num++;
				}
				while (num < this.Count);
			}
		}

		abstract public IEnumerator GetEnumerator();

		abstract public ObjectId[] GetObjectIds();

		public static SelectionSet FromObjectIds(ObjectId[] ids) {
			// A null array gives a null set instead of an empty one.
			if ((ids == null)) {
				return null;
			}
			return new SelectionSetDelayMarshalled(ids);
		}

		public string ToString(IFormatProvider provider) {
			int num;
			StringBuilder builder = new StringBuilder();
			builder.Append("(");
			num = 0;
			if (0 < this.Count) {
				do {
					// Items are joined without any separator, so two objects give "(" followed by
					// both texts back to back, then ")".
					builder.Append(this[num].ToString(provider));
					num++;
				}
				while (num < this.Count);
			}
			builder.Append(")");
			return builder.ToString();
		}

		public override string ToString() {
			return this.ToString(null);
		}

		// Properties
		virtual public bool IsSynchronized {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return false;
			}
		}

		abstract public int Count {
			get;
		}

		virtual public object SyncRoot {
			get {
				return null;
			}
		}

		abstract public SelectedObject this[int index] {
			get;
		}

		// Methods
		virtual protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
		}

		public void Dispose() {
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
