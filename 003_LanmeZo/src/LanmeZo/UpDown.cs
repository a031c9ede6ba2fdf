using System;
using System.Windows.Forms;

namespace LanmeZo
{
	/// <summary>Puts a host value into a numeric box, held within the box's range.</summary>
	internal static class UpDown
	{
		public static void Set(NumericUpDown box, double value)
		{
			box.Value = Math.Max(box.Minimum, Math.Min(box.Maximum, (decimal)value));
		}
	}
}
