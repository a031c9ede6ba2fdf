using System.Collections;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// Base class for menus that hold a collection of menu items.
	/// </summary>
	public abstract class Menu
	{
		/// <summary>
		/// Items are held in insertion order. MenuItemCollection views this list rather than
		/// copying it.
		/// </summary>
		internal ArrayList m_ALmenuItems;

		protected Menu()
		{
			this.m_ALmenuItems = new ArrayList();
		}

		/// <summary>
		/// The base menu issues no ids and always returns 0. Derived menus override this to hand
		/// out real ids.
		/// </summary>
		internal virtual uint IssueMenuId()
		{
			return 0u;
		}

		/// <summary>
		/// Gets the collection of menu items of this menu.
		/// </summary>
		public MenuItemCollection MenuItems
		{
			// A new wrapper is built on every read, so it carries no state of its own.
			get
			{
				return new MenuItemCollection(this);
			}
		}
	}
}
