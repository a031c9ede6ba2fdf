/*
 * Paints the native view by having it render straight into a new bitmap the size of the client
 * area, then drawing that bitmap unscaled at the top left. Nothing is drawn from the view when
 * there is no view or the area is empty.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace ArDisplayForm
{
	public partial class RTDisplay
	{
		/// <summary>Draws the native view at the control's size, straight over the old picture.</summary>
		protected override unsafe void OnPaint(PaintEventArgs e)
		{
			int width = ClientSize.Width, height = ClientSize.Height;
			if (m_pView != null && width > 0 && height > 0)
			{
				using (Bitmap image = new Bitmap(width, height, PixelFormat.Format32bppArgb))
				{
					BitmapData bits = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
					// The view writes 32-bit pixels into the locked buffer, using the stride the
					// bitmap reports rather than width * 4.
					m_pView->Render((byte*)bits.Scan0, width, height, bits.Stride);
					image.UnlockBits(bits);
					e.Graphics.DrawImageUnscaled(image, 0, 0);
				}
			}
			// The base call still raises the Paint event for any handlers.
			base.OnPaint(e);
		}
	}
}
