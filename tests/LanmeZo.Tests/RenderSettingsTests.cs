/*
 * Checks that the render settings dialog's resolution modes and depth of field reach the current
 * scene's native settings, which are read through Res after the dialog closes. Each test types
 * RENDERSETTINGS and drives one dialog. The first test also answers the point prompt that the
 * picked-distance button raises.
 */
using System.Windows.Forms;
using ArWrapX64;
using Xunit;

namespace LanmeZo.Tests
{
    public unsafe class RenderSettingsTests
    {
        /// <summary>
        /// The address is taken again on each read, so it points into the scene that is current at
        /// that moment.
        /// </summary>
        private static CArResolution* Res { get { return &ArScene.Current.Settings->m_Res; } }

        [Fact]
        public void PixelsAndDepthOfFieldWithPickedDistanceReachTheSettings()
        {
            // The typed point 5,0,1.7 answers the prompt from PickDistance.
            Session.Run("RENDERSETTINGS\n5,0,1.7\n", f =>
            {
                // The button is disabled at first; the click below only takes effect because
                // setting the depth of field has enabled it.
                Assert.False(f.Get<Button>("PickDistance").Enabled);
                f.Get<RadioButton>("radioPixels").Checked = true;
                f.Get<NumericUpDown>("pixelWidth").Value = 640;
                f.Get<NumericUpDown>("pixelHeight").Value = 480;
                // 640 times 480 gives 307200.
                Assert.Equal(307200, f.Get<NumericUpDown>("totalPixels").Value);
                f.Get<NumericUpDown>("DepthOfField").Value = 0.5m;
                f.Get<Button>("PickDistance").PerformClick();     // the eye is at 5,-6,1.7
                f.Close();
            });
            Assert.Equal(1, Res->m_Mode);
            Assert.Equal(640, Res->m_Width);
            Assert.Equal(480, Res->m_Height);
            Assert.Equal(0.5f, ArScene.Current.Settings->m_DepthOfField);
            // From the eye at 5,-6,1.7 to the picked point 5,0,1.7 is 6 units, compared to three
            // places.
            Assert.Equal(6f, ArScene.Current.Settings->m_FocalDistance, 3);
        }

        /// <summary>
        /// Viewport: the total pixels take the viewport's 4:3. Print: page times density, and a
        /// change of units converts page and density so the pixels stay. Only the chosen mode's
        /// fields are editable.
        /// </summary>
        [Fact]
        public void ResolutionModesLinkTheirFields()
        {
            Session.Run("RENDERSETTINGS\n", f =>
            {
                // At the viewport's 4:3, 120000 pixels give 400 by 300, since 400 times 300 is
                // 120000.
                f.Get<NumericUpDown>("totalPixels").Value = 120000;
                Assert.Equal(400, f.Get<NumericUpDown>("pixelWidth").Value);
                Assert.Equal(300, f.Get<NumericUpDown>("pixelHeight").Value);
                Assert.False(f.Get<NumericUpDown>("pixelWidth").Enabled);
                f.Get<RadioButton>("radioPrint").Checked = true;
                Assert.True(f.Get<NumericUpDown>("pageWidth").Enabled);
                Assert.False(f.Get<NumericUpDown>("totalPixels").Enabled);
                // 5 page units at 100 pixels each give 500 pixels wide; at the same aspect the
                // height is 300, so the total is 150000.
                f.Get<NumericUpDown>("pageWidth").Value = 5;
                f.Get<NumericUpDown>("pageDensity").Value = 100;
                Assert.Equal(500, f.Get<NumericUpDown>("pixelWidth").Value);
                Assert.Equal(150000, f.Get<NumericUpDown>("totalPixels").Value);
                // Units index 1 converts the page from inches to centimetres: 5 becomes 12.7 and
                // 100 per unit becomes 39.37, which keeps 500 pixels.
                f.Get<ComboBox>("pageUnits").SelectedIndex = 1;
                Assert.Equal(12.7m, f.Get<NumericUpDown>("pageWidth").Value);
                Assert.Equal(39.37m, f.Get<NumericUpDown>("pageDensity").Value);
                Assert.Equal(500, f.Get<NumericUpDown>("pixelWidth").Value);
                f.Close();
            });
            // Mode 2 is print, just as radioPixels gave mode 1 in the first test.
            Assert.Equal(2, Res->m_Mode);
            Assert.Equal(1, Res->m_Units);
            Assert.Equal(12.7f, Res->m_PageWidth, 3);
            Assert.Equal(39.37f, Res->m_Density, 3);
            Assert.Equal(500, Res->m_Width);     // 12.7 cm at 39.37 a centimeter
        }
    }
}
