/*
 * Property panel for selected objects that turns the decal list's selection into enabled
 * context-menu items; the constructor allocates an unmanaged CObjPropInfo block that the
 * designer's Dispose frees.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace LanmeZo
{
	public partial class tabObjectProps : UserControl
	{
		public unsafe CCPServices* m_pHost;
		public int m_bIgnore;
		public int m_nSelected;
		public int m_nDecals;
		public unsafe CArDecal** m_ppDecalList;
		public unsafe CObjPropInfo* m_pInfo;

		public unsafe tabObjectProps() :
			base()
		{
			InitializeComponent();

			m_ppDecalList = null;
			m_nDecals = 0;
			m_nSelected = 0;
			m_bIgnore = 0;
			// AllocHGlobal does not zero memory, so the block's contents are undefined until
			// filled.
			m_pInfo = (CObjPropInfo*)Marshal.AllocHGlobal(sizeof(CObjPropInfo));
		}

		private string GetDecalFile(string pFileName)
		{
			openFileDialog1.Filter = "Image Files|*.jpg;*.png;*.tif;*.bmp";
			openFileDialog1.FilterIndex = 1;
			openFileDialog1.RestoreDirectory = true;
			openFileDialog1.FileName = pFileName;

			// Cancelling returns null, not the name passed in, so callers must check for null.
			if (openFileDialog1.ShowDialog() == DialogResult.OK)
				return openFileDialog1.FileName;
			else
				return null;
		}

		private void listDecal_SelectedIndexChanged(object sender, EventArgs e)
		{
			/* Something selected. */
			bool bHasSelection = listDecal.SelectedIndices.Count > 0;
			
			/* All of these need a selection. */
			decalProperties.Enabled = bHasSelection;
			decalEditPosition.Enabled = bHasSelection;
			decalRemove.Enabled = bHasSelection;

			/* Move decal dependent on position of selection. */
			if (bHasSelection)
			{
				// MultiSelect is off, so index 0 is the only selection; with 3 items, index 0
				// disables Move Up and index 2 disables Move Down.
				int nSelected = listDecal.SelectedIndices[0];
				decalMoveUp.Enabled = nSelected > 0;
				decalMoveDown.Enabled = nSelected < listDecal.Items.Count - 1;
			}
		}
	}
}
