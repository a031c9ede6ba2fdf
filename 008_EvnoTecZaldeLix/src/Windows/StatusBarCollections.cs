/*
 * Two list classes and an enumerator view the same native status bar: the panes and the tray
 * items, told apart by the flag passed to each ZcApStatusBar call (false for panes, true for tray
 * items). No copy is kept: counting, indexing, inserting and removing all go straight to the
 * native bar, and each item read is wrapped through StatusBarItemWrapper.
 */
using System;
using System.Collections;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// The panes of the application status bar, read from the CAD's status bar on every call; the
	/// same pane cannot stand on the bar twice.
	/// </summary>
	public sealed partial class PaneCollection
	{
		public unsafe int Count => Module1.ZcApStatusBar_Count(this.m_ZcAstatusbarImpl, false);

		public unsafe Pane this[int index]
		{
			get
			{
				// Checked against the live count before asking the bar; with 3 panes, index 3
				// throws here.
				if (index < 0 || index >= this.Count)
					throw new ArgumentOutOfRangeException(nameof(index));
				return (Pane)Module1.StatusBarItemWrapper(Module1.ZcApStatusBar_Item(this.m_ZcAstatusbarImpl, false, index), false);
			}
			set
			{
				// Replacing is a removal then an insert at the same index, so the new pane takes
				// the old one's position.
				this.RemoveAt(index);
				this.Insert(index, value);
			}
		}

		public int Add(Pane value)
		{
			// Adding inserts at the current count, the end, and returns it: with 4 panes the new
			// one gets index 4.
			int index = this.Count;
			this.Insert(index, value);
			return index;
		}

		public unsafe void Insert(int index, Pane value)
		{
			// A negative native result reaches Interop.CheckBoolean as false.
			Interop.CheckBoolean(Module1.ZcApStatusBar_Insert(this.m_ZcAstatusbarImpl, false, index, (ZcStatusBarItem*)value.GetImpObj()) >= 0);
		}

		public unsafe int IndexOf(Pane value) => Module1.ZcApStatusBar_IndexOf(this.m_ZcAstatusbarImpl, false, (ZcStatusBarItem*)value.GetImpObj());

		/// <summary>
		/// IndexOf gives a negative value for a pane not on the bar.
		/// </summary>
		public bool Contains(Pane value) => this.IndexOf(value) >= 0;

		bool IList.Contains(object value) => value is Pane pane && this.Contains(pane);

		public void Remove(Pane value) => this.RemoveAt(this.IndexOf(value));

		/// <summary>The pane leaves the bar and its Deleted event is raised.</summary>
		public unsafe void RemoveAt(int index)
		{
			Interop.CheckBoolean(Module1.ZcApStatusBar_RemoveAt(this.m_ZcAstatusbarImpl, false, index));
		}

		public void Clear()
		{
			// Removing from the end, with Count read again each pass, keeps the indexes of the
			// panes still on the bar from shifting.
			while (this.Count > 0)
				this.RemoveAt(this.Count - 1);
		}
	}

	/// <summary>The tray items of the application status bar, read as the panes are.</summary>
	public sealed partial class TrayItemCollection
	{
		/// <summary>
		/// The tray flag is true here, so these calls work on tray items, not on panes.
		/// </summary>
		public unsafe int Count => Module1.ZcApStatusBar_Count(this.m_ZcAstatusbarImpl, true);

		public unsafe TrayItem this[int index]
		{
			get
			{
				if (index < 0 || index >= this.Count)
					throw new ArgumentOutOfRangeException(nameof(index));
				return (TrayItem)Module1.StatusBarItemWrapper(Module1.ZcApStatusBar_Item(this.m_ZcAstatusbarImpl, true, index), true);
			}
			set
			{
				this.RemoveAt(index);
				this.Insert(index, value);
			}
		}

		public int Add(TrayItem value)
		{
			int index = this.Count;
			this.Insert(index, value);
			return index;
		}

		public unsafe void Insert(int index, TrayItem value)
		{
			Interop.CheckBoolean(Module1.ZcApStatusBar_Insert(this.m_ZcAstatusbarImpl, true, index, (ZcStatusBarItem*)value.GetImpObj()) >= 0);
		}

		public unsafe int IndexOf(TrayItem value) => Module1.ZcApStatusBar_IndexOf(this.m_ZcAstatusbarImpl, true, (ZcStatusBarItem*)value.GetImpObj());

		public bool Contains(TrayItem value) => this.IndexOf(value) >= 0;

		bool IList.Contains(object value) => value is TrayItem item && this.Contains(item);

		public void Remove(TrayItem value) => this.RemoveAt(this.IndexOf(value));

		public unsafe void RemoveAt(int index)
		{
			Interop.CheckBoolean(Module1.ZcApStatusBar_RemoveAt(this.m_ZcAstatusbarImpl, true, index));
		}

		public void Clear()
		{
			while (this.Count > 0)
				this.RemoveAt(this.Count - 1);
		}
	}

	internal sealed partial class StatusBarEnumeratorImpl
	{
		public unsafe object Current
		{
			get
			{
				// The index is checked against the live count, so reading Current before the first
				// item, after the last, or once items have been removed throws.
				if (this.m_Iindex < 0 || this.m_Iindex >= this.SBEIgetCount())
					throw new InvalidOperationException();
				return Module1.StatusBarItemWrapper(Module1.ZcApStatusBar_Item(this.m_ZcAstatusbarImpl, this.m_BTrayItem, this.m_Iindex), this.m_BTrayItem);
			}
		}

		private unsafe int SBEIgetCount() => Module1.ZcApStatusBar_Count(this.m_ZcAstatusbarImpl, this.m_BTrayItem);
	}
}
