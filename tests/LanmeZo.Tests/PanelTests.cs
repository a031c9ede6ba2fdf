/*
 * Exercises the object properties, materials, drawing switching and render display panels end to
 * end through Session.Run on the room drawing. Setup that needs the open drawing goes in the
 * opened callback, which runs before the first typed line. Each step drives a dialog through
 * control and tool-strip item names and closes it. The assertions then inspect the current scene
 * through its native structures.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ArDisplayForm;
using ArWrapX64;
using Xunit;

namespace LanmeZo.Tests
{
    public unsafe class PanelTests
    {
        private static ArObject Obj(string name) { return ArScene.Current.FindObject(name); }

        [Fact]
        public void ObjectPropsSetFlagsOnTheSelectionAndEditItsDecals()
        {
            // Assigned inside the opened callback so the same object can be checked after the
            // dialog has written back to it.
            ArObject table = null;
            Session.Run(() =>
            {
                // Selecting Table and creating the two decals happen once the drawing is open and
                // before OBJECTPROPS is typed.
                ArScene.Current.Selection.Add(table = Obj("Table"));
                CCPServices.Instance->NewDecal("/tmp/a.png");
                CCPServices.Instance->NewDecal("/tmp/b.png");
                // Wall starts Thin and Alpha while Table is not Thin, so the mixed selection shows
                // checkThin unchecked. Toggling it on and then off clears Thin from both objects,
                // while Alpha stays on Wall and Glow is added to both.
                Obj("Wall").Flags = CObjPropInfo.Thin | CObjPropInfo.Alpha;
            }, "OBJECTPROPS Table Wall\n1,2,3\n", f =>
            {
                Assert.Equal("2 Objects Selected", f.Get<Label>("Status").Text);
                Assert.False(f.Get<CheckBox>("checkThin").Checked);
                ListView list = f.Get<ListView>("listDecal");
                Assert.Equal(new[] { "a.png", "b.png" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
                // Moving b.png up turns the list into b, a, and the position edit acts on b. Item
                // 1 is then a.png, which Remove takes out, leaving only b.png.
                list.Items[1].Selected = true;
                f.Item("decalMoveUp").PerformClick();
                f.Item("decalEditPosition").PerformClick();
                list.Items[1].Selected = true;
                f.Item("decalRemove").PerformClick();
                Assert.Equal("b.png", list.Items.Cast<ListViewItem>().Single().Text);
                f.Get<CheckBox>("luminaireGlow").Checked = true;
                f.Get<CheckBox>("checkThin").Checked = true;
                f.Get<CheckBox>("checkThin").Checked = false;
                f.Close();
            });
            CArDecal* decal = (CArDecal*)table.Decals.Single();
            Assert.Equal("/tmp/b.png", decal->GetFile());
            Assert.Equal(3, decal->m_Z);
            Assert.Equal(CObjPropInfo.Glow, table.Flags);
            Assert.Equal(CObjPropInfo.Alpha | CObjPropInfo.Glow, Obj("Wall").Flags);
        }

        [Fact]
        public void MaterialsTabMakesAttachesAssignsAndDragsMaterials()
        {
            // After MATERIALS, the typed lines answer the prompts in order: the colour for the
            // simple material, then Table for the attach, Walls for the layer action and Floor as
            // the drag target.
            string script = "MATERIALS\n0.1,0.2,0.3\nTable\nWalls\nFloor\n";
            Session.Run(script, f =>
            {
                ListView list = f.Get<ListView>("materialList");
                // There is one preview image per material of the room drawing, which the drawing
                // test lists as Oak, Steel and White.
                Assert.Equal(3, list.LargeImageList.Images.Count);
                f.Item("simpleMaterial").PerformClick();
                Assert.True(list.Items.Cast<ListViewItem>().Single(i => i.Text == "Solid Color").Selected);
                list.Items.Cast<ListViewItem>().Single(i => i.Text == "Oak").Selected = true;
                f.Item("attachMaterial").PerformClick();
                f.Item("materialLayers").PerformClick();
                ListViewItem steel = list.Items.Cast<ListViewItem>().Single(i => i.Text == "Steel");
                // The drag starts 5 pixels inside the Steel item and moves 40 pixels on each axis
                // with the left button held; its drop target comes from the Floor line of the
                // script.
                Point at = steel.Bounds.Location + new Size(5, 5);
                list.Raise("OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0));
                list.Raise("OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, at.X + 40, at.Y + 40, 0));
                f.Close();
            });
            CArMaterial* made = ArScene.Current.FindMaterial("Solid Color");
            // Component 2 of the colour is the third typed value, 0.3.
            Assert.Equal(0.3f, made->m_Color[2]);
            Assert.Equal("Oak", Obj("Table").Material);
            Assert.Equal("Oak", ArScene.Current.LayerMaterials["Walls"]);
            Assert.Equal("Steel", Obj("Floor").Material);
        }

        /// <summary>The scene is the drawing's: another drawing opened brings its own, a new drawing none.</summary>
        [Fact]
        public void EachDrawingOpenedBringsItsScene()
        {
            // Writes a minimal drawing in the host's text format: one line entity, plus a Box
            // object with a light and a single Red material.
            string other = Path.Combine(Path.GetTempPath(), "box.dwg");
            File.WriteAllLines(other, new[] { "ZALDELIX-DRAWING 1", "ENTITY LINE 0 0,0,0 1,1,0",
                "RENDEROBJECT Box|0|0,0,0|1,1,1|1,0,0", "RENDERLIGHT Box|2|5|0", "RENDERMATERIAL Red|0|1,0,0" });
            var lists = new List<string[]>();
            // Shared by the three MATERIALS steps; each call records that dialog's material names
            // in order.
            Action<Form> materials = f =>
            {
                lists.Add(f.Get<ListView>("materialList").Items.Cast<ListViewItem>().Select(i => i.Text).ToArray());
                f.Close();
            };
            // Windows open in this order: MATERIALS on room.dwg, MATERIALS on box.dwg, LIGHTPROPS
            // on Box, and MATERIALS after switching back. NEW opens no window, since no step is
            // left for one, and it leaves an empty scene.
            Session.Run("MATERIALS\nOPEN " + other + "\nMATERIALS\nLIGHTPROPS Box\nSWITCH room.dwg\nMATERIALS\nNEW\n", materials, materials, f =>
            {
                Assert.Equal("Box", f.Get<TextBox>("NameEdit").Text);
                f.Close();
            }, materials);
            Assert.Equal(new[] { "Oak", "Steel", "White" }, lists[0]);
            Assert.Equal(new[] { "Red" }, lists[1]);
            // Switching back to room.dwg restores its own materials instead of keeping those of
            // box.dwg.
            Assert.Equal(lists[0], lists[2]);
            Assert.Empty(ArScene.Current.Objects);
        }

        [Fact]
        public void RenderWindowAndRealTimeViewShowTheScene()
        {
            // An intensity of 0 makes the sky black, so a black corner next to a non-black centre
            // shows the wall was rendered. RENDER and RTVIEW each open one window.
            string output = Session.Run(() => ArScene.Current.Skies[0].Intensity = 0, "RENDER\nRTVIEW\n", f =>
            {
                DisplayButton display = f.Controls.OfType<DisplayButton>().Single();
                display.Refresh();
                // 320 by 240 is also the size the output line reports.
                Assert.Equal(new Size(320, 240), display.m_pBitmap.Size);
                Assert.Equal(Color.Black.ToArgb(), display.m_pBitmap.GetPixel(0, 0).ToArgb());      // the unlit sky
                Assert.NotEqual(Color.Black.ToArgb(), display.m_pBitmap.GetPixel(160, 120).ToArgb()); // the wall
                f.Close();
            }, f =>
            {
                RTDisplay view = f.Controls.OfType<RTDisplay>().Single();
                using (var shot = new Bitmap(view.Width, view.Height))
                {
                    // DrawToBitmap captures the real-time view so its pixels can be checked the
                    // same way as the rendered image.
                    view.DrawToBitmap(shot, new Rectangle(Point.Empty, shot.Size));
                    Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(0, 0).ToArgb());
                    Assert.NotEqual(Color.Black.ToArgb(), shot.GetPixel(view.Width / 2, view.Height / 2).ToArgb());
                }
                f.Close();
            });
            Assert.Contains("Rendered 320 x 240.", output);
        }
    }
}
