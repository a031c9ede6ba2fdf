/*
 * Binds the image sky dialog's controls to the host's settings for sky m_Which: scale, offset,
 * top, bottom, azimuth, projection and the file of kind 2. OnLoad fills the controls while
 * m_bIgnore is set, so the events this raises do not go back to the host, and then updates the
 * projection controls and the azimuth dial. Each value handler sends its change through SetSky.
 * The projection list holds its writes while its drop-down is open and applies the choice when it
 * closes. The image button shows a thumbnail of the chosen file, or its name when the file cannot
 * be read as an image.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace LanmeZo
{
    public partial class ImageSkyForm
    {
        /// <summary>
        /// Shows the host's values for sky m_Which and the controls of its projection.
        /// </summary>
        protected override unsafe void OnLoad(EventArgs e)
        {
            if (m_pHost != null)
            {
                // Suppresses SetSky while the host's values are copied into the controls.
                m_bIgnore = 1;
                UpDown.Set(XScale, m_pHost->GetSky(m_Which, CCPServices.SkyXScale));
                UpDown.Set(YScale, m_pHost->GetSky(m_Which, CCPServices.SkyYScale));
                UpDown.Set(XOffset, m_pHost->GetSky(m_Which, CCPServices.SkyXOffset));
                UpDown.Set(YOffset, m_pHost->GetSky(m_Which, CCPServices.SkyYOffset));
                UpDown.Set(Top, m_pHost->GetSky(m_Which, CCPServices.SkyTop));
                UpDown.Set(Bottom, m_pHost->GetSky(m_Which, CCPServices.SkyBottom));
                UpDown.Set(ImageAz, m_pHost->GetSky(m_Which, CCPServices.SkyAzimuth));
                // The host returns the projection as a float, which is truncated to the list
                // index.
                Projection.SelectedIndex = (int)m_pHost->GetSky(m_Which, CCPServices.SkyProjection);
                ShowImage(m_pHost->GetSkyFile(m_Which, 2));
                m_bIgnore = 0;
            }
            // Runs after the projection is set, so the controls shown suit the loaded projection.
            SetImageProjectionControls();
            m_pAzimuthDisplay.Angle = (double)ImageAz.Value;
            base.OnLoad(e);
        }

        private unsafe void SetSky(int item, decimal value)
        {
            if (m_bIgnore == 0)
            {
                m_pHost->SetSky(m_Which, item, (float)value);
            }
        }

        /// <summary>The image button shows a thumbnail of the image, or its name when it cannot be read.</summary>
        private void ShowImage(string file)
        {
            // The old thumbnail is detached from the button before it is disposed, so the button
            // never paints a disposed image.
            Image old = imageButton.BackgroundImage;
            imageButton.BackgroundImage = null;
            imageButton.Text = string.IsNullOrEmpty(file) ? "Choose Image..." : Path.GetFileName(file);
            toolTip1.SetToolTip(imageButton, file);
            if (old != null)
                old.Dispose();
            // File.Exists is false for a null or empty path, so the button keeps the text set
            // above.
            if (!File.Exists(file))
                return;
            try
            {
                // The thumbnail is a separate image, so the loaded image can be disposed and the
                // file let go at once; it is 8 pixels smaller than the button on each axis.
                using (Image image = Image.FromFile(file))
                    imageButton.BackgroundImage = image.GetThumbnailImage(imageButton.Width - 8, imageButton.Height - 8, null, IntPtr.Zero);
                // The text is cleared only when a thumbnail was made.
                imageButton.Text = "";
            }
            catch (OutOfMemoryException)
            {
                // Not an image the control can read: the name stays on the button.
            }
        }

        private void XScale_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyXScale, XScale.Value);
        }

        private void YScale_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyYScale, YScale.Value);
        }

        private void XOffset_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyXOffset, XOffset.Value);
        }

        private void YOffset_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyYOffset, YOffset.Value);
        }

        private void Top_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyTop, Top.Value);
        }

        private void Bottom_ValueChanged(object sender, EventArgs e)
        {
            SetSky(CCPServices.SkyBottom, Bottom.Value);
        }

        private void ImageAz_ValueChanged(object sender, EventArgs e)
        {
            m_pAzimuthDisplay.Angle = (double)ImageAz.Value;
            SetSky(CCPServices.SkyAzimuth, ImageAz.Value);
        }

        private void Projection_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Writes nothing during loading, while the drop-down is open, or when nothing is
            // selected (-1).
            if (m_bIgnore != 0 || Projection.SelectedIndex < 0)
                return;
            // The index goes to the host as a decimal, then a float, like the other sky values.
            SetSky(CCPServices.SkyProjection, Projection.SelectedIndex);
            SetImageProjectionControls();
        }

        /// <summary>
        /// While the list is open, moving through it only previews the choice; the one it closes
        /// on is applied.
        /// </summary>
        private void Projection_DropDown(object sender, EventArgs e)
        {
            // Holds SelectedIndexChanged back while the list is open, so moving through it writes
            // nothing to the host.
            m_bIgnore = 1;
        }

        private void Projection_DropDownClosed(object sender, EventArgs e)
        {
            // The flag is cleared first, otherwise the call below would return without applying
            // the final choice.
            m_bIgnore = 0;
            Projection_SelectedIndexChanged(sender, e);
        }

        private unsafe void imageButton_Click(object sender, EventArgs e)
        {
            openFileDialog1.Filter = "Image Files|*.jpg;*.png;*.tif;*.bmp|All Files|*.*";
            openFileDialog1.FileName = m_pHost->GetSkyFile(m_Which, 2);
            if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                // File kind 2 is the image this dialog works with, as in OnLoad.
                m_pHost->SetSkyFile(m_Which, 2, openFileDialog1.FileName);
                ShowImage(openFileDialog1.FileName);
            }
        }
    }
}
