/*
 * Gives tool strips a fixed, fully opaque grey gradient that darkens from 220 at the start,
 * through 200 in the middle, to 160 at the end.
 */
using System.Drawing;
using System.Windows.Forms;

namespace LanmeZo
{
	public class ToolstripColors : ProfessionalColorTable
	{
		public override Color ToolStripGradientEnd
		{
			get
			{
				return Color.FromArgb(255, 160, 160, 160);
			}
		}

		public override Color ToolStripGradientMiddle
		{
			get
			{
				return Color.FromArgb(255, 200, 200, 200);
			}
		}

		public override Color ToolStripGradientBegin
		{
			get
			{
				return Color.FromArgb(255, 220, 220, 220);
			}
		}
	}
}
