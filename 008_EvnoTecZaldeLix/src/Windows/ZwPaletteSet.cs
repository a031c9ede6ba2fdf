/*
 * Defines a Palette handle that names one entry of a PaletteSet by its position. Also defines a
 * WPF HwndSource window that is created inside a native parent window. The rest are event-argument
 * classes that carry state, persistence, size, activation, context-menu, help, move and dock-bar
 * data. Palette keeps no native pointer. Each GetImpObj call fetches the set's native object and
 * looks up the entry at the stored index again.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
namespace EvnoTec.ZaldeLix.Windows
{
	[Wrapper("AdUiPalette")]
	public sealed class Palette
	{
		/// <summary>
		/// Position of this palette within its set. It is fixed at construction and is not updated
		/// if the set's items change.
		/// </summary>
		private int m_Iindex;

		private PaletteSet m_PSset;

		public PaletteSet PaletteSet => m_PSset;

		internal Palette(PaletteSet set, int index)
		{
			m_Iindex = index;
			m_PSset = set;
		}

		/// <summary>
		/// Scans indices 0 to CZdUiPaletteSet_ItemCount(pSet)-1 and throws ArgumentOutOfRangeException when pPal is not
		/// found in the set.
		/// </summary>
		internal unsafe Palette(PaletteSet set, CZdUiPalette* pPal)
		{
			m_PSset = set;
			CZdUiPaletteSet* pSet = (CZdUiPaletteSet*)set.GetImpObj();
			int pcount = Module1.CZdUiPaletteSet_ItemCount(pSet);
			for (int i = 0; i < pcount; i++)
			{
				if (Module1.CZdUiPaletteSet_GetPalette(pSet, i) == pPal)
				{
					// The first match wins, so if a pointer appears twice the lower index is kept.
					m_Iindex = i;
					return;
				}
			}
			throw new ArgumentOutOfRangeException();
		}

		internal unsafe MgPaletteImp* GetImpObj()
		{
			CZdUiPaletteSet* pSet = (CZdUiPaletteSet*)m_PSset.GetImpObj();
			// The entry is looked up again on each call. If the set has been reordered since
			// construction, this returns whatever now sits at m_Iindex.
			return (MgPaletteImp*)Module1.AfxDynamicDownCast(Module1.PaletteRuntimeClass(), (CObject*)Module1.CZdUiPaletteSet_GetPalette(pSet, m_Iindex));
		}
	}
	internal class PaletteHwndSource : HwndSource
	{
		internal unsafe PaletteHwndSource(HWND__* hParent) : base(PHSCreateParams(hParent))
		{
			// The hook is added after the base constructor has created the window. Messages that
			// arrive before this line are not seen by PHSHwndHook.
			AddHook(PHSHwndHook);
		}

		private static unsafe HwndSourceParameters PHSCreateParams(HWND__* hParent)
		{
			IntPtr pHwnd = new IntPtr(hParent);
			// Only the parent and the style are set. Every other parameter keeps its default
			// value.
			HwndSourceParameters hParm = default(HwndSourceParameters);
			hParm.ParentWindow = pHwnd;
			hParm.WindowStyle = 1342177280;
			return hParm;
		}

		private IntPtr PHSHwndHook(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
		{
			// Message 135 is marked as handled and answered with 4. Any other message returns zero
			// and leaves handled false, so normal processing continues.
			if (msg == 135)
			{
				handled = true;
				return new IntPtr(4);
			}
			return IntPtr.Zero;
		}
	}
	public sealed class PaletteSetStateEventArgs : EventArgs
	{
		private StateEventIndex m_SEIstate;

		public StateEventIndex NewState => m_SEIstate;

		public PaletteSetStateEventArgs(StateEventIndex state)
		{
			m_SEIstate = state;
		}
	}
	public sealed class PalettePersistEventArgs : EventArgs
	{
		private IConfigurationSection m_ICSconfigSection;

		public IConfigurationSection ConfigurationSection => m_ICSconfigSection;

		public PalettePersistEventArgs(IConfigurationSection configurationSection)
		{
			m_ICSconfigSection = configurationSection;
		}
	}
	public sealed class PaletteSetSizeEventArgs : EventArgs
	{
		private double m_DDeviceIndependentHeight;

		private double m_DDeviceIndependentWidth;

		private int m_InHeight;

		private int m_InWidth;

		public double DeviceIndependentHeight => m_DDeviceIndependentHeight;

		public double DeviceIndependentWidth => m_DDeviceIndependentWidth;

		public int Height => m_InHeight;

		public int Width => m_InWidth;

		/// <summary>
		/// The parameters map by position: cx to Width, cy to Height, dx to DeviceIndependentWidth
		/// and dy to DeviceIndependentHeight. The constructor assigns them in a different order
		/// from its parameter list.
		/// </summary>
		public PaletteSetSizeEventArgs(int cx, int cy, double dx, double dy)
		{
			m_DDeviceIndependentHeight = dy;
			m_DDeviceIndependentWidth = dx;
			m_InHeight = cy;
			m_InWidth = cx;
		}
	}
	public sealed class PaletteActivatedEventArgs : EventArgs
	{
		private Palette m_Pactivated;

		private Palette m_Pdeactivated;

		public Palette Activated => m_Pactivated;

		public Palette Deactivated => m_Pdeactivated;

		public PaletteActivatedEventArgs(Palette activated, Palette deactivated)
		{
			m_Pactivated = activated;
			m_Pdeactivated = deactivated;
		}
	}
	public sealed class PaletteAddContextMenuEventArgs : EventArgs
	{
		private List<MenuItem> m_Lmenuitems;

		private int m_InHitFlag;

		private int m_InRightClkTab;

		private List<int> m_LremoveMenuItems;

		public List<MenuItem> Menuitems => m_Lmenuitems;

		public List<int> RemoveMenuItems => m_LremoveMenuItems;

		public int HitFlag => m_InHitFlag;

		public int RightClkTab => m_InRightClkTab;

		/// <summary>
		/// Stores the caller's list objects, not copies. Items that handlers add to Menuitems or
		/// RemoveMenuItems are therefore seen by whoever built these lists.
		/// </summary>
		public PaletteAddContextMenuEventArgs(List<MenuItem> menuitems, List<int> removeMenuItems, int nHitFlag, int nRightClkTab)
		{
			m_Lmenuitems = menuitems;
			m_InHitFlag = nHitFlag;
			m_InRightClkTab = nRightClkTab;
			m_LremoveMenuItems = removeMenuItems;
		}
	}
	public sealed class PaletteSetHelpEventArgs : EventArgs
	{
		/// <summary>
		/// Carries no data. Raising the event is the whole signal.
		/// </summary>
		public PaletteSetHelpEventArgs()
		{
		}
	}
	public sealed class PaletteSetMoveEventArgs : EventArgs
	{
		private int _ImnX;

		private int _ImnY;

		public int X => _ImnX;

		public int Y => _ImnY;

		public PaletteSetMoveEventArgs(int x, int y)
		{
			_ImnX = x;
			_ImnY = y;
		}
	}
	public sealed class PaletteShowDockBarEventArgs : EventArgs
	{
		private bool m_BShowDockBar;

		public bool ShowDockBar
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_BShowDockBar;
			}
		}

		/// <summary>
		/// Stores the flag as given, and ShowDockBar reports it back unchanged.
		/// </summary>
		public PaletteShowDockBarEventArgs([MarshalAs(UnmanagedType.U1)] bool bShowDockBar)
		{
			m_BShowDockBar = bShowDockBar;
		}
	}
}
