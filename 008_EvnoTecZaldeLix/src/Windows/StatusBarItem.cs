/*
 * Managed wrappers for native status bar items, plus the arguments passed to their mouse-down
 * handlers. StatusBarItem holds the unmanaged pointer and forwards Enabled, Visible, tooltip and
 * icon to native calls. Its Deleted and MouseDown events are plain delegate lists that the
 * internal ZwFire methods invoke. Pane adds text and a public constructor that creates a native
 * item and attaches the new wrapper to it, while the static Create factories wrap an existing
 * native pointer instead.
 */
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
	/// Immutable: values are set once by the internal constructor and exposed read-only.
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

		public event EventHandler Deleted
		{
			// No native registration happens here; handlers are only stored, and ZwFireDeleted
			// invokes them with the arguments it is given.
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
		/// Wraps an existing native item and hands autoDelete to the base wrapper.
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

		/// <summary>
		/// Shows the menu over the status bar, at p in screen coordinates, and clicks the item that
		/// is chosen.
		/// </summary>
		public void DisplayContextMenu(ContextMenu menu, Point p)
		{
			Module1.StatusBarItemDisplayContextMenu(menu, p);
		}

		public unsafe bool Enabled
		{
			get { return Module1.ZcStatusBarItem_IsEnabled(GetImpObj()); }
			set { Module1.ZcStatusBarItem_Enable(GetImpObj(), value); }
		}

		public unsafe bool Visible
		{
			get { return Module1.ZcStatusBarItem_IsVisible(GetImpObj()); }
			set { Module1.ZcStatusBarItem_SetVisible(GetImpObj(), value); }
		}

		public unsafe string ToolTipText
		{
			// The native text is copied into a new managed string, read up to its terminating null
			// character.
			get { return new string(Module1.ZcStatusBarItem_ToolTipText(GetImpObj())); }
			set
			{
				// The string is pinned only for the duration of the native call; a null value
				// gives a null pointer.
				fixed (char* text = value)
					Module1.ZcStatusBarItem_SetToolTipText(GetImpObj(), text);
			}
		}

		/// <summary>
		/// The item keeps the icon's handle, so the icon must live as long as it is shown.
		/// </summary>
		public unsafe Icon Icon
		{
			get
			{
				HICON__* icon = Module1.ZcStatusBarItem_Icon(GetImpObj());
				// A null native handle gives null instead of an Icon. Otherwise, every read
				// returns a new Icon object wrapping the same handle.
				return icon == null ? null : Icon.FromHandle(new IntPtr(icon));
			}
			set { Module1.ZcStatusBarItem_SetIcon(GetImpObj(), value == null ? null : (HICON__*)value.Handle); }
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

		internal unsafe ZcPane* GetImpObj()
		{
			// Reinterprets the base item pointer as a pane pointer; both refer to the same native
			// object.
			return (ZcPane*)base.GetImpObj();
		}

		protected Pane(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete)
			: base(unmanagedPointer, autoDelete)
		{
		}

		/// <summary>
		/// Creates a new native item, hands it to the base with autoDelete true, and then attaches
		/// this wrapper to it. The attach relies on the base constructor having already stored the
		/// pointer.
		/// </summary>
		public unsafe Pane() : base(new IntPtr(Module1.StatusBarItemCreate(false)), true)
		{
			Module1.StatusBarItemAttach(base.GetImpObj(), this);
		}

		public unsafe string Text
		{
			// Uses the base item pointer, with the same copying and pinning rules as ToolTipText.
			get { return new string(Module1.ZcStatusBarItem_Text(base.GetImpObj())); }
			set
			{
				fixed (char* text = value)
					Module1.ZcStatusBarItem_SetText(base.GetImpObj(), text);
			}
		}


		/// <summary>
		/// Hides StatusBarItem.Create, so callers going through Pane get a Pane wrapper for the
		/// native pointer.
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
