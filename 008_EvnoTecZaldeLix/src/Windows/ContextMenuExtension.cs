using System;
using System.Collections;
using System.Runtime.CompilerServices;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// Represents a collection of <see cref="T:EvnoTec.ZaldeLix.Windows.MenuItem!" /> user interface (UI) components, 
    /// which it displays as a pop-up menu for context sensitive menus.
	/// </summary>
	public class ContextMenuExtension : Menu, IDisposable
	{
		/// <summary>
		/// Initializes a new context menu extension with an empty title.
		/// </summary>
		public unsafe ContextMenuExtension()
		{
			// A null implementation pointer marks the extension as not registered, and Dispose
			// checks for that.
			this.m_CMEimp = null;
			this.m_Stitle = "";
		}

		/// <summary>
		/// Throws while an implementation pointer is still held. Disposing a registered extension
		/// therefore fails until it has been unregistered.
		/// </summary>
		private unsafe void CheckUnregistered()
		{
			if (this.m_CMEimp != null)
			{
				throw new InvalidOperationException("Menu extension was not unregistered");
			}
		}

		/// <summary>
		/// Raises the Popup handlers. Nothing happens when none are attached.
		/// </summary>
		internal void ZwFirePopup(EventArgs e)
		{
			this.raise_Popup(this, e);
		}

		/// <summary>
		/// Hands the extension to the CAD as a default shortcut-menu context under its title; the
		/// CAD asks it for its menu each time the menu shows.
		/// </summary>
		internal unsafe void doRegister()
		{
			this.m_CMEimp = Module1.ContextMenuExtImplCreate(this);
			fixed (char* title = this.m_Stitle)
				Module1.zcedAddDefaultContextMenu(this.m_CMEimp, title);
		}

		internal unsafe void unRegister()
		{
			if (this.m_CMEimp == null)
				return;
			Module1.zcedRemoveDefaultContextMenu(this.m_CMEimp);
			Module1.ContextMenuExtImplDestroy(this.m_CMEimp);
			this.m_CMEimp = null;
		}

		/// <summary>
		/// Returns the live item list rather than a copy, so any change made by the caller changes
		/// this menu.
		/// </summary>
		internal ArrayList ZwgetMenuItems()
		{
			return this.m_ALmenuItems;
		}

		/// <summary>
		/// Ids come from one static counter shared by every context menu, so they are unique across
		/// instances. The counter starts at 1000 and is incremented before it is returned, so the
		/// first id is 1001 and the next 1002. There is no lock, and a uint wraps to 0 after
		/// 4294967295.
		/// </summary>
		internal override uint IssueMenuId()
		{
			ContextMenuExtension.m_UmenuID += 1u;
			return ContextMenuExtension.m_UmenuID;
		}

		/// <summary>
		/// Gets and sets the title of the context menu extension.
		/// </summary>
		/// <value>The context menu title.</value>
		public string Title
		{
			get
			{
				return this.m_Stitle;
			}
			set
			{
				this.m_Stitle = value;
			}
		}

		/// <summary>
		///		Releases all resources used by this object.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
            // Only the explicit Dispose path performs the registration check. A finalizer must not
            // throw, so that path skips it.
            if (disposing)
            {
                CheckUnregistered();
            }
		}

		/// <summary>
		///		Releases all resources used by this object.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private unsafe ContextMenuExtImpl* m_CMEimp;

		/// <summary>
		/// Add and remove are synchronized on the instance, so concurrent subscribers do not lose
		/// each other's handlers.
		/// </summary>
		public event EventHandler Popup
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.m_EHPopupHandlers = (EventHandler)Delegate.Combine(this.m_EHPopupHandlers, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.m_EHPopupHandlers = (EventHandler)Delegate.Remove(this.m_EHPopupHandlers, value);
			}
		}

		[SpecialName]
		protected void raise_Popup(object value0, EventArgs value1)
		{
			// The delegate is copied to a local before the null test, so a handler removed on
			// another thread cannot cause a null call.
			EventHandler eventHandler_ = this.m_EHPopupHandlers;
			if (eventHandler_ != null)
			{
				eventHandler_(value0, value1);
			}
		}

		/// <summary>
		/// Seed for IssueMenuId. Ids at or below 1000 are never issued by this class.
		/// </summary>
		private static uint m_UmenuID = 1000u;

		private string m_Stitle;

		private EventHandler m_EHPopupHandlers;
	}
}
