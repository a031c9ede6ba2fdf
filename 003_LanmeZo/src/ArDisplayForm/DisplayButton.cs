using System;
using System.Drawing;
using System.Windows.Forms;

namespace ArDisplayForm
{
	/// <summary>
	/// This class creates the "Button" - just plain looking rectangular thing that contains the image.
	/// </summary>
	public partial class DisplayButton : System.Windows.Forms.Button
	{
		/// <summary>
		/// Released in Dispose only when disposing is true; the finalizer path leaves it to the
		/// bitmap's own finalizer.
		/// </summary>
		public Bitmap m_pBitmap;
		public unsafe void* m_pDibBits;
		public int m_SizeX;
		public int m_SizeY;
		public int m_Stride;
		public unsafe CRenderDlg * m_pRenderDlg;

		/// <summary>
		/// Constructor.
		/// </summary>
		public unsafe DisplayButton()
		{
			try
			{
				m_pDibBits = null;
				// Resize runs whenever the client area changes size, not only on layout moves.
				this.ClientSizeChanged += new System.EventHandler(this.Resize);
			}
			catch
			{
				// Disposes the partly built control before rethrowing, so a failed constructor
				// leaves no live window handle behind.
				base.Dispose(true);
				throw;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				try
				{
					if (m_pBitmap != null)
					    m_pBitmap.Dispose();
				}
				finally
				{
					base.Dispose( disposing );
				}
			} else
			{
				base.Dispose( disposing );
			}
		}
	}
}
