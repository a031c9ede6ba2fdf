/*
 * Binds the HDR sky dialog's controls to the host's settings for sky m_Which. OnLoad reads
 * intensity, saturation, rotation, mirror and the file of kind 1 from the host while m_bIgnore is
 * set, so the changed events raised by filling the controls do not write the values back.
 * Afterwards each value handler passes its change to the host through SetSky, and the rotation
 * handler also turns the azimuth dial.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace LanmeZo
{
    public partial class HdrSkyForm
    {
        /// <summary>
        /// Shows the host's values for sky m_Which; the handlers send each change back.
        /// </summary>
        protected override unsafe void OnLoad(EventArgs e)
        {
            if (m_pHost != null)
            {
                // Filling the controls raises their ValueChanged handlers; this flag makes SetSky
                // drop those writes.
                m_bIgnore = 1;
                UpDown.Set(SkyIntensity, m_pHost->GetSky(m_Which, CCPServices.SkyIntensity));
                UpDown.Set(Saturation, m_pHost->GetSky(m_Which, CCPServices.SkySaturation));
                UpDown.Set(HdrRotation, m_pHost->GetSky(m_Which, CCPServices.SkyRotation));
                Mirror.Checked = m_pHost->GetSky(m_Which, CCPServices.SkyMirror) != 0;
                // File kind 1 is the one this dialog works with; BrowseHdr_Click reads and writes
                // the same kind.
                ShowFile(m_pHost->GetSkyFile(m_Which, 1));
                m_bIgnore = 0;
            }
            // This runs even without a host, so the dial always matches the rotation control
            // shown.
            m_pAzimuthDisplay.Angle = (double)HdrRotation.Value;
            base.OnLoad(e);
        }

        private unsafe void SetSky(int item, decimal value)
        {
            // Changes are written only when they come from the user, not from OnLoad filling the
            // controls.
            if (m_bIgnore == 0)
            {
                m_pHost->SetSky(m_Which, item, (float)value);
            }
        }

        private void ShowFile(string file)
        {
            // An empty or null path shows Browse..., otherwise only the file name; the full path
            // goes in the tooltip.
            BrowseHdr.Text = string.IsNullOrEmpty(file) ? "Browse..." : Path.GetFileName(file);
            toolTip1.SetToolTip(BrowseHdr, file);
        }

        private void HdrRotation_ValueChanged(object sender, EventArgs e)
        {
            m_pAzimuthDisplay.Angle = (double)HdrRotation.Value;
            SetSky(CCPServices.SkyRotation, HdrRotation.Value);
        }

        private void SkyIntensity_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyIntensity, SkyIntensity.Value);
        }

        private void Saturation_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkySaturation, Saturation.Value);
        }

        private unsafe void BrowseHdr_Click(object sender, EventArgs e)
        {
            openFileDialog1.Filter = "HDR Images|*.hdr;*.exr|All Files|*.*";
            // The dialog opens on the current file, so keeping it is just a matter of pressing OK.
            openFileDialog1.FileName = m_pHost->GetSkyFile(m_Which, 1);
            if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                m_pHost->SetSkyFile(m_Which, 1, openFileDialog1.FileName);
                ShowFile(openFileDialog1.FileName);
            }
        }
    }
}
