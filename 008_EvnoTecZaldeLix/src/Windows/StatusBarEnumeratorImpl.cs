using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// Provides the methods necessary to support <see cref="T:System.Collections.IEnumerator" /> interface for panes and tray items in the status bar.
	/// </summary>
	internal sealed partial class StatusBarEnumeratorImpl : System.Collections.IEnumerator
	{
        /// <summary>
        /// The index starts at -1, so Current is not valid until the first MoveNext. The flag
        /// chooses between tray items and panes.
        /// </summary>
        internal unsafe StatusBarEnumeratorImpl(ZcApStatusBar* impl, bool trayItem)
		{
			this.m_ZcAstatusbarImpl = impl;
			this.m_BTrayItem = trayItem;
			this.m_Iindex = -1;
		}

		public bool MoveNext()
		{
			// The count is read again on every step, so the enumeration follows items added or
			// removed while it runs. With a count of 0 the first call returns false.
			int num = this.m_Iindex + 1;
			if (num < this.SBEIgetCount())
			{
				this.m_Iindex = num;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Rewinds the enumerator to before the first item, the same state the constructor sets.
		/// </summary>
		public void Reset()
		{
			this.m_Iindex = -1;
		}

		private bool m_BTrayItem;

        private int m_Iindex;

        private unsafe ZcApStatusBar* m_ZcAstatusbarImpl;
	}
}
