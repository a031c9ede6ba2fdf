using System;
using System.Windows.Forms;

namespace LanmeZo
{
	public class NavDisplay : Button
	{
		public unsafe CNavInfo* m_pInfo;

		public unsafe NavDisplay() : base()
		{
			m_pInfo = null;
			// Painting is forwarded to the form, so no double buffer is kept here.
			this.DoubleBuffered = false;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			/* The control's Paint handlers (our form's) draw the view. */
			base.OnPaint(e);
		}

		protected override bool IsInputKey(Keys keyData)
		{
			// Every key but Tab reaches the control, so Tab still moves focus.
			return (keyData != Keys.Tab);
		}

		/* No background drawing in paint event. */
		protected override void OnPaintBackground(PaintEventArgs e) { }

		/// <summary>
		/// Resizing raises no SizeChanged event.
		/// </summary>
		protected override void OnSizeChanged(EventArgs e) { }
	}
}
