/*
 * Wraps a native palette set window as a managed window and as a collection of palettes. Managed
 * events are bridged to native reactors: the first handler added to an event registers that
 * event's reactor code on the native object, and removing the last handler unregisters it. The
 * internal ZwFire methods build each event's arguments and invoke the stored handlers. Properties
 * and methods forward to native calls through GetImpObj. Palettes are never cached: the indexer
 * and PaletteEnumerator build a new Palette wrapper from an index on each access. A separate
 * static counter issues menu ids.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
using System.Windows.Forms;
using System.Windows;
using System.Runtime.InteropServices;
using static Module1;



namespace EvnoTec.ZaldeLix.Windows
{
	[Wrapper("AdUiPaletteSet")]
	public unsafe partial class PaletteSet : Window, ICollection
	{

		/// <summary>
		/// Nesting count behind KeepFocus: each true set adds one, and each false set removes one
		/// but never goes below zero.
		/// </summary>
		private int mKeepFocusState = 0;
		/// <summary>
		/// Cleared by the first Visible = true, so the initial docking step in the Visible setter
		/// runs only once per instance.
		/// </summary>
		private bool mVisibleFirstTime = true;

		#region Events

		#region PaletteSet events

		#region Event Load
		private PalettePersistEventHandler m_PPEHpLoadEvent;

		public event PalettePersistEventHandler Load
		{
			// The native reactor for code 2 is added only when the first handler arrives, so Load
			// notifications are requested natively only while the list has handlers.
			add
			{
				if (m_PPEHpLoadEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 2);
				}
				m_PPEHpLoadEvent = (PalettePersistEventHandler)Delegate.Combine(m_PPEHpLoadEvent, value);
			}
			remove
			{
				// After removal, a null list means the last handler has left, so the reactor is
				// released. Removing a handler that was never added leaves the list as it was.
				m_PPEHpLoadEvent = (PalettePersistEventHandler)Delegate.Remove(m_PPEHpLoadEvent, value);
				if (m_PPEHpLoadEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 2);
				}
			}
		}
		#endregion

		#region Event Save
		private PalettePersistEventHandler m_PPEHpSaveEvent;

		public event PalettePersistEventHandler Save
		{
			add
			{
				// Save and Saving share reactor code 1. The reactor is registered when the first
				// handler joins either event, and it stays while either event still has handlers;
				// Saving's accessors check both fields the same way.
				if (m_PPEHpSaveEvent == null && m_PPEHpSavingEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 1);
				}
				m_PPEHpSaveEvent = (PalettePersistEventHandler)Delegate.Combine(m_PPEHpSaveEvent, value);
			}
			remove
			{
				m_PPEHpSaveEvent = (PalettePersistEventHandler)Delegate.Remove(m_PPEHpSaveEvent, value);
				// Released only once both Save and Saving are empty, because releasing on Save
				// alone would also stop notifications for Saving handlers.
				if (m_PPEHpSaveEvent == null && m_PPEHpSavingEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 1);
				}
			}
		}
		#endregion

		#region Event StateChanged
		private PaletteSetStateEventHandler m_PSSEHpStateEvent;

		public event PaletteSetStateEventHandler StateChanged
		{
			add
			{
				if (m_PSSEHpStateEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 4);
				}
				m_PSSEHpStateEvent = (PaletteSetStateEventHandler)Delegate.Combine(m_PSSEHpStateEvent, value);
			}
			remove
			{
				m_PSSEHpStateEvent = (PaletteSetStateEventHandler)Delegate.Remove(m_PSSEHpStateEvent, value);
				if (m_PSSEHpStateEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 4);
				}
			}
		}
		#endregion

		#region Event Help
		private PaletteSetHelpEventHandler m_PSHEHpHelpEvent;

		public event PaletteSetHelpEventHandler Help
		{
			add
			{
				if (m_PSHEHpHelpEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 512);
				}
				m_PSHEHpHelpEvent = (PaletteSetHelpEventHandler)Delegate.Combine(m_PSHEHpHelpEvent, value);
			}
			remove
			{
				m_PSHEHpHelpEvent = (PaletteSetHelpEventHandler)Delegate.Remove(m_PSHEHpHelpEvent, value);
				if (m_PSHEHpHelpEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 512);
				}
			}
		}
		#endregion

		#region Event PaletteActivated
		private PaletteActivatedEventHandler m_PAEHpPaletteActivatedEvent;

		public event PaletteActivatedEventHandler PaletteActivated
		{
			add
			{
				if (m_PAEHpPaletteActivatedEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 8);
				}
				m_PAEHpPaletteActivatedEvent = (PaletteActivatedEventHandler)Delegate.Combine(m_PAEHpPaletteActivatedEvent, value);
			}
			remove
			{
				m_PAEHpPaletteActivatedEvent = (PaletteActivatedEventHandler)Delegate.Remove(m_PAEHpPaletteActivatedEvent, value);
				if (m_PAEHpPaletteActivatedEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 8);
				}
			}
		}
		#endregion

		#region Event PaletteAddContextMenu
		private PaletteAddContextMenuEventHandler m_PACMEHpAddContextMenuEvent;

		public event PaletteAddContextMenuEventHandler PaletteAddContextMenu
		{
			add
			{
				if (m_PACMEHpAddContextMenuEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 16);
				}
				m_PACMEHpAddContextMenuEvent = (PaletteAddContextMenuEventHandler)Delegate.Combine(m_PACMEHpAddContextMenuEvent, value);
			}
			remove
			{
				m_PACMEHpAddContextMenuEvent = (PaletteAddContextMenuEventHandler)Delegate.Remove(m_PACMEHpAddContextMenuEvent, value);
				if (m_PACMEHpAddContextMenuEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 16);
				}
			}
		}
		#endregion

		#region Event PaletteSetDestroy
		private PaletteSetDestroyEventHandler m_PSDEHpDestroyEvent;

		public event PaletteSetDestroyEventHandler PaletteSetDestroy
		{
			add
			{
				if (m_PSDEHpDestroyEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 64);
				}
				m_PSDEHpDestroyEvent = (PaletteSetDestroyEventHandler)Delegate.Combine(m_PSDEHpDestroyEvent, value);
			}
			remove
			{
				m_PSDEHpDestroyEvent = (PaletteSetDestroyEventHandler)Delegate.Remove(m_PSDEHpDestroyEvent, value);
				if (m_PSDEHpDestroyEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 64);
				}
			}
		}
		#endregion

		#region Event PaletteSetMoved
		private PaletteSetMoveEventHandler m_PSMEHpMovedEvent;

		public event PaletteSetMoveEventHandler PaletteSetMoved
		{
			add
			{
				if (m_PSMEHpMovedEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 256);
				}
				m_PSMEHpMovedEvent = (PaletteSetMoveEventHandler)Delegate.Combine(m_PSMEHpMovedEvent, value);
			}
			remove
			{
				m_PSMEHpMovedEvent = (PaletteSetMoveEventHandler)Delegate.Remove(m_PSMEHpMovedEvent, value);
				if (m_PSMEHpMovedEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 256);
				}
			}
		}
		#endregion

		#region Event PaletteSetShowDockBar
		private PaletteSetShowDockBarEventHandler m_PSSDBEHpShowDockBarEvent;

		public event PaletteSetShowDockBarEventHandler PaletteSetShowDockBar
		{
			add
			{
				if (m_PSSDBEHpShowDockBarEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 128);
				}
				m_PSSDBEHpShowDockBarEvent = (PaletteSetShowDockBarEventHandler)Delegate.Combine(m_PSSDBEHpShowDockBarEvent, value);
			}
			remove
			{
				m_PSSDBEHpShowDockBarEvent = (PaletteSetShowDockBarEventHandler)Delegate.Remove(m_PSSDBEHpShowDockBarEvent, value);
				if (m_PSSDBEHpShowDockBarEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 128);
				}
			}
		}
		#endregion

		#region Event PaletteSetTitleBarLocationChange
		private PaletteSetTitleBarLocationChangeEventHandler m_PSTBLCEHpTitleBarLocationChanged;

		public event PaletteSetTitleBarLocationChangeEventHandler PaletteSetTitleBarLocationChange
		{
			// Unlike the other palette set events, no reactor is added or removed here; these
			// accessors only change the list that ZwFireTitleBarLocationChange invokes.
			add
			{
				m_PSTBLCEHpTitleBarLocationChanged = (PaletteSetTitleBarLocationChangeEventHandler)Delegate.Combine(m_PSTBLCEHpTitleBarLocationChanged, value);
			}
			remove
			{
				m_PSTBLCEHpTitleBarLocationChanged = (PaletteSetTitleBarLocationChangeEventHandler)Delegate.Remove(m_PSTBLCEHpTitleBarLocationChanged, value);
			}
		}
		#endregion

		#region Event Saving
		private PalettePersistEventHandler m_PPEHpSavingEvent;

		public event PalettePersistEventHandler Saving
		{
			add
			{
				if (m_PPEHpSaveEvent == null && m_PPEHpSavingEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 1);
				}
				m_PPEHpSavingEvent = (PalettePersistEventHandler)Delegate.Combine(m_PPEHpSavingEvent, value);
			}
			remove
			{
				m_PPEHpSavingEvent = (PalettePersistEventHandler)Delegate.Remove(m_PPEHpSavingEvent, value);
				if (m_PPEHpSaveEvent == null && m_PPEHpSavingEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 1);
				}
			}
		}
		#endregion

		#region Event SizeChanged
		private PaletteSetSizeEventHandler m_PSEHpSizeEvent;

		public event PaletteSetSizeEventHandler SizeChanged
		{
			add
			{
				if (m_PSEHpSizeEvent == null)
				{
					MgPaletteSetImp_AddReactor(GetImpObj(), 32);
				}
				m_PSEHpSizeEvent = (PaletteSetSizeEventHandler)Delegate.Combine(m_PSEHpSizeEvent, value);
			}
			remove
			{
				m_PSEHpSizeEvent = (PaletteSetSizeEventHandler)Delegate.Remove(m_PSEHpSizeEvent, value);
				if (m_PSEHpSizeEvent == null)
				{
					MgPaletteSetImp_RemoveReactor(GetImpObj(), 32);
				}
			}
		}
		#endregion

		#endregion

		#endregion

		#region Constructor

		/// <summary>
		/// Every native call in this class goes through this cast of the wrapper's unmanaged
		/// pointer to the palette set implementation.
		/// </summary>
		internal unsafe MgPaletteSetImp* GetImpObj()
		{
			return (MgPaletteSetImp*)UnmanagedObject.ToPointer();
		}

		internal static void ZwCleanUp()
		{
		}

		#endregion

		#region Methods

		/// <summary>
		/// Makes the palette at the given position the active one; the native result is passed to
		/// Interop.CheckBoolean.
		/// </summary>
		public void Activate(int index)
		{
			Interop.CheckBoolean(CZdUiPaletteSet_SetActivePalette(GetImpObj(), index));
		}

		/// <summary>
		/// The WinForms control is wrapped in MgWinformPalette and the WPF visual in
		/// MgWPFPaletteImp, so both kinds reach PSAddCore in the same shape.
		/// </summary>
		public Palette Add(string name, System.Windows.Forms.Control control)
		{
			return PSAddCore(name, new MgWinformPalette(control));
		}

		public Palette AddVisual(string name, System.Windows.Media.Visual control)
		{
			return PSAddCore(name, new MgWPFPaletteImp(control));
		}

		void ICollection.CopyTo(Array arr, int index)
		{
			// Copies palettes starting at slot index and stops at whichever runs out first, the
			// palettes or the array. For example, Count 5, array length 4 and index 2 copy
			// palettes 0 and 1 into slots 2 and 3. Count is read from the native side on every
			// pass.
			for (int i = 0; i < Count && i + index < arr.Length; i++)
				arr.SetValue(this[i], i + index);
		}

		public void CopyTo(Palette[] arr, int index)
		{
			// The same loop as the ICollection version, typed for Palette arrays; each element is
			// a new wrapper made by the indexer.
			for (int i = 0; i < Count && i + index < arr.Length; i++)
				arr.SetValue(this[i], i + index);
		}

		internal void ZwDisconnect()
		{
			// Auto-delete is turned off first, so Dispose runs on a wrapper that is no longer
			// marked for auto-delete.
			Interop.SetAutoDelete(this, false);
			if (this != null)
			{
				Dispose();
			}
		}

		#region Fire events

		/// <summary>
		/// PaletteSetSection builds a configuration section from the native pointer. The using
		/// declaration disposes it when this method returns, so handlers must finish with the
		/// section during the call and not keep it.
		/// </summary>
		internal unsafe void ZwFireLoad(IUnknown* pUnk)
		{
			using ApplicationServices.IConfigurationSection section = PaletteSetSection(pUnk);
			PalettePersistEventArgs e = new PalettePersistEventArgs(section);

			if ((m_PPEHpLoadEvent!=null))
				m_PPEHpLoadEvent(this, e);
		}

		/// <summary>
		/// Same flow as ZwFireLoad, but for Save. The section is built even when no Save handlers
		/// exist, and Saving handlers are invoked separately by ZwFireSaving.
		/// </summary>
		internal unsafe void ZwFireSave(IUnknown* pUnk)
		{
			using ApplicationServices.IConfigurationSection section = PaletteSetSection(pUnk);
			PalettePersistEventArgs e = new PalettePersistEventArgs(section);

			if ((m_PPEHpSaveEvent!=null))
				m_PPEHpSaveEvent(this, e);
		}

		/// <summary>
		/// The arguments are built only when a handler is attached.
		/// </summary>
		internal void ZwFireStateChange(StateEventIndex value)
		{
			if (m_PSSEHpStateEvent != null)
			{
				PaletteSetStateEventArgs e = new PaletteSetStateEventArgs(value);
				m_PSSEHpStateEvent(this, e);
			}     
	  }

		/// <summary>
		/// The caller's item and index lists are handed to the event arguments as they are, without
		/// a copy in this method.
		/// </summary>
		internal void ZwFireAddContextMenuItems(List<MenuItem> menuitems, List<int> itemsIndex, int nHitFlag, int nRightClkTab)
		{
			PaletteAddContextMenuEventArgs e = new PaletteAddContextMenuEventArgs(menuitems, itemsIndex, nHitFlag, nRightClkTab);
			if ((m_PACMEHpAddContextMenuEvent!=null))
				m_PACMEHpAddContextMenuEvent(this, e);
		}

		internal void ZwFireDestroy()
		{
			EventArgs e = new EventArgs();
			if ((m_PSDEHpDestroyEvent!=null))
				m_PSDEHpDestroyEvent(this, e);
		}

		internal void ZwFireHelp()
		{
			if ((m_PSHEHpHelpEvent!=null))
			{
				PaletteSetHelpEventArgs e = new PaletteSetHelpEventArgs();
				m_PSHEHpHelpEvent(this, e);
			}
		}

		internal void ZwFireMoved(int x, int y)
		{
			if ((m_PSMEHpMovedEvent!=null))
			{
				PaletteSetMoveEventArgs e = new PaletteSetMoveEventArgs(x, y);
				m_PSMEHpMovedEvent(this, e);
			}
		}

		/// <summary>
		/// A null native pointer yields a null Palette in the arguments. The arguments take the
		/// activated palette first and the deactivated one second, even though the deactivated one
		/// is built first.
		/// </summary>
		internal unsafe void ZwFirePaletteActivated(CZdUiPalette* pActivated, CZdUiPalette* pDeactivated)
		{
			Palette ua;
			Palette va = null;
			ua = null;
			if (pDeactivated != null)
			{
				ua = new Palette(this, pDeactivated);
			}
			if (pActivated != null)
			{
				va = new Palette(this, pActivated);
			}
			PaletteActivatedEventArgs e = new PaletteActivatedEventArgs(va, ua);
			if ((m_PAEHpPaletteActivatedEvent!=null))
				m_PAEHpPaletteActivatedEvent(this, e);
		}

		internal unsafe void ZwFireSaving(IUnknown* pUnk)
		{
			using ApplicationServices.IConfigurationSection section = PaletteSetSection(pUnk);
			PalettePersistEventArgs e = new PalettePersistEventArgs(section);
			if ((m_PPEHpSavingEvent!=null))
				m_PPEHpSavingEvent(this, e);
		}

		internal void ZwFireShowDockBar([MarshalAs(UnmanagedType.U1)] bool bShow)
		{
			PaletteShowDockBarEventArgs e = new PaletteShowDockBarEventArgs(bShow);
			if ((m_PSSDBEHpShowDockBarEvent!=null))
				m_PSSDBEHpShowDockBarEvent(this, e);
		}

		/// <summary>
		/// Reports both the raw size and a device-independent size, made by dividing cx and cy by
		/// the desktop window's scale: 300 by 150 at scale 1.5 gives 200 by 100. The scale is read
		/// only when a handler is attached.
		/// </summary>
		internal unsafe void ZwFireSizeChange(int cx, int cy)
		{
			if ((m_PSEHpSizeEvent!=null))
			{
				PaletteSetSizeEventArgs e;
				System.IntPtr intPtr = new System.IntPtr(GetDesktopWindow());
				System.Windows.Vector scale = EvnoTec.ZaldeLix.Windows.Window.GetDeviceIndependentScale(intPtr);
				e = new PaletteSetSizeEventArgs(cx, cy, cx / scale.X, cy / scale.Y);
				m_PSEHpSizeEvent(this, e);
			}
		}

		internal void ZwFireTitleBarLocationChange()
		{
			EventArgs e = new EventArgs();
			if ((m_PSTBLCEHpTitleBarLocationChanged!=null))
				m_PSTBLCEHpTitleBarLocationChanged(this, e);
		}

		#endregion

		#region ICollection

		/// <summary>
		/// Returns a fresh enumerator that reads Count from the native side on every step, so
		/// palettes added or removed during enumeration change how far it runs.
		/// </summary>
		public virtual IEnumerator GetEnumerator()
		{
			return new PaletteEnumerator(this);
		}

		/// <summary>
		/// Removes by position on the native side; the native result goes to Interop.CheckBoolean.
		/// </summary>
		public void Remove(int index)
		{
			Interop.CheckBoolean(CZdUiPaletteSet_RemoveByIndex(GetImpObj(), index));
		}

		#endregion

		#endregion

		#region Properties

		public bool AutoRollUp
		{
			[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			get
			{
				int autoRollUp;

				// Any nonzero native value reads as true.
				if (CZdUiPaletteSet_AutoRollUp(GetImpObj()) == 0)
				{
					autoRollUp = 0;

				}
				else
				{
					autoRollUp = 1;

				}
				return (byte)autoRollUp != 0;
			}
			[param: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			set
			{
				// The bool is turned into 0 or 1 for the native call, and the call's result is
				// passed to Interop.CheckBoolean.
				int valueAsInt;

				if (value == false)
				{
					valueAsInt = 0;

				}
				else
				{
					valueAsInt = 1;

				}
				int value_ = valueAsInt;

				Interop.CheckBoolean(CZdUiPaletteSet_SetAutoRollUp(GetImpObj(), value_));
			}
		}

		public virtual int Count
		{
			get
			{
				// Read from the native set on every access and never cached here.
				return CZdUiPaletteSet_ItemCount(GetImpObj());
			}
		}

		public DockSides DockEnabled
		{
			get
			{
				// Only the bits under the mask 61440 (0xF000) of the native style word are
				// returned as DockSides, and other style bits are dropped. The setter instead
				// passes its value to EnableDocking and does not write m_dwStyle directly.
				return (DockSides)((GetImpObj()->m_dwStyle & 61440));
			}
			set
			{
				CZdUiPaletteSet_EnableDocking(GetImpObj(), (uint)value);
			}
		}

		public Palette this[int index]
		{
			get
			{
				// The index goes to the Palette constructor as given. Each access makes a new
				// wrapper, so two reads of the same index give different objects.
				return new Palette(this, index);
			}
		}

		public virtual bool KeepFocus
		{
			[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			get
			{
				// True while at least one true set is outstanding: setting true twice and false
				// once leaves the count at 1, so KeepFocus still reads true.
				return (mKeepFocusState > 0 ? true : false);
			}
			[param: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			set
			{
				if (value == true)
				{
					mKeepFocusState++;
				}
				else
				{
					if (mKeepFocusState > 0)
					{
						mKeepFocusState--;
					}
				}
			}
		}

		public override System.Drawing.Point Location
		{
			set
			{
				// A floating bar is moved through its ancestors: the loop walks every parent
				// window up the chain and repositions each one that is a floating frame, passing
				// width and height 0 and flags 21u. It does not stop at the first match. A docked
				// bar uses the base Location setter.
				if (CZdUiDockControlBar_IsFloating(GetImpObj()) != 0)
				{
					for (CWnd* parentWnd = CWnd_FromHandle(GetParent(GetImpObj()->m_hWnd)); parentWnd != null; parentWnd = CWnd_FromHandle(GetParent(parentWnd->m_hWnd)))
					{
						if (CObject_IsKindOf(parentWnd, GetFloatingFrameRuntimeClass()) == 1)
						{
							CWnd_SetWindowPos(parentWnd, null, value.X, value.Y, 0, 0, 21u);
						}
					}
				}
				else
				{
					base.Location = value;
				}
			}
		}

		public System.Drawing.Size MinimumSize
		{
			set
			{
			}
		}

		public int Opacity
		{
			get
			{
				return CZdUiPaletteSet_Opacity(GetImpObj());
			}
			set
			{
				// Values above 100 throw before anything reaches the native side; all other values
				// are passed through unchanged.
				if (value > 100)
				{
					throw new ArgumentOutOfRangeException();
				}
				CZdUiPaletteSet_SetOpacity(GetImpObj(), value);
			}
		}

		public bool RolledUp
		{
			[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			get
			{
				int rolledUp;

				// A nonzero native value means rolled up.
				if (CZdUiPaletteSet_IsRolledUp(GetImpObj()) == 0)
				{
					rolledUp = 0;

				}
				else
				{
					rolledUp = 1;

				}
				return (byte)rolledUp != 0;
			}
			[param: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			set
			{
				CZdUiPaletteSet_IsRolledUp(GetImpObj());
				// True rolls the set up; false rolls it down, passing true to RollDown.
				if (value == true)
				{
					CZdUiPaletteSet_RollUp(GetImpObj());
				}
				else
				{
					CZdUiPaletteSet_RollDown(GetImpObj(), true);
				}
			}
		}

		public PaletteSetStyles Style
		{
			get
			{
				// Cast straight from the native style value with no masking, unlike DockEnabled.
				return (PaletteSetStyles)CZdUiPaletteSet_Style(GetImpObj());
			}
			set
			{
				CZdUiPaletteSet_SetStyle(GetImpObj(), (uint)value);
			}
		}

		public PaletteSetTitleBarLocation TitleBarLocation
		{
			get
			{
				return (PaletteSetTitleBarLocation)CZdUiPaletteSet_TitleBarLocation(GetImpObj());
			}
			set
			{
				// The value is cast by number into the native enum, so both enums must keep the
				// same numbering.
				CZdUiPaletteSet_SetTitleBarLocation(GetImpObj(), (CZdUiPaletteSet.ZdUiTitleBarLocation)value);
			}
		}

		public override bool Visible
		{
			[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			get
			{
				return base.Visible;
			}
			[param: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			set
			{
				// The first time the set is made visible, it is docked. An exact DockSides.Top
				// docks to that side; any other value, including combined sides, uses the fixed
				// side code 59420. A false set leaves the flag untouched, so hiding first does not
				// skip this step.
				if (mVisibleFirstTime && value)
				{
					if (DockEnabled == DockSides.Top)
					{
						CZdUiDockControlBar_DockControlBar(GetImpObj(), (uint)DockEnabled, null);
					}
					else
					{
						CZdUiDockControlBar_DockControlBar(GetImpObj(), 59420u, null);
					}
					mVisibleFirstTime = false;
				}
				base.Visible = value;
				// After the base visibility changes, the main frame is also told to show or hide
				// this control bar, passing 1 for visible and 0 for hidden.
				CFrameWnd_ShowControlBar(zcedGetZcadFrame(), GetImpObj(), (value ? 1 : 0), 0);
			}
		}

		bool ICollection.IsSynchronized
		{
			[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
			get
			{
				// Reports the collection as not synchronized; SyncRoot returns the set itself for
				// callers that lock.
				return false;
			}
		}

		object ICollection.SyncRoot
		{
			get { return this; }
		}

		#endregion


	};

	#region PaletteEnumerator

	/// <summary>
	/// Walks a palette set by index and builds a Palette for the current position on each read of
	/// Current.
	/// </summary>
	class PaletteEnumerator : IEnumerator
	{
		private PaletteSet m_col;
		private int m_i;

		public PaletteEnumerator(PaletteSet col)
		{
			m_col = col;
			// Starts before the first palette, so the first MoveNext lands on index 0.
			m_i = -1;
		}

		#region IEnumerator

		[return: System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)]
		public virtual bool MoveNext()
		{
			m_i++;
			// Compares against the live native Count, so an empty set ends on the first call.
			return m_i < m_col.Count;
		}

		public virtual void Reset()
		{
			m_i = -1;
		}

		public virtual Object Current
		{
			get
			{
				// Before the first MoveNext, after the end, or after palettes were removed below
				// the current index, Current throws InvalidOperationException.
				if ((m_i >= 0) && (m_i < m_col.Count))
				{
					return new Palette(m_col, m_i);
				}
				else
				{
					throw new InvalidOperationException();
				}
			}
		}

		#endregion


	};

	#endregion

	#region PaletteSetMenuIdGenerator

	internal class PaletteSetMenuIdGenerator : Menu
	{
		/// <summary>
		/// Shared by every generator instance. Ids are issued by pre-increment, so after a reset
		/// the first id is 37331, then 37332.
		/// </summary>
		static uint mMenuID = 37330;

		internal override uint IssueMenuId()
		{
			mMenuID++;
			return mMenuID;
		}

		/// <summary>
		/// Restores the start value, so the next IssueMenuId returns 37331 again and ids issued
		/// before the reset can repeat.
		/// </summary>
		public static void ResetId()
		{
			mMenuID = 37330;
		}

		public PaletteSetMenuIdGenerator() { }

	};


	#endregion
}
