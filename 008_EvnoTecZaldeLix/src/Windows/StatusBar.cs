using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// Represents a class for managing the status of the application.
	/// </summary>
    [Wrapper("ZcApStatusBar")]
	public sealed class StatusBar
	{
		/// <summary>
		/// Returns the raw native status bar pointer without any check. The managed wrapper does
		/// not own it.
		/// </summary>
		internal unsafe ZcApStatusBar* GetImpObj()
		{
			return this.m_ZcApImpObj;
		}

		/// <summary>
		/// Instances come only from Create, which wraps a pointer the caller supplies. The wrapper
		/// never frees it.
		/// </summary>
		protected unsafe StatusBar(ZcApStatusBar* impObj)
		{
			this.m_ZcApImpObj = impObj;
		}

		internal static unsafe StatusBar Create(ZcApStatusBar* impObj)
		{
			return new StatusBar(impObj);
		}

		/// <summary>
		/// Gets the pane collection object
		/// The <see cref="M:EvnoTec.ZaldeLix.Windows.PaneCollection.Add(EvnoTec.ZaldeLix.Windows.Pane)" /> method adds a <see cref="T:EvnoTec.ZaldeLix.Windows.Pane" /> you create or get from the pane collection.
		/// </summary>
		public unsafe PaneCollection Panes
		{
            // Each read builds a new collection over the same native status bar, so all
            // collections share its state.
            get { return new PaneCollection(this.m_ZcApImpObj); }
		}

		/// <summary>
		/// Gets the <see cref="TrayItemCollection"/> object
		/// The <see cref="M:EvnoTec.ZaldeLix.Windows.TrayItemCollection.Add(EvnoTec.ZaldeLix.Windows.TrayItem)" /> method adds a <see cref="T:EvnoTec.ZaldeLix.Windows.TrayItem" /> you create or get from the Tray item collection.
		/// </summary>
		public unsafe TrayItemCollection TrayItems
		{
			// Tray items come from the same native object as the panes, through a separate
			// collection type.
			get { return new TrayItemCollection(this.m_ZcApImpObj); }
		}

		/// <summary>
		/// Gets the status bar window.
		/// </summary>
		public unsafe Window Window => new WindowOnHandle(Module1.ZcApStatusBar_Window(this.m_ZcApImpObj));

		private unsafe ZcApStatusBar* m_ZcApImpObj;
	}
}
