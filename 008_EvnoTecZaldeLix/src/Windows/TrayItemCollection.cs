/*
 * Presents the tray items of a native status bar as a non-generic IList of TrayItem. The object
 * keeps only the status bar pointer it is built with. Its explicit IList members check the
 * argument for null and type, then hand it to the typed Add, IndexOf, Insert, Remove, and indexer.
 * Enumeration uses StatusBarEnumeratorImpl over the same pointer, with true marking tray items,
 * where the pane collection passes false.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
    public sealed partial class TrayItemCollection : IList
    {
        /// <summary>
        /// Stores the native status bar pointer. Each enumerator this collection creates receives
        /// the same pointer.
        /// </summary>
        internal unsafe TrayItemCollection(ZcApStatusBar* impl)
        {
            this.m_ZcAstatusbarImpl = impl;
        }

        /// <summary>
        /// Copies this[0] through this[Count - 1] into a, starting at index. For example, Count 2
        /// with index 1 fills a[1] and a[2]. If the array is too short, the write throws
        /// IndexOutOfRangeException.
        /// </summary>
        public void CopyTo(TrayItem[] a, int index)
        {
			int i = 0;
            // The do-while body runs before its test, so this guard keeps an empty collection from
            // reading this[0].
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
        /// Passes true to the enumerator; this flag is the only difference from pane enumeration.
        /// </summary>
        public unsafe IEnumerator GetEnumerator()
        {
            return new StatusBarEnumeratorImpl(this.m_ZcAstatusbarImpl, true);
        }

        /// <summary>
        /// Array.SetValue lets any array that can hold a TrayItem, such as object[], be filled. An
        /// incompatible element type throws InvalidCastException.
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
        /// Null throws ArgumentNullException. A non-wrapper value throws InvalidCastException at
        /// the DisposableWrapper cast, and another wrapper type throws it at the TrayItem cast.
        /// Returns the typed Add's result.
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
            return this.Add((TrayItem)value);
        }

        /// <summary>
        /// The getter returns the typed item as an object. The setter rejects null, and the
        /// TrayItem cast throws for any other type.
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
                TrayItem a = (TrayItem)value;
                if (a == null)
                {
                    throw new InvalidCastException();
                }
                this[index] = a;
            }
        }

        /// <summary>
        /// A null value throws instead of yielding an index, and a non-TrayItem value throws at the
        /// cast.
        /// </summary>
        int IList.IndexOf(object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            TrayItem a = (value == null) ? null : ((TrayItem)value);
            if (a == null)
            {
                throw new InvalidCastException();
            }
            return this.IndexOf(a);
        }

        /// <summary>
        /// Same null and type checks as Add, then delegates to the typed Insert.
        /// </summary>
        void IList.Insert(int index, object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            TrayItem trayItem = (value == null) ? null : ((TrayItem)value);
            if (trayItem == null)
            {
                throw new InvalidCastException();
            }
            this.Insert(index, trayItem);
        }

        /// <summary>
        /// Checks run in this order: null throws ArgumentNullException; a non-TrayItem value throws
        /// InvalidCastException at the cast passed to Contains; an item that is not present throws
        /// InvalidOperationException. Only then does the typed Remove run.
        /// </summary>
        void IList.Remove(object value)
        {
            if (value == null)
            {
                throw new ArgumentNullException();
            }
            if (!this.Contains((TrayItem)value))
            {
                throw new InvalidOperationException();
            }
            TrayItem trayItem = (value == null) ? null : ((TrayItem)value);
            if (trayItem == null)
            {
                throw new InvalidCastException();
            }
            this.Remove(trayItem);
        }

        /// <summary>
        /// No synchronization is offered. SyncRoot is null, so locking on it throws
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
        /// IsFixedSize and IsReadOnly both report false, so callers may add, insert, remove, and
        /// set items.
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
