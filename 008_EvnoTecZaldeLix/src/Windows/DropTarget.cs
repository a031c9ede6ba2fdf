using System.Windows.Forms;
using System.Runtime.CompilerServices;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// A DropTarget describes how to handle Drag-Drop events on the floating window.
	/// </summary>
	public abstract class DropTarget
	{
		/// <summary>
		/// Abstract method does the dropping.
		/// </summary>
		/// <param name="e">The drag event arguments</param>
		public abstract void OnDrop(DragEventArgs e);

		/// <summary>
		/// Initializes a new drop target.
		/// </summary>
		protected DropTarget()
		{
		}

		/// <summary>
		/// Virtual function is called when the drag enters the window.
		/// </summary>
		/// <param name="e">The Drag-Drop event.</param>
		public virtual void OnDragEnter(DragEventArgs e)
		{
		}

		/// <summary>
		/// Virtual function is called when the drag leaves the window.
		/// </summary>
		public virtual void OnDragLeave()
		{
		}

		/// <summary>
		/// Virtual function is called when the drag moves over the window.
		/// </summary>
		/// <param name="e">The Drag-Drop event.</param>
		public virtual void OnDragOver(DragEventArgs e)
		{
		}
	}
}
