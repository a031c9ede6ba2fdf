/*
 * Edits one or more lights at once through the m_nLights lights starting at m_pLight. OnLoad shows
 * the first light's values while m_bIgnore is set, so the handlers raised by filling the controls
 * do not write them to every light. Each handler then wraps its change in a LightEdit and hands it
 * to EditLights, which applies it to each light in turn. The distribution and from-file handlers
 * also update bits of m_Varies and call EnableControls so only the controls that apply stay
 * usable.
 */
namespace LanmeZo
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class LightPropsForm
    {
        /// <summary>
        /// Each edit gets a pointer to one light and changes it in place.
        /// </summary>
        private unsafe delegate void LightEdit(CArLight* light);

        /// <summary>
        /// Shows the first light's values. With several lights each property the user changes is
        /// written to all of them, and the ones left alone keep each light's own value.
        /// </summary>
        protected override unsafe void OnLoad(EventArgs e)
        {
            // With no lights the controls keep their designer values.
            if (this.m_nLights > 0)
            {
                CArLight* light = this.m_pLight;
                this.m_bIgnore = 1;
                this.OnCheck.Checked = light->m_On != 0;
                this.VisCheck.Checked = light->m_Visible != 0;
                // With several lights the name box is left empty, because no one name applies to
                // all of them.
                this.NameEdit.Text = this.m_nLights == 1 ? light->GetName() : "";
                this.Distribution.SelectedIndex = light->m_Pattern;
                UpDown.Set(this.BeamAngle, light->m_BeamAngle);
                this.FileName.Text = light->GetFile();
                this.FromFileCheck.Checked = light->m_FromFile != 0;
                UpDown.Set(this.BrightnessEdit, light->m_Brightness);
                this.BrightnessUnits.SelectedIndex = light->m_Units;
                UpDown.Set(this.Strength, light->m_Strength);
                this.ObjectColor.Checked = light->m_ObjectColor != 0;
                this.m_bIgnore = 0;
            }
            base.OnLoad(e);
        }

        /// <summary>Applies one change to every light being edited, unless the change comes from loading.</summary>
        private unsafe void EditLights(LightEdit edit)
        {
            // Also drops edits raised by OnLoad filling the controls.
            if (this.m_bIgnore != 0)
            {
                return;
            }
            for (int i = 0; i < this.m_nLights; i++)
            {
                // The lights lie one after another in memory, so light i is at m_pLight + i.
                edit(this.m_pLight + i);
            }
        }

        private unsafe void OnCheck_CheckedChanged(object sender, EventArgs e)
        {
            // The value is read once from the control before the edit runs for each light.
            int on = this.OnCheck.Checked ? 1 : 0;
            this.EditLights(light => light->m_On = on);
        }

        private unsafe void VisCheck_CheckedChanged(object sender, EventArgs e)
        {
            int visible = this.VisCheck.Checked ? 1 : 0;
            this.EditLights(light => light->m_Visible = visible);
        }

        private unsafe void NameEdit_TextChanged(object sender, EventArgs e)
        {
            // Only a single light can be renamed; EnableControls disables the box otherwise.
            string name = this.NameEdit.Text;
            if (this.m_nLights == 1)
            {
                this.EditLights(light => light->SetName(name));
            }
        }

        /// <summary>
        /// The pattern decides which controls apply: the beam angle (bit 4) for a spot, the file
        /// (bit 16) for goniometry.
        /// </summary>
        private unsafe void Distribution_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Skips loading and the -1 index the list reports when nothing is selected; this
            // return also skips EnableControls.
            if (this.m_bIgnore != 0 || this.Distribution.SelectedIndex < 0)
            {
                return;
            }
            int pattern = this.Distribution.SelectedIndex;
            this.EditLights(light => light->m_Pattern = pattern);
            // Both bits are cleared, then bit 4 is set for pattern 1 and bit 16 for pattern 3:
            // m_Varies 12 with pattern 3 gives (12 & ~20) | 16 = 24.
            this.m_Varies = (this.m_Varies & ~(4 | 16)) | (pattern == 1 ? 4 : 0) | (pattern == 3 ? 16 : 0);
            this.EnableControls();
        }

        private unsafe void BeamAngle_ValueChanged(object sender, EventArgs e)
        {
            float angle = (float)this.BeamAngle.Value;
            this.EditLights(light => light->m_BeamAngle = angle);
        }

        private unsafe void Browse_Click(object sender, EventArgs e)
        {
            this.openFileDialog1.Filter = "IES Files|*.ies|All Files|*.*";
            // The dialog starts on the file shown in the box.
            this.openFileDialog1.FileName = this.FileName.Text;
            if (this.openFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                string file = this.openFileDialog1.FileName;
                this.FileName.Text = file;
                this.EditLights(light => light->SetFile(file));
            }
        }

        /// <summary>Brightness from the file leaves the brightness value and units (bit 8) off.</summary>
        private unsafe void FromFileCheck_CheckedChanged(object sender, EventArgs e)
        {
            // Loading sets the box without touching the lights or m_Varies.
            if (this.m_bIgnore != 0)
            {
                return;
            }
            int fromFile = this.FromFileCheck.Checked ? 1 : 0;
            this.EditLights(light => light->m_FromFile = fromFile);
            // Checked clears bit 8 and unchecked sets it: 8 becomes 0 when checked, and 0 becomes
            // 8 when unchecked.
            this.m_Varies = fromFile != 0 ? this.m_Varies & ~8 : this.m_Varies | 8;
            this.EnableControls();
        }

        private unsafe void BrightnessEdit_ValueChanged(object sender, EventArgs e)
        {
            float brightness = (float)this.BrightnessEdit.Value;
            this.EditLights(light => light->m_Brightness = brightness);
        }

        private unsafe void BrightnessUnits_SelectedIndexChanged(object sender, EventArgs e)
        {
            int units = this.BrightnessUnits.SelectedIndex;
            // -1 means nothing is selected and is not written.
            if (units >= 0)
            {
                this.EditLights(light => light->m_Units = units);
            }
        }

        private unsafe void Strength_ValueChanged(object sender, EventArgs e)
        {
            float strength = (float)this.Strength.Value;
            this.EditLights(light => light->m_Strength = strength);
        }

        /// <summary>The chosen colour goes to the button, to m_pCol (RGB, 0 to 1) and to every light.</summary>
        private unsafe void Color_Click(object sender, EventArgs e)
        {
            using (ColorDialog dialog = new ColorDialog())
            {
                dialog.Color = this.Color.BackColor;
                dialog.FullOpen = true;
                if (dialog.ShowDialog(this) != DialogResult.OK)
                {
                    return;
                }
                System.Drawing.Color c = dialog.Color;
                this.Color.BackColor = c;
                // Channels are scaled to 0..1: red 128 gives 128 / 255 = 0.502.
                float[] rgb = { c.R / 255f, c.G / 255f, c.B / 255f };
                for (int i = 0; i < 3; i++)
                {
                    // m_pCol may be null, and then only the button and the lights get the colour.
                    if (this.m_pCol != null)
                    {
                        this.m_pCol[i] = rgb[i];
                    }
                    this.EditLights(light => light->m_Color[i] = rgb[i]);
                }
            }
        }

        private unsafe void ObjectColor_CheckedChanged(object sender, EventArgs e)
        {
            int objectColor = this.ObjectColor.Checked ? 1 : 0;
            this.EditLights(light => light->m_ObjectColor = objectColor);
        }
    }
}
