using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace ArDisplayForm
{
	public partial class DisplayButton
	{
		/// <summary>
		/// The client area changed size: take the render window's image if it has a new one, and
		/// draw again to the new size.
		/// </summary>
		private new void Resize(object sender, EventArgs e)
		{
			TakeImage();
			Invalidate();
		}

		/// <summary>Wraps the render window's DIB bits in m_pBitmap when they are not the ones shown.</summary>
		private unsafe void TakeImage()
		{
			if (m_pRenderDlg == null || m_pRenderDlg->m_pBits == m_pDibBits)
				return;
			if (m_pBitmap != null)
				m_pBitmap.Dispose();
			m_pBitmap = null;
			m_pDibBits = m_pRenderDlg->m_pBits;
			m_SizeX = m_pRenderDlg->m_Width;
			m_SizeY = m_pRenderDlg->m_Height;
			m_Stride = m_pRenderDlg->m_Stride;
			if (m_pDibBits != null)
				m_pBitmap = new Bitmap(m_SizeX, m_SizeY, m_Stride, PixelFormat.Format32bppRgb, (IntPtr)m_pDibBits);
		}

		/// <summary>Shows the image as large as fits, centred, keeping its proportions.</summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			TakeImage();
			e.Graphics.Clear(Color.Black);
			if (m_pBitmap == null || m_SizeX < 1 || m_SizeY < 1)
				return;
			float scale = Math.Min((float)ClientSize.Width / m_SizeX, (float)ClientSize.Height / m_SizeY);
			int width = (int)(m_SizeX * scale), height = (int)(m_SizeY * scale);
			e.Graphics.DrawImage(m_pBitmap, (ClientSize.Width - width) / 2, (ClientSize.Height - height) / 2, width, height);
		}
	}
}
