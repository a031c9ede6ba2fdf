using System;
using System.Windows.Forms;

namespace LanmeZo
{
	public partial class RenderTabForm
	{
		private ResolutionLink m_Link;

		private ResolutionLink Link
		{
			get
			{
				if (m_Link == null)
					m_Link = new ResolutionLink(radioViewport, radioPixels, radioPrint, totalPixels, pixelWidth, pixelHeight,
						pageWidth, pageHeight, pageUnits, pageDensity, new Control[] { totalPixelsLabel },
						new Control[] { pixelWidthLabel, pixelHeightLabel },
						new Control[] { pageWidthLabel, pageHeightLabel, pageUnitsLabel, pageDensityLabel });
				return m_Link;
			}
		}

		private unsafe CArResolution* Resolution
		{
			get { return &m_pHost->Settings()->m_Res; }
		}

		/// <summary>Shows the host's render settings; the handlers write each change back.</summary>
		protected override unsafe void OnLoad(EventArgs e)
		{
			if (m_pHost != null)
			{
				m_bIgnore = 1;
				Link.Load(Resolution);
				UpDown.Set(DepthOfField, m_pHost->Settings()->m_DepthOfField);
				UpDown.Set(FocalDistance, m_pHost->Settings()->m_FocalDistance);
				EnableFocus();
				m_bIgnore = 0;
			}
			base.OnLoad(e);
		}

		/// <summary>The focal distance only means something once there is depth of field.</summary>
		private void EnableFocus()
		{
			bool on = DepthOfField.Value > 0;
			FocalDistance.Enabled = on;
			FocalDistanceLabel.Enabled = on;
			PickDistance.Enabled = on;
		}

		private unsafe void Mode(RadioButton radio, int mode)
		{
			if (m_bIgnore == 0 && radio.Checked)
				Link.ModeChanged(Resolution, mode);
		}

		private unsafe void ValueChanged()
		{
			if (m_bIgnore == 0)
				Link.Changed(Resolution);
		}

		private void radioViewport_CheckedChanged(object sender, EventArgs e)
		{
			Mode(radioViewport, 0);
		}

		private void radioPixels_CheckedChanged(object sender, EventArgs e)
		{
			Mode(radioPixels, 1);
		}

		private void radioPrint_CheckedChanged(object sender, EventArgs e)
		{
			Mode(radioPrint, 2);
		}

		private void totalPixels_ValueChanged(object sender, EventArgs e)
		{
			ValueChanged();
		}

		private void pixelWidth_ValueChanged(object sender, EventArgs e)
		{
			ValueChanged();
		}

		private void pixelHeight_ValueChanged(object sender, EventArgs e)
		{
			ValueChanged();
		}

		/// <summary>Reading Value takes in a height still being typed, before focus moves on.</summary>
		private void pixelHeight_Leave(object sender, EventArgs e)
		{
			if (pixelHeight.Value > 0)
				ValueChanged();
		}

		private void pageWidth_ValueChanged(object sender, EventArgs e)
		{
			ValueChanged();
		}

		private void pageHeight_ValueChanged(object sender, EventArgs e)
		{
			ValueChanged();
		}

		private void pageDensity_ValueChanged(object sender, EventArgs e)
		{
			ValueChanged();
		}

		private unsafe void pageUnits_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (m_bIgnore == 0)
				Link.UnitsChanged(Resolution);
		}

		/// <summary>
		/// While the list is open, moving through it only previews the units; the ones it closes
		/// on are applied.
		/// </summary>
		private void pageUnits_DropDown(object sender, EventArgs e)
		{
			m_bIgnore = 1;
		}

		private void pageUnits_DropDownClosed(object sender, EventArgs e)
		{
			m_bIgnore = 0;
			pageUnits_SelectedIndexChanged(sender, e);
		}

		private unsafe void DepthOfField_ValueChanged(object sender, EventArgs e)
		{
			EnableFocus();
			if (m_bIgnore == 0)
				m_pHost->Settings()->m_DepthOfField = (float)DepthOfField.Value;
		}

		private unsafe void FocalDistance_ValueChanged(object sender, EventArgs e)
		{
			if (m_bIgnore == 0)
				m_pHost->Settings()->m_FocalDistance = (float)FocalDistance.Value;
		}

		/// <summary>Picks a point in the drawing; its distance from the eye becomes the focal distance.</summary>
		private unsafe void PickDistance_Click(object sender, EventArgs e)
		{
			double distance = m_pHost->PickDistance();
			if (distance >= 0)
				UpDown.Set(FocalDistance, distance);
		}
	}
}
