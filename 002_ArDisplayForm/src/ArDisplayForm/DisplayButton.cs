/*
 * A button that keeps a bitmap along with a raw pixel pointer, its size and stride, and a dialog
 * pointer. Its client-size changes are routed to Resize, and disposing it releases the bitmap
 * before the base button.
 */
namespace ArDisplayForm {
public unsafe partial class DisplayButton : System.Windows.Forms.Button {

	public System.Drawing.Bitmap m_pBitmap;

	public void* m_pDibBits;

	public int m_SizeX;

	public int m_SizeY;

	public int m_Stride;

	public CRenderDlg* m_pRenderDlg;

	public DisplayButton() {
		bool initialized = false;
		try {
			this.m_pDibBits = null;
			this.ClientSizeChanged += new System.EventHandler(Resize);
			initialized = true;
		}
		finally {
			// This runs only if the try block threw, so the partly built button is disposed before
			// the exception propagates.
			if (!initialized) {
				base.Dispose(true);
			}
		}
		return;
	}

	private void ReleaseBitmap() {
		if (this.m_pBitmap != null) {
			this.m_pBitmap.Dispose();
		}
	}

	protected override void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
		if (disposing) {
			try {
				ReleaseBitmap();
			}
			finally {
				// This is in the finally block so the base button is disposed even when releasing
				// the bitmap throws.
				base.Dispose(true);
			}
		}
		else {
			base.Dispose(disposing);
		}
		return;
	}
}
}
