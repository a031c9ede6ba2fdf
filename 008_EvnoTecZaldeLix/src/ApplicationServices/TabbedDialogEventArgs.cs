using System;
using System.Collections;
using EvnoTec.ZaldeLix.Windows;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
	/// <summary>
	/// Provides event information for the <see cref="E:EvnoTec.ZaldeLix.ApplicationServices.Document.TabbedDialogOpened!" /> event.
	/// </summary>
	public sealed class TabbedDialogEventArgs : EventArgs
	{
		/// <summary>
		/// Add the specified tab by passing in the name and tab extension to the dialog
		/// </summary>
		/// <param name="name">The tab name.</param>
		/// <param name="extension">The tab extension to add.</param>
		public void AddTab(string name, TabbedDialogExtension @extension)
		{
			// Tab names must be unique within one event. A repeated name throws ArgumentException,
			// and the tab already stored is kept.
			if(this.mTabList.ContainsKey(name))
			{
				throw new ArgumentException();
			}
            else
            {
                // A null name makes Hashtable throw ArgumentNullException. Hashtable keeps no
                // order, so tabs do not keep the order in which they were added.
                this.mTabList.Add(name, extension);
            }
		}

		internal System.Collections.Hashtable TabList => this.mTabList;

		/// <summary>
		/// Only this assembly creates the event args, and each dialog opening gets a fresh, empty
		/// tab table.
		/// </summary>
		internal TabbedDialogEventArgs()
		{
			this.mTabList = new System.Collections.Hashtable();
		}

		private System.Collections.Hashtable mTabList;
	}
}
