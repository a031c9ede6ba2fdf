using System;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
	public unsafe partial class PaletteSet
	{
		/// <summary>
		/// Makes the CAD's palette set, not yet shown; without a tool id the CAD keeps none of its
		/// state, so Load, Save and Saving are never raised.
		/// </summary>
		public PaletteSet(string name) : this(name, Guid.Empty)
		{
		}

		public PaletteSet(string name, Guid toolID) : base(IntPtr.Zero, true)
		{
			SetUnmanagedObject(new IntPtr(Module1.MgPaletteSetImpCreate(this, name, toolID)));
		}

		/// <summary>
		/// Makes a palette showing the content and adds it to the set; the palette added first
		/// becomes the active one.
		/// </summary>
		internal Palette PSAddCore(string name, MgPaletteContent content)
		{
			CZdUiPalette* palette = (CZdUiPalette*)Module1.MgPaletteImpCreate(name, content);
			Interop.CheckBoolean(Module1.CZdUiPaletteSet_AddPalette(GetImpObj(), palette) >= 0);
			return new Palette(this, palette);
		}
	}
}
