/*
 * Drives the light properties and light deletion commands through Session.Run. Session.Run types
 * the script lines into the host on the room drawing and hands each dialog that opens to the next
 * step, in order. Each step sets controls by name and closes the dialog with a button. The test
 * then reads the lights back through the scene's native light pointers, which is why the class is
 * unsafe.
 */
using System.Windows.Forms;
using ArWrapX64;
using Xunit;

namespace LanmeZo.Tests
{
    public unsafe class LightDialogTests
    {
        /// <summary>
        /// Looks the name up in whichever scene is current after the run; a deleted object comes
        /// back null, as the last test relies on.
        /// </summary>
        private static ArObject Obj(string name) { return ArScene.Current.FindObject(name); }

        [Fact]
        public void OneLightEditedAndOkWritesItBack()
        {
            // One typed line opens one dialog, so there is one step; the rename to Desk is why the
            // light is read back under the new name below.
            string output = Session.Run("LIGHTPROPS Lamp\n", f =>
            {
                Assert.Equal("Lamp", f.Get<TextBox>("NameEdit").Text);
                f.Get<TextBox>("NameEdit").Text = "Desk";
                f.Get<NumericUpDown>("BrightnessEdit").Value = 75;
                // Index 1 of the units list is what arrives as m_Units 1 on the light.
                f.Get<ComboBox>("BrightnessUnits").SelectedIndex = 1;
                f.Get<CheckBox>("OnCheck").Checked = false;
                f.Get<CheckBox>("VisCheck").Checked = false;
                f.Get<Button>("OK").PerformClick();
            });
            Assert.Contains("1 light(s) changed.", output);
            // The check boxes come back as 0 or 1 ints on the native light.
            CArLight* light = Obj("Desk").Light;
            Assert.Equal(75f, light->m_Brightness);
            Assert.Equal(1, light->m_Units);
            Assert.Equal(0, light->m_On);
            Assert.Equal(0, light->m_Visible);
        }

        /// <summary>
        /// Several lights: the name is off, the beam angle only once all are spots, a changed
        /// property reaches every light and an untouched one keeps each light's value; Cancel
        /// changes nothing.
        /// </summary>
        [Fact]
        public void SeveralLightsTakeOnlyWhatChangedAndCancelKeepsThem()
        {
            // Two typed lines open two dialogs in turn: the first step serves the two-light edit,
            // the second serves the single-light edit that is cancelled.
            Session.Run("LIGHTPROPS Lamp Spot\nLIGHTPROPS Spot\n", f =>
            {
                Assert.False(f.Get<TextBox>("NameEdit").Enabled);
                Assert.False(f.Get<NumericUpDown>("BeamAngle").Enabled);
                // The beam angle is enabled only after the distribution is set for both lights, so
                // index 1 must make them all spots.
                f.Get<ComboBox>("Distribution").SelectedIndex = 1;
                Assert.True(f.Get<NumericUpDown>("BeamAngle").Enabled);
                f.Get<NumericUpDown>("BeamAngle").Value = 45;
                f.Get<NumericUpDown>("Strength").Value = 2;
                // Taking brightness from a file disables the brightness field, so brightness is
                // never written and stays per light.
                f.Get<CheckBox>("FromFileCheck").Checked = true;
                Assert.False(f.Get<NumericUpDown>("BrightnessEdit").Enabled);
                f.Get<Button>("OK").PerformClick();
            }, f =>
            {
                // Cancel must discard this 9, leaving the Strength of 2 set in the first dialog.
                f.Get<NumericUpDown>("Strength").Value = 9;
                f.Get<Button>("Cancel").PerformClick();
            });
            foreach (string name in new[] { "Lamp", "Spot" })
            {
                Assert.Equal(1, Obj(name).Light->m_Pattern);
                Assert.Equal(45f, Obj(name).Light->m_BeamAngle);
                Assert.Equal(2f, Obj(name).Light->m_Strength);
                Assert.Equal(1, Obj(name).Light->m_FromFile);
            }
            // Brightness was never touched, so each light keeps its own value: 60 for Lamp and 800
            // for Spot.
            Assert.Equal(60f, Obj("Lamp").Light->m_Brightness);
            Assert.Equal(800f, Obj("Spot").Light->m_Brightness);
        }

        [Fact]
        public void DeleteLightRemovesLightingOrDeletesOrCancels()
        {
            // Three commands open three dialogs. Remove strips the lighting from Lamp, Cancel
            // leaves Spot as it is, and Delete then deletes Spot.
            string output = Session.Run("DELETELIGHT Lamp\nDELETELIGHT Spot\nDELETELIGHT Spot\n",
                f => f.Get<Button>("Remove").PerformClick(),
                f => f.Get<Button>("Cancel").PerformClick(),
                f => f.Get<Button>("Delete").PerformClick());
            Assert.Contains("Lighting removed from 1 object(s).", output);
            Assert.Contains("1 object(s) deleted.", output);
            // Lamp still exists with a null light pointer, whereas Spot is gone from the scene.
            Assert.True(Obj("Lamp").Light == null);
            Assert.Null(Obj("Spot"));
        }
    }
}
