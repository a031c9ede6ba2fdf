/*
 * Builds the material tab's list and menu actions on top of a native host (m_pHost), which
 * creates, loads, copies, edits, saves and attaches materials while this code keeps the list view
 * in step. Each new, loaded or copied material goes through AddMaterial, which ignores a null from
 * the host and otherwise adds an item with the material's name. Later actions find the material
 * again by looking up the item's text with FindMaterial, so the list text and the host's material
 * name must stay the same. Thumbnails are drawn from the material's colour, transparency and
 * gloss, and a captured mouse press becomes a drag of the material once the pointer moves far
 * enough.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace LanmeZo
{
    public partial class tabMaterials
    {
        /// <summary>
        /// A 50x50 ball in the material's colour: glossier materials get a brighter highlight,
        /// clearer ones let more of the white ground through.
        /// </summary>
        private unsafe Image GetMaterialThumbnail(CArMaterial* pMat)
        {
            // Alpha falls from 255 for an opaque material to (int)(255 * 0.3) = 76 for a fully
            // transparent one; a transparency of 0.5 gives (int)(255 * 0.65) = 165.
            Color color = Color.FromArgb((int)(255 * (1 - 0.7f * pMat->m_Transparency)), Channel(pMat->m_Color[0]), Channel(pMat->m_Color[1]), Channel(pMat->m_Color[2]));
            // The highlight keeps the same alpha and moves each channel part of the way to 255,
            // more so for higher gloss.
            Color highlight = Color.FromArgb(color.A, Lighter(color.R, pMat->m_Gloss), Lighter(color.G, pMat->m_Gloss), Lighter(color.B, pMat->m_Gloss));
            Bitmap image = new Bitmap(50, 50);
            using (Graphics g = Graphics.FromImage(image))
            using (GraphicsPath ball = new GraphicsPath())
            {
                g.Clear(Color.White);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                // The ball is a 42-pixel circle inset 4 pixels from each edge, so its centre is at
                // (25, 25).
                ball.AddEllipse(4, 4, 42, 42);
                using (PathGradientBrush brush = new PathGradientBrush(ball))
                {
                    // Putting the gradient's centre at (18, 18), up and left of the ball's centre,
                    // makes the brightest spot look like a reflection rather than a flat disc.
                    brush.CenterPoint = new PointF(18, 18);
                    brush.CenterColor = highlight;
                    brush.SurroundColors = new Color[] { color };
                    g.FillPath(brush, ball);
                }
            }
            return image;
        }

        private static int Channel(float value)
        {
            // Clamps the value to 0..1 before scaling and truncating: 0.5 gives 127, 1.2 gives 255
            // and -0.1 gives 0.
            return (int)(Math.Max(0, Math.Min(1, value)) * 255);
        }

        private static int Lighter(int channel, float gloss)
        {
            // Moves the channel toward 255 by 30% of the gap plus 70% times gloss: channel 100
            // with gloss 0 gives 100 + (int)(155 * 0.3) = 146, and with gloss 1 it gives 255.
            return channel + (int)((255 - channel) * (0.3f + 0.7f * gloss));
        }

        private unsafe CArMaterial* SelectedMaterial
        {
            // Null unless exactly one item is selected; the material is found by the item's text,
            // not stored on the item.
            get { return materialList.SelectedItems.Count == 1 ? m_pHost->FindMaterial(materialList.SelectedItems[0].Text) : null; }
        }

        private unsafe void AddMaterial(CArMaterial* pMat)
        {
            // Host calls return null when no material was made or loaded, and then nothing is
            // added to the list.
            if (pMat == null)
                return;
            // The name is pinned so AddItem gets a stable char pointer for the length of the call.
            fixed (char* pName = pMat->GetName())
                AddItem(pName, pMat, 1);
        }

        private unsafe void NewMaterial(int kind)
        {
            // The host makes a material of the given kind; the menu handlers below pass kinds 0 to
            // 7.
            AddMaterial(m_pHost->NewMaterial(kind));
        }

        private void simpleMaterial_Click(object sender, EventArgs e) { NewMaterial(0); }
        private void metalMaterial_Click(object sender, EventArgs e) { NewMaterial(1); }
        private void glassMaterial_Click(object sender, EventArgs e) { NewMaterial(2); }
        private void plasticMaterial_Click(object sender, EventArgs e) { NewMaterial(3); }
        private void glossyMaterial_Click(object sender, EventArgs e) { NewMaterial(4); }
        private void glazedMaterial_Click(object sender, EventArgs e) { NewMaterial(5); }
        private void texturedMaterial_Click(object sender, EventArgs e) { NewMaterial(6); }
        private void advancedMaterial_Click(object sender, EventArgs e) { NewMaterial(7); }

        private unsafe void materialOpen_Click(object sender, EventArgs e)
        {
            openFileDialog1.Filter = "Material Files|*.mat|All Files|*.*";
            // Clearing the name keeps the previous choice out of the dialog.
            openFileDialog1.FileName = "";
            if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
                AddMaterial(m_pHost->LoadMaterial(openFileDialog1.FileName));
        }

        private unsafe void saveMaterial_Click(object sender, EventArgs e)
        {
            CArMaterial* pMat = SelectedMaterial;
            if (pMat == null)
                return;
            saveFileDialog1.Filter = "Material Files|*.mat|All Files|*.*";
            // Suggests the material's own name with the .mat extension as the file name.
            saveFileDialog1.FileName = pMat->GetName() + ".mat";
            if (saveFileDialog1.ShowDialog(this) == DialogResult.OK)
                m_pHost->SaveMaterial(pMat, saveFileDialog1.FileName);
        }

        /// <summary>Opens the item's material in the editor and redraws its thumbnail.</summary>
        private unsafe void EditItem(ListViewItem item)
        {
            CArMaterial* pMat = m_pHost->FindMaterial(item.Text);
            // Nothing is redrawn when the material is not found or the host's editor returns 0.
            if (pMat == null || m_pHost->EditMaterial(pMat) == 0)
                return;
            // Only an item that already has a thumbnail gets the redrawn one, at the same image
            // index.
            if (item.ImageIndex >= 0)
                materialList.LargeImageList.Images[item.ImageIndex] = GetMaterialThumbnail(pMat);
            // Invalidating makes the list repaint with the new thumbnail.
            materialList.Invalidate();
        }

        private void materialEdit_Click(object sender, EventArgs e)
        {
            if (materialList.SelectedItems.Count == 1)
                EditItem(materialList.SelectedItems[0]);
        }

        private unsafe void copyMaterial_Click(object sender, EventArgs e)
        {
            CArMaterial* pMat = SelectedMaterial;
            if (pMat != null)
                AddMaterial(m_pHost->CopyMaterial(pMat));
        }

        private unsafe void attachMaterial_Click(object sender, EventArgs e)
        {
            CArMaterial* pMat = SelectedMaterial;
            if (pMat != null)
                m_pHost->AttachMaterial(pMat);
        }

        private unsafe void removeMaterial_Click(object sender, EventArgs e)
        {
            // Unlike the other actions, removal does not use the list selection; the host is asked
            // with no material.
            m_pHost->RemoveMaterial();
        }

        private unsafe void materialLayers_Click(object sender, EventArgs e)
        {
            CArMaterial* pMat = SelectedMaterial;
            if (pMat != null)
                m_pHost->AssignMaterialToLayers(pMat);
        }

        private unsafe void materialMapping_Click(object sender, EventArgs e)
        {
            m_pHost->MaterialMapping();
        }

        private void materialList_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // HitTest gives the item under the pointer, or null when the double click lands on
            // empty space.
            ListViewItem item = materialList.HitTest(e.Location).Item;
            if (item != null)
                EditItem(item);
        }

        /// <summary>
        /// Once the press on an item has moved past the drag distance, the material is dragged
        /// into the drawing.
        /// </summary>
        private unsafe void materialList_MouseMove(object sender, MouseEventArgs e)
        {
            // Acts only while a press has been captured and the left button is still held.
            if (m_bCaptured == 0 || e.Button != MouseButtons.Left)
                return;
            Size drag = SystemInformation.DragSize;
            // The pointer must move more than half the system drag size on either axis: with a 4 x
            // 4 drag size, 3 pixels starts a drag and 2 pixels does not.
            if (Math.Abs(e.X - m_CapturedLocation.X) <= drag.Width / 2 && Math.Abs(e.Y - m_CapturedLocation.Y) <= drag.Height / 2)
                return;
            // The capture is cleared first, so one press starts at most one drag even though more
            // move events follow.
            m_bCaptured = 0;
            CArMaterial* pMat = m_pHost->FindMaterial(m_pCapturedItem.Text);
            if (pMat != null)
                m_pInput->DragMaterial(pMat);
        }
    }
}
