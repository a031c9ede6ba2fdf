using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.Windows
{
	public sealed partial class OpenFileDialog
	{
		/// <summary>
		/// Shows the CAD's file dialog; on OK the chosen names are kept, several when the flags
		/// allow it.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool ShowModal()
		{
			resbuf* names = null;
			int status;
			fixed (char* title = m_Stitle, name = m_SdefaultName, ext = m_Sext, dialog = m_SdialogName)
				status = Module1.zcedGetFileNavDialog(title, name, ext, dialog, (int)m_OFDFflags, &names);
			if (status != 5100)
				return false;
			List<string> files = new List<string>();
			for (resbuf* rb = names; rb != null; rb = rb->rbnext)
				files.Add(new string(rb->resval.rstring));
			Module1.zcutRelRb(names);
			mFileNames = files.ToArray();
			return true;
		}
	}

	public sealed partial class SaveFileDialog
	{
		/// <summary>
		/// Shows the CAD's file dialog for a file to save (flag 1); on OK the name is kept.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool ShowModal()
		{
			resbuf* names = null;
			int status;
			fixed (char* title = m_Stitle, name = m_SdefaultName, ext = m_Sext, dialog = m_SdialogName)
				status = Module1.zcedGetFileNavDialog(title, name, ext, dialog, (int)m_SFDFflags | 1, &names);
			if (status != 5100)
				return false;
			m_Sfile = new string(names->resval.rstring);
			Module1.zcutRelRb(names);
			return true;
		}
	}

	public sealed partial class ColorDialog
	{
		/// <summary>
		/// Shows the CAD's colour dialog with the tabs set, starting at the current colour (index
		/// 7 when there is none); on OK the colour chosen is kept.
		/// </summary>
		public unsafe bool? ShowModal()
		{
			ZcCmColor color = new ZcCmColor { method = (int)ColorMethod.ByAci, index = 7 };
			if (m_Ccolor != null)
				color = new ZcCmColor { method = (int)m_Ccolor.ColorMethod, index = m_Ccolor.ColorIndex, red = m_Ccolor.Red, green = m_Ccolor.Green, blue = m_Ccolor.Blue };
			if (!Module1.zcedSetColorDialogTrueColor(&color, m_BIncludeByBlockByLayer, (int)m_CTtabs))
				return false;
			m_Ccolor = color.method == (int)ColorMethod.ByColor ? Color.FromRgb(color.red, color.green, color.blue)
				: Color.FromColorIndex((ColorMethod)color.method, color.index);
			return true;
		}
	}

	public sealed partial class LinetypeDialog
	{
		/// <summary>Shows the CAD's linetype dialog over the current drawing; on OK the linetype chosen is kept.</summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool ShowModal()
		{
			ZcDbObjectId id = new ZcDbObjectId { m_id = m_OIlinetype.OldIdPtr.ToInt32() };
			if (!Module1.zcedLinetypeDialog(&id, m_BIncludeByBlockByLayer))
				return false;
			m_OIlinetype = new ObjectId(new IntPtr(id.m_id));
			return true;
		}
	}

	public sealed partial class LineWeightDialog
	{
		/// <summary>Shows the CAD's lineweight dialog; on OK the lineweight chosen is kept.</summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool ShowModal()
		{
			int lineWeight = (int)m_LWlineWeight;
			if (!Module1.zcedLineWeightDialog(&lineWeight, m_BIncludeByBlockByLayer))
				return false;
			m_LWlineWeight = (LineWeight)lineWeight;
			return true;
		}
	}
}
