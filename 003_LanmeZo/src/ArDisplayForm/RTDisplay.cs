using System.Windows.Forms;

namespace ArDisplayForm
{
	/// <summary>
	/// This class creats the top-level Control "RTDisplay"
	/// </summary>
	public partial class RTDisplay : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Dispose never frees this pointer; only the base control resources are released here.
		/// </summary>
		public unsafe CArView * m_pView;

		
		/// <summary>
		/// Construtor.
		/// </summary>
		public RTDisplay()
		{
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

		/// <summary>
		/// Overrides default behaviour - the background is not painted.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}
	}
}
