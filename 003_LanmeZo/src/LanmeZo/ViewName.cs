/*
 * Modal name editor: the caller sets m_pName before showing it, Shown copies it into the box, and
 * only OK writes the edited text back.
 */
using System;
using System.Windows.Forms;

namespace LanmeZo
{
	public partial class ViewName : Form
	{
		public string m_pName;

		public ViewName()
		{
			InitializeComponent();
		}

		void Name_TextChanged(object sender, EventArgs e)
		{
		}

		void Cancel_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		void OK_Click(object sender, EventArgs e)
		{
			m_pName = editName.Text;
			DialogResult = DialogResult.OK;
			Close();
		}

		void ViewName_Shown(object sender, EventArgs e)
		{
			editName.Text = m_pName;
		}
	}
}
