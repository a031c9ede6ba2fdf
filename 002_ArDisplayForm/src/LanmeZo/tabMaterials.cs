/*
 * Shows materials as named entries in a list view, with optional 50x50 thumbnails in icon view.
 * Callers pass native name and material pointers to AddItem, which adds the entry and its image.
 * The save, edit, copy and attach actions are enabled only while exactly one entry is selected. A
 * mouse-down on an item records that item and point in shared fields, and mouse-up clears the
 * flag.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace LanmeZo
{
    public partial class tabMaterials : UserControl
    {
        public tabMaterials()
        {
            InitializeComponent();

            // Setup icon display
            materialList.LargeImageList = new ImageList();
            materialList.LargeImageList.ImageSize = new System.Drawing.Size(50, 50);
            materialList.LargeImageList.ColorDepth = ColorDepth.Depth24Bit;

            // No item is held until a mouse-down lands on one.
            m_bCaptured = 0;
        }

        /// <summary>
        /// A nonzero bSelected selects the new entry and scrolls to it; a null material leaves it
        /// without an image. Returns 1 on each path.
        /// </summary>
        public unsafe int AddItem(char* pName, CArMaterial* pMat, int bSelected)
        {
            ListView list = materialList;
            ListViewItem item = list.Items.Add(new string(pName));

            // Select it?
            if (bSelected != 0)
            {
                item.Selected = true;
                list.EnsureVisible(item.Index);
            }

            if (pMat == null)
                return 1;

            System.Drawing.Image img = GetMaterialThumbnail(pMat);
            if (img != null)
            {
                list.LargeImageList.Images.Add(img);
                // The new image is last in the list, so a third image gets index 2.
                item.ImageIndex = list.LargeImageList.Images.Count - 1;
            }

            return 1;
        }

        private void materialList_SelectedIndexChanged(object sender, EventArgs e)
        {
            bool bEnabled;

            if (materialList.SelectedItems.Count == 1)
                bEnabled = true;
            else
                bEnabled = false;

            attachMaterial.Enabled = bEnabled;
            editMaterial.Enabled = bEnabled;
            materialEdit.Enabled = bEnabled;
            materialSave.Enabled = bEnabled;
            saveMaterial.Enabled = bEnabled;
            copyMaterial.Enabled = bEnabled;
        }

        private void newMaterial_ButtonClick(object sender, EventArgs e)
        {
            // Clicking the main part of the button opens the same menu as its arrow.
            newMaterial.ShowDropDown();
        }

        private void materialList_MouseDown(object sender, MouseEventArgs e)
        {
            // A click on empty space finds no item and leaves the earlier capture fields as they
            // were.
            ListViewItem refItem = materialList.HitTest(e.Location).Item;

            if (refItem == null)
                return;

            m_bCaptured = 1;
            m_CapturedLocation = e.Location;
            m_pCapturedItem = refItem;
        }

        private void materialList_MouseUp(object sender, MouseEventArgs e)
        {
            // Only the flag is cleared; the item and point keep their last values.
            m_bCaptured = 0;
        }

        private void showList_Click(object sender, EventArgs e)
        {
            showList.Checked = true;
            showIcons.Checked = false;
            materialList.View = View.List;
        }

        private void showIcons_Click(object sender, EventArgs e)
        {
            showList.Checked = false;
            showIcons.Checked = true;
            materialList.View = View.LargeIcon;
        }

        private void newMaterial_DropDownClosed(object sender, EventArgs e)
        {
            Refresh();
        }
    }
}
