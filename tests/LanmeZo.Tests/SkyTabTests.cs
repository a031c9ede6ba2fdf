/*
 * Drives the HDR and image sky dialogs and checks the values they write to the scene's skies. The
 * azimuth dial is driven by raising its protected mouse handlers directly. A press at a known
 * pixel therefore becomes a rotation or azimuth the test can predict.
 */
using System;
using System.Windows.Forms;
using ArWrapX64;
using Xunit;

namespace LanmeZo.Tests
{
    public class SkyTabTests
    {
        /// <summary>
        /// A single left-button press is enough for the dial to take the angle of that point.
        /// </summary>
        private static void Click(Control dial, int x, int y)
        {
            dial.Raise("OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
        }

        [Fact]
        public void HdrSkyTakesIntensitySaturationMirrorAndDialRotation()
        {
            Session.Run("HDRSKY\n", f =>
            {
                f.Get<NumericUpDown>("SkyIntensity").Value = 2.5m;
                f.Get<NumericUpDown>("Saturation").Value = 0.5m;
                f.Get<CheckBox>("Mirror").Checked = true;
                Control dial = f.Get<Control>("AzDisplay");
                Click(dial, 0, dial.Height / 2);      // due west of the centre
                // The HDR rotation is signed, so west reads -90.
                Assert.Equal(-90, (double)f.Get<NumericUpDown>("HdrRotation").Value, 0);
                f.Close();
            });
            ArSky sky = ArScene.Current.Skies[0];
            Assert.Equal(2.5f, sky.Intensity);
            Assert.Equal(0.5f, sky.Saturation);
            Assert.True(sky.Mirror);
            Assert.Equal(-90, sky.Rotation, 0);
        }

        [Fact]
        public void ImageSkyProjectionShowsItsControlsAndTheDialWrapsToPositive()
        {
            // IMAGESKY 1 edits the second sky; the first sky must keep its XScale of 1.
            Session.Run("IMAGESKY 1\n", f =>
            {
                f.Get<ComboBox>("Projection").SelectedIndex = 1;
                // Projection 1 shows Top and hides the scale fields; projection 0 reverses that.
                Assert.True(f.Get<NumericUpDown>("Top").Visible);
                Assert.False(f.Get<NumericUpDown>("XScale").Visible);
                f.Get<NumericUpDown>("Top").Value = 30;
                Control dial = f.Get<Control>("AzDisplay");
                // The image azimuth is kept positive, so the same west press gives 270 rather than
                // -90.
                Click(dial, 0, dial.Height / 2);
                Assert.Equal(270, (double)f.Get<NumericUpDown>("ImageAz").Value, 0);
                // Dragging to one pixel left of top centre lands just short of north, so the
                // azimuth ends between 355 and 360 rather than near 0.
                f.Get<Control>("AzDisplay").Raise("OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, dial.Width / 2 - 1, 0, 0));
                f.Get<ComboBox>("Projection").SelectedIndex = 0;
                Assert.True(f.Get<NumericUpDown>("XScale").Visible);
                f.Get<NumericUpDown>("XScale").Value = 3;
                f.Close();
            });
            ArSky sky = ArScene.Current.Skies[1];
            Assert.Equal(0, sky.Projection);
            Assert.Equal(30f, sky.Top);
            Assert.Equal(3f, sky.XScale);
            Assert.InRange(sky.Azimuth, 355f, 359.99f);
            Assert.Equal(1f, ArScene.Current.Skies[0].XScale);
        }
    }
}
