using System;
using System.Windows.Forms;

namespace LanmeZo
{
	/// <summary>
	/// The resolution block that RenderTabForm and NavForm share: Viewport gives the total pixel
	/// count and takes the viewport's proportions, Pixels gives width and height, Print gives the
	/// page size in inches or centimeters times the density in pixels per unit. Whichever mode is
	/// chosen, the other fields show what it comes to, and the resolution always holds the pixel
	/// size the renderer uses.
	/// </summary>
	internal unsafe sealed class ResolutionLink
	{
		private readonly RadioButton m_Viewport, m_Pixels, m_Print;
		private readonly NumericUpDown m_Total, m_Width, m_Height, m_PageWidth, m_PageHeight, m_Density;
		private readonly ComboBox m_Units;
		private readonly Control[] m_ViewportControls, m_PixelControls, m_PrintControls;
		private bool m_Busy;

		public ResolutionLink(RadioButton viewport, RadioButton pixels, RadioButton print, NumericUpDown total,
			NumericUpDown width, NumericUpDown height, NumericUpDown pageWidth, NumericUpDown pageHeight,
			ComboBox units, NumericUpDown density, Control[] viewportLabels, Control[] pixelLabels, Control[] printLabels)
		{
			m_Viewport = viewport; m_Pixels = pixels; m_Print = print;
			m_Total = total; m_Width = width; m_Height = height;
			m_PageWidth = pageWidth; m_PageHeight = pageHeight; m_Units = units; m_Density = density;
			m_ViewportControls = Join(viewportLabels, total);
			m_PixelControls = Join(pixelLabels, width, height);
			m_PrintControls = Join(printLabels, pageWidth, pageHeight, units, density);
		}

		/// <summary>Shows the resolution in the controls.</summary>
		public void Load(CArResolution* res)
		{
			m_Busy = true;
			m_Viewport.Checked = res->m_Mode == 0;
			m_Pixels.Checked = res->m_Mode == 1;
			m_Print.Checked = res->m_Mode == 2;
			UpDown.Set(m_Total, res->m_Total);
			UpDown.Set(m_Width, res->m_Width);
			UpDown.Set(m_Height, res->m_Height);
			UpDown.Set(m_PageWidth, res->m_PageWidth);
			UpDown.Set(m_PageHeight, res->m_PageHeight);
			UpDown.Set(m_Density, res->m_Density);
			m_Units.SelectedIndex = res->m_Units;
			m_Busy = false;
			Enable(res->m_Mode);
		}

		public void ModeChanged(CArResolution* res, int mode)
		{
			if (m_Busy)
				return;
			res->m_Mode = mode;
			Enable(mode);
			Changed(res);
		}

		/// <summary>A value of the current mode changed: store it and show what it comes to.</summary>
		public void Changed(CArResolution* res)
		{
			if (m_Busy)
				return;
			m_Busy = true;
			int width = (int)m_Width.Value, height = (int)m_Height.Value;
			if (res->m_Mode == 0)
			{
				res->m_Total = (int)m_Total.Value;
				double aspect = res->m_ViewAspect > 0 ? res->m_ViewAspect : 1;
				width = (int)Math.Round(Math.Sqrt(res->m_Total * aspect));
				height = (int)Math.Round(res->m_Total / (double)width);
			}
			else if (res->m_Mode == 2)
			{
				res->m_PageWidth = (float)m_PageWidth.Value;
				res->m_PageHeight = (float)m_PageHeight.Value;
				res->m_Density = (float)m_Density.Value;
				width = (int)Math.Round(res->m_PageWidth * res->m_Density);
				height = (int)Math.Round(res->m_PageHeight * res->m_Density);
			}
			UpDown.Set(m_Width, width);
			UpDown.Set(m_Height, height);
			res->m_Width = (int)m_Width.Value;
			res->m_Height = (int)m_Height.Value;
			if (res->m_Mode != 0)
			{
				UpDown.Set(m_Total, res->m_Width * res->m_Height);
				res->m_Total = (int)m_Total.Value;
			}
			m_Busy = false;
		}

		/// <summary>
		/// Inches to centimeters or back: the page sizes and the density are converted, so the
		/// pixel size stays.
		/// </summary>
		public void UnitsChanged(CArResolution* res)
		{
			if (m_Busy || m_Units.SelectedIndex < 0 || m_Units.SelectedIndex == res->m_Units)
				return;
			double factor = m_Units.SelectedIndex == 1 ? 2.54 : 1 / 2.54;
			res->m_Units = m_Units.SelectedIndex;
			m_Busy = true;
			UpDown.Set(m_PageWidth, Math.Round(res->m_PageWidth * factor, 2));
			UpDown.Set(m_PageHeight, Math.Round(res->m_PageHeight * factor, 2));
			UpDown.Set(m_Density, Math.Round(res->m_Density / factor, 2));
			m_Busy = false;
			if (res->m_Mode == 2)
			{
				Changed(res);
			}
			else
			{
				res->m_PageWidth = (float)m_PageWidth.Value;
				res->m_PageHeight = (float)m_PageHeight.Value;
				res->m_Density = (float)m_Density.Value;
			}
		}

		private void Enable(int mode)
		{
			foreach (Control c in m_ViewportControls) c.Enabled = mode == 0;
			foreach (Control c in m_PixelControls) c.Enabled = mode == 1;
			foreach (Control c in m_PrintControls) c.Enabled = mode == 2;
		}

		private static Control[] Join(Control[] labels, params Control[] controls)
		{
			Control[] all = new Control[labels.Length + controls.Length];
			labels.CopyTo(all, 0);
			controls.CopyTo(all, labels.Length);
			return all;
		}
	}
}
