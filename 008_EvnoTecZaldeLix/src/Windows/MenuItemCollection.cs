/*
 * Presents the item list of a Menu as a typed IList without holding any items itself. Every read
 * and write goes straight to the owner's m_ALmenuItems list, so a change made here is a change to
 * the owner's menu, and the owner's changes show here at once. The typed members take MenuItem.
 * The explicit IList members accept any object. The typed indexer and the typed CopyTo cast each
 * element back to MenuItem.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
namespace EvnoTec.ZaldeLix.Windows
{
	public sealed class MenuItemCollection : IList
	{
		/// <summary>
		/// The owner whose list all members use. It is set only by the constructor.
		/// </summary>
		internal Menu mZwowner;

		public int Count
		{
			get
			{
				return mZwowner.m_ALmenuItems.Count;
			}
		}

		public MenuItem this[int index]
		{
			get
			{
				return (MenuItem)mZwowner.m_ALmenuItems[index];
			}
			set
			{
				mZwowner.m_ALmenuItems[index] = value;
			}
		}

		public bool IsSynchronized
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// Reports the list as unsynchronized, and SyncRoot below offers no lock object.
				// Callers that share the list across threads have to lock on some other object.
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
		/// Untyped view of the same slot. The setter stores any object, not only a MenuItem.
		/// </summary>
		object System.Collections.IList.this[int index]
		{
			get
			{
				return mZwowner.m_ALmenuItems[index];
			}
			set
			{
				mZwowner.m_ALmenuItems[index] = value;
			}
		}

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

		public MenuItemCollection(Menu owner)
		{
			mZwowner = owner;
		}

		public int Add(MenuItem p)
		{
			return mZwowner.m_ALmenuItems.Add(p);
		}

		public void Clear()
		{
			mZwowner.m_ALmenuItems.Clear();
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool Contains(MenuItem p)
		{
			return mZwowner.m_ALmenuItems.Contains(p);
		}

		public void CopyTo(MenuItem[] a, int index)
		{
			// Stops when either the items or the room left in the array runs out, so a short array
			// is filled partly and no exception is raised. Example: Count 5, a.Length 4, index 2
			// copies items 0 and 1 into a[2] and a[3].
			for (int i = 0; i < Count && i + index < a.Length; i++)
			{
				MenuItem dmi = (MenuItem)mZwowner.m_ALmenuItems[i];
				a[i + index] = dmi;
			}
		}

		public IEnumerator GetEnumerator()
		{
			return mZwowner.m_ALmenuItems.GetEnumerator();
		}

		/// <summary>
		/// Unlike the typed CopyTo, this passes the whole call to the owner's list, so the bounds
		/// rules are that list's rules.
		/// </summary>
		void System.Collections.ICollection.CopyTo(Array a, int index)
		{
			mZwowner.m_ALmenuItems.CopyTo(a, index);
		}

		int System.Collections.IList.Add(object value)
		{
			return mZwowner.m_ALmenuItems.Add(value);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		bool System.Collections.IList.Contains(object value)
		{
			return mZwowner.m_ALmenuItems.Contains(value);
		}

		int System.Collections.IList.IndexOf(object value)
		{
			return mZwowner.m_ALmenuItems.IndexOf(value);
		}

		void System.Collections.IList.Insert(int index, object value)
		{
			mZwowner.m_ALmenuItems.Insert(index, value);
		}

		void System.Collections.IList.Remove(object value)
		{
			mZwowner.m_ALmenuItems.Remove(value);
		}

		public int IndexOf(MenuItem p)
		{
			return mZwowner.m_ALmenuItems.IndexOf(p);
		}

		public void Insert(int index, MenuItem p)
		{
			mZwowner.m_ALmenuItems.Insert(index, p);
		}

		public void Remove(MenuItem value)
		{
			mZwowner.m_ALmenuItems.Remove(value);
		}

		public void RemoveAt(int index)
		{
			mZwowner.m_ALmenuItems.RemoveAt(index);
		}
	}
}
