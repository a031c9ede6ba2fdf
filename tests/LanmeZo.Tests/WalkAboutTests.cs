/*
 * Drives the walk-about window and the view naming dialog, then checks the camera, named views and
 * raytrace output they leave in the scene. The walk-about test serves three windows in order: the
 * walk-about itself, the name dialog that opens while it is still showing, and the raytrace
 * display. The second test saves a view directly with VIEWNAME.
 */
using System.Linq;
using System.Windows.Forms;
using ArDisplayForm;
using ArWrapX64;
using Xunit;

namespace LanmeZo.Tests
{
    public unsafe class WalkAboutTests
    {
        [Fact]
        public void WalkSetViewNameItAndRaytrace()
        {
            Session.Run(() =>
            {
                // Sets the render size to 160 by 120 before the command, so the raytrace width and
                // the RenderDlg height can be checked.
                ArScene.Current.Settings->m_Res.m_Width = 160;
                ArScene.Current.Settings->m_Res.m_Height = 120;
            }, "WALKABOUT\n", f =>
            {
                // The display is a private field, so it is read by reflection.
                NavDisplay display = f.Field<NavDisplay>("m_pDisplay");
                Assert.Equal(display.Width * 3 / 4, display.Height);
                // The asserts below show that Up moved Y from -6 to -5 and Right turned the
                // azimuth to 5.
                display.Raise("OnKeyDown", new KeyEventArgs(Keys.Up));
                display.Raise("OnKeyDown", new KeyEventArgs(Keys.Right));
                f.Get<TrackBar>("FOV").Value = 90;
                // Setting Value raises no Scroll event, so OnScroll is raised for the dialog to
                // take the 90.
                f.Get<TrackBar>("FOV").Raise("OnScroll", System.EventArgs.Empty);
                f.Item("SetCurrentView").PerformClick();
                f.Item("NamedViews").PerformClick();
                Assert.Contains("Door", ((ToolStripComboBox)f.Item("NamedViewList")).Items.Cast<string>());
                f.Item("Raytrace").PerformClick();
                f.Item("ShowRaytrace").PerformClick();
                f.Close();
            }, viewName =>
            {
                viewName.Get<TextBox>("editName").Text = "Door";
                viewName.Get<Button>("OK").PerformClick();
            }, render =>
            {
                DisplayButton shown = render.Controls.OfType<DisplayButton>().Single();
                shown.Refresh();
                Assert.Equal(160, shown.m_pBitmap.Width);
                render.Close();
            });
            ArCamera view = ArScene.Current.View;
            Assert.Equal(-5, view.Y, 6);
            Assert.Equal(5, view.Azimuth, 6);
            Assert.Equal(90f, view.Fov);
            Assert.Equal("Door", ArScene.Current.NamedViews.Single().Key);
            Assert.Equal(120, ArScene.Current.RenderDlg->m_Height);
        }

        [Fact]
        public void ViewNameSavesTheCurrentView()
        {
            string output = Session.Run("VIEWNAME\n", f =>
            {
                // On the room drawing, the dialog proposes View1 as the name.
                Assert.Equal("View1", f.Get<TextBox>("editName").Text);
                f.Get<TextBox>("editName").Text = "Front";
                f.Get<Button>("OK").PerformClick();
            });
            Assert.Contains("View \"Front\" saved.", output);
            // The saved view keeps the camera's Y of -6.
            Assert.Equal(-6, ArScene.Current.NamedViews.Single(v => v.Key == "Front").Value.Y);
        }
    }
}
