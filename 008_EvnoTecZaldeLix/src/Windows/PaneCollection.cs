/*
 * Presents the panes of a native status bar as a non-generic IList of Pane. The object keeps only
 * the status bar pointer it is built with. Its explicit IList members check the argument for null
 * and type, then hand it to the typed Add, IndexOf, Insert, Remove, and indexer. Enumeration
 * passes the same pointer to StatusBarEnumeratorImpl with false, where the tray item collection
 * passes true.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
    public sealed partial class PaneCollection : IList
    {
        /// <summary>
        /// Stores the native status bar pointer. Every enumerator this collection creates is given
        /// the same pointer.
        /// </summary>
        internal unsafe PaneCollection(ZcApStatusBar* impl)
        {
            this.m_ZcAstatusbarImpl = impl;
        }

        /// <summary>
        /// Copies this[0] through this[Count - 1] into a, starting at index. For example, with
        /// Count 3 and index 2, it writes a[2], a[3], and a[4]. If the array is too short, the
        /// write throws IndexOutOfRangeException.
        /// </summary>
        public void CopyTo(Pane[] a, int index)
        {
            int i = 0;
            // The guard is needed because do-while runs its body before testing. Without it, an
            // empty collection would still read this[0].
            if (0 < this.Count)
            {
                do
                {
                    a[i + index] = this[i];
                    i++;

                }
                while (i < this.Count);
            }
        }

        /// <summary>
        /// The false argument is what distinguishes pane enumeration from tray item enumeration
        /// over the same status bar.
        /// </summary>
        public unsafe IEnumerator GetEnumerator()
        {
            return new StatusBarEnumeratorImpl(this.m_ZcAstatusbarImpl, false);
        }

        /// <summary>
        /// Uses Array.SetValue, so any array whose element type can hold a Pane, such as object[],
        /// works. An incompatible element type throws InvalidCastException.
        /// </summary>
        void ICollection.CopyTo(Array a, int index)
        {
            int i = 0;
            if (0 < this.Count)
            {
                do
                {
                    a.SetValue(this[i], i + index);
                    i++;
                }
                while (i < this.Count);
            }
        }

        /// <summary>
        /// Rejects null with ArgumentNullException. A non-wrapper value throws InvalidCastException
        /// at the cast to DisposableWrapper, and any other wrapper type throws it at the cast to
        /// Pane. Returns whatever the typed Add returns.
        /// </summary>
        int IList.Add(object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            if ((DisposableWrapper)value == null)
            {
                throw new InvalidCastException();
            }
            return this.Add((Pane)value);
        }

        /// <summary>
        /// The getter returns the typed indexer's Pane as an object. The setter rejects null and
        /// throws InvalidCastException for a value that is not a Pane.
        /// </summary>
        object IList.this[int index]
        {
            get
            {
                return this[index];
            }
			set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
				Pane a = (Pane)value;
                if (a == null)
                {
                    throw new InvalidCastException();
                }
                this[index] = a;
            }
        }

        /// <summary>
        /// A null value throws ArgumentNullException rather than producing an index. A non-Pane
        /// value throws at the cast.
        /// </summary>
        int IList.IndexOf(object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            Pane a = (value == null) ? null : ((Pane)value);
			if (a == null)
            {
                throw new InvalidCastException();
            }
            return this.IndexOf(a);
        }

        /// <summary>
        /// Same null and type checks as Add, then delegates to the typed Insert at the given index.
        /// </summary>
        void IList.Insert(int index, object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            Pane pane = (value == null) ? null : ((Pane)value);
            if (pane == null)
            {
                throw new InvalidCastException();
            }
            this.Insert(index, pane);
        }

        /// <summary>
        /// Checks run in this order: null throws ArgumentNullException; a non-Pane value throws
        /// InvalidCastException at the cast inside the Contains call; a Pane that is not in the
        /// collection throws InvalidOperationException. Only then is the typed Remove reached.
        /// </summary>
        void IList.Remove(object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            if (!this.Contains((Pane)value))
            {
                throw new InvalidOperationException();
            }
            Pane pane = (value == null) ? null : ((Pane)value);
            if (pane == null)
            {
                throw new InvalidCastException();
            }
            this.Remove(pane);
        }

		/// <summary>
		/// Reports no synchronization. Because SyncRoot is null, lock(SyncRoot) throws
		/// ArgumentNullException.
		/// </summary>
		public bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        public object SyncRoot
        {
            get
            {
                return null;
            }
        }

		/// <summary>
		/// Both IsFixedSize and IsReadOnly report false, telling callers that adding, inserting,
		/// removing, and setting items are allowed.
		/// </summary>
		public bool IsFixedSize
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

		public bool IsReadOnly
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Raw native status bar pointer; it is the collection's only state.
        /// </summary>
        private unsafe ZcApStatusBar* m_ZcAstatusbarImpl;
    }
}
