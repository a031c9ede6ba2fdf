using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	#region StatusBarMouseDownEventArgs
	/// <summary>
	/// Immutable data for a mouse press on a status bar item; only code in this assembly creates
	/// it.
	/// </summary>
	public sealed class StatusBarMouseDownEventArgs : EventArgs
	{
		private MouseButtons m_MBbutton;
		private bool m_Bdoubleclick;
		private int m_Ix;
		private int m_Iy;

		internal StatusBarMouseDownEventArgs([MarshalAs(UnmanagedType.U1)] bool doubleclick, int x, int y, MouseButtons button)
		{
			m_Bdoubleclick = doubleclick;
			m_Ix = x;
			m_Iy = y;
			m_MBbutton = button;
		}

		public MouseButtons Button
		{
			get
			{
				return m_MBbutton;
			}
		}

		public bool DoubleClick
		{
			[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_Bdoubleclick;
			}
		}

		public int X
		{
			get
			{
				return m_Ix;
			}
		}

		public int Y
		{
			get
			{
				return m_Iy;
			}
		}


	};
	#endregion

	#region StatusBarItem
	[Wrapper("AcStatusBarItem")]
	public class StatusBarItem : DisposableWrapper
	{
		#region Events

		#region Event Deleted

		private EventHandler m_EHpDeletedEvent;

		/// <summary>
		/// No native reactor is attached here; handlers run only when native code calls
		/// ZwFireDeleted.
		/// </summary>
		public event EventHandler Deleted
		{
			add
			{
				m_EHpDeletedEvent = (EventHandler)Delegate.Combine(m_EHpDeletedEvent, value);
			}
			remove
			{
				m_EHpDeletedEvent = (EventHandler)Delegate.Remove(m_EHpDeletedEvent, value);
			}

		}
		#endregion

		#region Event MouseDown

		private StatusBarMouseDownEventHandler m_SBMDEHpMouseDownEvent;

		public event StatusBarMouseDownEventHandler MouseDown
		{
			add
			{
				m_SBMDEHpMouseDownEvent = (StatusBarMouseDownEventHandler)Delegate.Combine(m_SBMDEHpMouseDownEvent, value);
			}
			remove
			{
				m_SBMDEHpMouseDownEvent = (StatusBarMouseDownEventHandler)Delegate.Remove(m_SBMDEHpMouseDownEvent, value);
			}

		}
		#endregion


		#endregion

		internal unsafe ZcStatusBarItem* GetImpObj()
		{
			return (ZcStatusBarItem*)UnmanagedObject.ToPointer();
		}

		#region Constructors

		protected StatusBarItem(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete)
			: base(unmanagedPointer, autoDelete)
		{
		}

		protected StatusBarItem()
		{

		}

		#endregion

		#region Methods

		#region UnManaged

		/// <summary>
		/// The autoDelete value is handed to DisposableWrapper, which decides whether disposing the
		/// wrapper also frees the native item.
		/// </summary>
		internal static StatusBarItem Create(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete)
		{
			return new StatusBarItem(unmanagedPointer, autoDelete);
		}

		#endregion


		#region Fire event
		internal void ZwFireDeleted(EventArgs e)
		{
			if ((m_EHpDeletedEvent != null))
				m_EHpDeletedEvent(this, e);
		}

		internal void ZwFireMouseDown(StatusBarMouseDownEventArgs e)
		{
			if ((m_SBMDEHpMouseDownEvent != null))
				m_SBMDEHpMouseDownEvent(this, e);
		}

		#endregion

		public void DisplayContextMenu(ContextMenu menu, Point p)
		{

		}


		#endregion
	}


	#endregion

	#region Pane

	[Wrapper("AcPane")]
	public sealed class Pane : StatusBarItem
	{
		#region Methods

		#region UnManaged

		/// <summary>
		/// Hides the base GetImpObj and casts the same native pointer to ZcPane. This is only valid
		/// because Pane wrappers are built only over native panes through Create.
		/// </summary>
		internal unsafe ZcPane* GetImpObj()
		{
			return (ZcPane*)base.GetImpObj();
		}

		protected Pane(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete)
			: base(unmanagedPointer, autoDelete)
		{
		}


		/// <summary>
		/// Declared new so that Pane.Create returns a Pane; StatusBarItem.Create would wrap the
		/// same pointer as a plain StatusBarItem.
		/// </summary>
		internal static new Pane Create(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete)
		{
			return new Pane(unmanagedPointer, autoDelete);
		}

		#endregion

		#endregion
	};



	#endregion
}
