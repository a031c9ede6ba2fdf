/*
 * Runs the navigation window for a session (m_pInfo): a NavDisplay laid over a holder control, on
 * which mouse drags and keys walk, turn, tilt and rise, with each move drawn again at once. The
 * Shown handler builds and wires the display, fills the controls from the session under m_bIgnore,
 * then sets m_Initialized, which Draw and the input handlers require. Resolution controls are tied
 * together by a ResolutionLink created on first use and fed the session's m_Res. Named views,
 * current-view transfer and raytracing go through the host (m_pHost), and closing clears
 * m_Initialized so nothing draws after the window goes.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace LanmeZo
{
   public partial class NavForm
   {
	 /// <summary>
	 /// Created on first use by Link, so the controls it is given already exist.
	 /// </summary>
	 private ResolutionLink m_Link;

	 private ResolutionLink Link
	 {
		get
		{
			// The link is given the mode radios, the pixel and page inputs, and three groups of
			// labels.
			if( m_Link == null )
				m_Link = new ResolutionLink(radioViewport, radioPixels, radioPrint, totalPixels, pixelWidth, pixelHeight,
					pageWidth, pageHeight, pageUnits, pageDensity, new Control[] { totalPixelsLabel },
					new Control[] { pixelWidthLabel, pixelHeightLabel },
					new Control[] { pageWidthLabel, pageHeightLabel, pageUnitsLabel, pageDensityLabel });
			return m_Link;
		}
	 }

	 /// <summary>Height over width of the picture the session renders.</summary>
	 private unsafe double Aspect()
	 {
		// Each side is raised to at least 1 so a zero size cannot divide by zero: 800 wide and 600
		// high gives 0.75.
		return (double)Math.Max(1, m_pInfo->m_Res.m_Height) / Math.Max(1, m_pInfo->m_Res.m_Width);
	 }

	 /// <summary>Renders the session's view at half the display's size and shows it scaled up.</summary>
	 private unsafe void Draw()
	 {
		// Under 2 pixels on either side, half the size would be 0 and the bitmap could not be
		// made.
		if( m_Initialized == 0 || m_pDisplay == null || m_pDisplay.Width < 2 || m_pDisplay.Height < 2 ) return;
		// A 400 x 300 display renders a 200 x 150 image, which is stretched back to 400 x 300.
		int width = m_pDisplay.Width / 2, height = m_pDisplay.Height / 2;
		using( Bitmap image = new Bitmap(width, height, PixelFormat.Format32bppArgb) )
		{
			BitmapData bits = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
			// The session renders into the locked buffer using the bitmap's stride.
			m_pInfo->Render((byte*)bits.Scan0, width, height, bits.Stride);
			image.UnlockBits(bits);
			// Drawing goes straight to the display outside a Paint event, so a move shows at once.
			using( Graphics g = m_pDisplay.CreateGraphics() )
				g.DrawImage(image, new Rectangle(0, 0, m_pDisplay.Width, m_pDisplay.Height));
		}
	 }

	 /// <summary>
	 /// First showing: lays the display over its holder, wires its mouse and keys, and shows the
	 /// session's values.
	 /// </summary>
	 private unsafe void NavForm_Shown(object sender, EventArgs e)
	 {
		// Shown can fire again; the display is only built on the first time.
		if( m_Initialized != 0 ) return;
		m_pDisplay = new NavDisplay();
		m_pDisplay.m_pInfo = m_pInfo;
		m_pDisplay.Location = displayHolder.Location;
		m_pDisplay.Size = displayHolder.Size;
		m_pDisplay.MouseDown += new MouseEventHandler(display_MouseDown);
		m_pDisplay.MouseUp += new MouseEventHandler(display_MouseUp);
		m_pDisplay.MouseMove += new MouseEventHandler(display_MouseMove);
		m_pDisplay.Paint += new PaintEventHandler(display_Paint);
		m_pDisplay.KeyDown += new KeyEventHandler(display_KeyDown);
		m_pDisplay.KeyUp += new KeyEventHandler(display_KeyUp);
		Controls.Add(m_pDisplay);

		// Filling the controls raises their change handlers, which this flag keeps from writing
		// back or redrawing.
		m_bIgnore = 1;
		MotionDropdown.SelectedIndex = m_pInfo->m_Motion;
		// The speed is shown in hundredths and clamped to the slider's range: 1.5 gives 150,
		// reduced to the maximum if it is lower.
		Speed.Value = Math.Max(Speed.Minimum, Math.Min(Speed.Maximum, (int)Math.Round(m_pInfo->m_Speed * 100)));
		SpeedVal.Text = (Speed.Value / 100.0).ToString("0.00");
		// The link reads the session's resolution into the pixel and page controls.
		Link.Load(&m_pInfo->m_Res);
		ShowCamera();
		m_bIgnore = 0;

		// Must be set before SizeDisplay and Draw, since Draw returns while it is 0.
		m_Initialized = 1;
		SizeDisplay();
		m_pDisplay.Focus();
		Draw();
	 }

	 private unsafe void ShowCamera()
	 {
		// The flag is saved and restored, so a call from inside loading leaves it set.
		int ignore = m_bIgnore;
		m_bIgnore = 1;
		// The field of view is rounded and clamped to the slider's range.
		FOV.Value = Math.Max(FOV.Minimum, Math.Min(FOV.Maximum, (int)Math.Round(m_pInfo->m_Camera.Fov)));
		FOVLabel.Text = FOV.Value.ToString("0.00");
		Projection.SelectedIndex = m_pInfo->m_Camera.Projection;
		m_bIgnore = ignore;
	 }

	 private void NavForm_SizeChanged(object sender, EventArgs e)
	 {
		// Resizes that arrive before the first showing are ignored.
		if( m_Initialized == 0 ) return;
		SizeDisplay();
		Draw();
	 }

	 /// <summary>The host frees the session after the window closes, so nothing draws from then on.</summary>
	 private void NavForm_FormClosing(object sender, FormClosingEventArgs e)
	 {
		// Clearing this makes Draw and the input handlers return from now on.
		m_Initialized = 0;
		timer1.Stop();
	 }

	 /// <summary>Dragging with the left button turns (across) and walks (up is forward); the other button turns and looks up or down.</summary>
	 private unsafe void display_MouseMove(object sender, MouseEventArgs e)
	 {
		if( m_bButton == 0 || m_Initialized == 0 ) return;
		// Motion is measured from the last move, which then becomes the new starting point.
		int dx = e.X - m_MouseLocation.X, dy = e.Y - m_MouseLocation.Y;
		m_MouseLocation = e.Location;
		// Every pixel across turns half a degree: 10 pixels right turns 5.
		m_pInfo->Turn(dx * 0.5);
		if( m_bButton == 1 )
			m_pInfo->Advance(-dy / 10.0);
		else
			m_pInfo->Tilt(-dy * 0.5);
		Draw();
	 }

	 /// <summary>Arrows (or W, S, A, D) walk and turn a step; Page Up and Page Down rise and sink.</summary>
	 private unsafe void display_KeyDown(object sender, KeyEventArgs e)
	 {
		if( m_Initialized == 0 ) return;
		switch( e.KeyCode )
		{
			case Keys.Up: case Keys.W: m_pInfo->Advance(1); break;
			case Keys.Down: case Keys.S: m_pInfo->Advance(-1); break;
			case Keys.Left: case Keys.A: m_pInfo->Turn(-5); break;
			case Keys.Right: case Keys.D: m_pInfo->Turn(5); break;
			case Keys.PageUp: m_pInfo->Rise(1); break;
			case Keys.PageDown: m_pInfo->Rise(-1); break;
			// Other keys return here, so they stay unhandled and cause no redraw.
			default: return;
		}
		// Marking the key handled keeps the default handling from acting on it.
		e.Handled = true;
		Draw();
	 }

	 private unsafe void MotionDropdown_SelectedIndexChanged(object sender, EventArgs e)
	 {
		// The -1 index of an empty selection is not stored.
		if( m_bIgnore == 0 && MotionDropdown.SelectedIndex >= 0 )
			m_pInfo->m_Motion = MotionDropdown.SelectedIndex;
	 }

	 private unsafe void Speed_Scroll(object sender, EventArgs e)
	 {
		// The slider works in hundredths: 150 gives a speed of 1.5.
		m_pInfo->m_Speed = Speed.Value / 100f;
		SpeedVal.Text = m_pInfo->m_Speed.ToString("0.00");
	 }

	 private unsafe void FOV_Scroll(object sender, EventArgs e)
	 {
		// The slider gives whole degrees; the label still shows two decimals.
		m_pInfo->m_Camera.Fov = FOV.Value;
		FOVLabel.Text = FOV.Value.ToString("0.00");
		Draw();
	 }

	 private unsafe void Projection_SelectedIndexChanged(object sender, EventArgs e)
	 {
		// Skips loading and the -1 index of an empty selection.
		if( m_bIgnore != 0 || Projection.SelectedIndex < 0 ) return;
		m_pInfo->m_Camera.Projection = Projection.SelectedIndex;
		Draw();
	 }

	 private unsafe void ResolutionChanged()
	 {
		if( m_bIgnore != 0 ) return;
		// The link reworks the session's resolution from the edited control; the display is then
		// resized and drawn again.
		Link.Changed(&m_pInfo->m_Res);
		SizeDisplay();
		Draw();
	 }

	 private unsafe void Mode(RadioButton radio, int mode)
	 {
		// CheckedChanged fires on both the radio being cleared and the one being set, and only the
		// one now checked acts.
		if( m_bIgnore != 0 || !radio.Checked ) return;
		Link.ModeChanged(&m_pInfo->m_Res, mode);
		SizeDisplay();
		Draw();
	 }

	 private void radioViewport_CheckedChanged(object sender, EventArgs e) { Mode(radioViewport, 0); }
	 private void radioPixels_CheckedChanged(object sender, EventArgs e) { Mode(radioPixels, 1); }
	 private void radioPrint_CheckedChanged(object sender, EventArgs e) { Mode(radioPrint, 2); }
	 private void totalPixels_ValueChanged(object sender, EventArgs e) { ResolutionChanged(); }
	 private void pixelWidth_ValueChanged(object sender, EventArgs e) { ResolutionChanged(); }
	 private void pixelHeight_ValueChanged(object sender, EventArgs e) { ResolutionChanged(); }
	 private void pageWidth_ValueChanged(object sender, EventArgs e) { ResolutionChanged(); }
	 private void pageHeight_ValueChanged(object sender, EventArgs e) { ResolutionChanged(); }
	 private void pageDensity_ValueChanged(object sender, EventArgs e) { ResolutionChanged(); }

	 private unsafe void pageUnits_SelectedIndexChanged(object sender, EventArgs e)
	 {
		// A change of units updates the resolution but does not resize or redraw the display.
		if( m_bIgnore == 0 )
			Link.UnitsChanged(&m_pInfo->m_Res);
	 }

	 private unsafe void GetCurrentView_Click(object sender, EventArgs e)
	 {
		// Copies the current view into the session, then shows its camera and draws it.
		m_pHost->GetCurrentView(m_pInfo);
		ShowCamera();
		Draw();
	 }

	 private unsafe void SetCurrentView_Click(object sender, EventArgs e)
	 {
		m_pHost->SetCurrentView(m_pInfo);
	 }

	 /// <summary>Saves the session's view under a name asked for with ViewName, and lists it.</summary>
	 private unsafe void NamedViews_Click(object sender, EventArgs e)
	 {
		using( ViewName dialog = new ViewName() )
		{
			// Suggests the next number: with three views listed the default is View4.
			dialog.m_pName = "View" + (NamedViewList.Items.Count + 1);
			// Nothing is saved if the dialog is cancelled or the name is left empty.
			if( dialog.ShowDialog(this) != DialogResult.OK || string.IsNullOrEmpty(dialog.m_pName) ) return;
			string name = dialog.m_pName;
			m_pHost->SaveView(name, m_pInfo);
			// Saving under a name already listed still calls SaveView but adds no second entry.
			if( !NamedViewList.Items.Contains(name) )
				fixed( char* pName = name )
					AddView(pName);
			// Selecting the saved view must not raise a restore of it.
			m_bIgnore = 1;
			NamedViewList.SelectedItem = name;
			m_bIgnore = 0;
		}
	 }

	 private unsafe void NamedViewList_SelectedIndexChanged(object sender, EventArgs e)
	 {
		if( m_bIgnore != 0 || NamedViewList.SelectedItem == null ) return;
		// A nonzero result means the view was found and loaded into the session, so the camera
		// controls and picture are refreshed.
		if( m_pHost->RestoreView((string)NamedViewList.SelectedItem, m_pInfo) != 0 )
		{
			ShowCamera();
			Draw();
		}
		// Focus goes back to the display so the movement keys keep working.
		m_pDisplay.Focus();
	 }

	 private unsafe void Raytrace_Click(object sender, EventArgs e)
	 {
		m_pHost->Raytrace(m_pInfo);
	 }

	 private unsafe void ShowRaytrace_Click(object sender, EventArgs e)
	 {
		m_pHost->ShowRaytrace();
	 }
   }
}
