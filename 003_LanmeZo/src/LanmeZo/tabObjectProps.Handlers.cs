/*
 * Mirrors the host's object-property flags into checkboxes and its decal list into a Details-view
 * list, and sends each user change back through m_pHost. OnLoad sets the checkboxes while
 * m_bIgnore is 1, so the CheckedChanged handlers that fire from those assignments stop in SetFlag
 * instead of writing the loaded values back. Each decal button works on the selected row and asks
 * the host for the change. RefreshDecals then fetches the list pointer and count again and refills
 * the list, selecting the row where the changed decal now sits.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace LanmeZo
{
	public partial class tabObjectProps
	{
		/// <summary>
		/// Shows the flags the host put in m_pInfo and the decals in m_ppDecalList; the handlers
		/// send each change back.
		/// </summary>
		protected override unsafe void OnLoad(EventArgs e)
		{
			// The list is in Details view, which shows nothing without a column.
			if (listDecal.Columns.Count == 0)
				listDecal.Columns.Add("Decal", listDecal.ClientSize.Width - 4);
			m_bIgnore = 1;
			checkThin.Checked = (m_pInfo->m_Flags & CObjPropInfo.Thin) != 0;
			DaylightPortal.Checked = (m_pInfo->m_Flags & CObjPropInfo.DaylightPortal) != 0;
			Caustics.Checked = (m_pInfo->m_Flags & CObjPropInfo.Caustics) != 0;
			Alpha.Checked = (m_pInfo->m_Flags & CObjPropInfo.Alpha) != 0;
			luminaireGlow.Checked = (m_pInfo->m_Flags & CObjPropInfo.Glow) != 0;
			luminaireNoShadows.Checked = (m_pInfo->m_Flags & CObjPropInfo.NoShadow) != 0;
			luminaireNoLighting.Checked = (m_pInfo->m_Flags & CObjPropInfo.NoLighting) != 0;
			m_bIgnore = 0;
			// Runs after m_bIgnore is back to 0; -1 leaves no row selected.
			FillDecalList(-1);
			base.OnLoad(e);
		}

		/// <summary>Sets or clears one flag on every selected object, leaving their other flags.</summary>
		private unsafe void SetFlag(int flag, bool on)
		{
			if (m_bIgnore != 0)
				return;
			// Only the one bit changes, for example flags 0b101 with flag 0b100 turned off give
			// 0b001.
			m_pInfo->m_Flags = on ? m_pInfo->m_Flags | flag : m_pInfo->m_Flags & ~flag;
			// m_Changed is set to the single flag touched by this call, before the info goes to
			// the host.
			m_pInfo->m_Changed = flag;
			m_pHost->SetObjectProps(m_pInfo);
		}

		private void checkThin_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.Thin, checkThin.Checked); }
		private void DaylightPortal_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.DaylightPortal, DaylightPortal.Checked); }
		private void Caustics_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.Caustics, Caustics.Checked); }
		private void Alpha_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.Alpha, Alpha.Checked); }
		private void luminaireGlow_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.Glow, luminaireGlow.Checked); }
		private void luminaireNoShadows_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.NoShadow, luminaireNoShadows.Checked); }
		private void luminaireNoLighting_CheckedChanged(object sender, EventArgs e) { SetFlag(CObjPropInfo.NoLighting, luminaireNoLighting.Checked); }

		/// <summary>Lists the decals by image name and selects the one at index, if any.</summary>
		private unsafe void FillDecalList(int index)
		{
			// Cleared first so a refill replaces the rows instead of appending to them.
			listDecal.Items.Clear();
			for (int i = 0; i < m_nDecals; i++)
				listDecal.Items.Add(Path.GetFileName(m_ppDecalList[i]->GetFile()));
			// An index outside 0..m_nDecals-1, such as -1, selects nothing.
			if (index >= 0 && index < m_nDecals)
				listDecal.Items[index].Selected = true;
		}

		/// <summary>Takes the host's decal list afresh after a change.</summary>
		private unsafe void RefreshDecals(int index)
		{
			int count;
			// The list pointer and the count are replaced together, so later lookups index the new
			// list.
			m_ppDecalList = m_pHost->GetDecals(&count);
			m_nDecals = count;
			FillDecalList(index);
		}

		private int SelectedDecal
		{
			// The first selected row, or -1 when none is selected.
			get { return listDecal.SelectedIndices.Count > 0 ? listDecal.SelectedIndices[0] : -1; }
		}

		private unsafe void newDecal_Click(object sender, EventArgs e)
		{
			string file = GetDecalFile("");
			// Selects the old count as index: with 3 decals before, row 3 (the fourth) is
			// selected.
			if (file != null && m_pHost->NewDecal(file) != null)
				RefreshDecals(m_nDecals);
		}

		/// <summary>Properties: another image for the selected decal.</summary>
		private unsafe void decalProperties_Click(object sender, EventArgs e)
		{
			int index = SelectedDecal;
			if (index < 0)
				return;
			// The decal's current file is passed as the starting choice.
			string file = GetDecalFile(m_ppDecalList[index]->GetFile());
			if (file != null)
			{
				m_ppDecalList[index]->SetFile(file);
				RefreshDecals(index);
			}
		}

		private unsafe void decalEditPosition_Click(object sender, EventArgs e)
		{
			if (SelectedDecal >= 0)
				m_pHost->EditDecalPosition(m_ppDecalList[SelectedDecal]);
		}

		private unsafe void decalMoveUp_Click(object sender, EventArgs e)
		{
			int index = SelectedDecal;
			// Row 0 cannot move up, and -1 (nothing selected) is also caught by <= 0.
			if (index <= 0)
				return;
			m_pHost->MoveDecal(m_ppDecalList[index], -1);
			RefreshDecals(index - 1);
		}

		private unsafe void decalMoveDown_Click(object sender, EventArgs e)
		{
			int index = SelectedDecal;
			// The last row cannot move down: with 4 decals, index 3 returns.
			if (index < 0 || index >= m_nDecals - 1)
				return;
			m_pHost->MoveDecal(m_ppDecalList[index], 1);
			RefreshDecals(index + 1);
		}

		private unsafe void decalRemove_Click(object sender, EventArgs e)
		{
			int index = SelectedDecal;
			if (index < 0)
				return;
			m_pHost->RemoveDecal(m_ppDecalList[index]);
			// m_nDecals still holds the old count here, and the new last index is m_nDecals-2.
			// With 4 decals, removing index 3 selects 2 and removing index 1 selects the new row
			// 1. Removing the only decal gives -1, so nothing is selected.
			RefreshDecals(Math.Min(index, m_nDecals - 2));
		}
	}
}
