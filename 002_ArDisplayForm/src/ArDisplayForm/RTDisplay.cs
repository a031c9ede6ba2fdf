/*
 * A user control holding a view pointer. Its background-paint override has an empty body, so the
 * base background painting is skipped.
 */
namespace ArDisplayForm {
public unsafe class RTDisplay : System.Windows.Forms.UserControl {

	public CArView* m_pView;

	public RTDisplay() {
	}

	private void ReleaseResources() {
	}

	protected override void OnPaintBackground(System.Windows.Forms.PaintEventArgs e) {
	}

	protected override void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
		if (disposing) {
			try {
				// ReleaseResources is empty, so disposing only reaches the base control.
				ReleaseResources();
			}
			finally {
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
