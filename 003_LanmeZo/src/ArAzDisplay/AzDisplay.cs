/*
 * Draws a compass dial with N, E, S and W around a white circle and a needle pointing at Angle,
 * where 0 is up and angles grow clockwise. Setting Angle invalidates the control, so the needle is
 * redrawn on the next paint, and the control also repaints on resize. The dial is sized to the
 * smaller side of the client area.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace ArAzDisplay
{
	/// <summary>
	/// The azimuth dial: a compass circle with a needle at Angle degrees, 0 straight up and growing
	/// clockwise. The owner turns mouse clicks into angles and sets Angle back.
	/// </summary>
	public class AzDisplay : Control
	{
		private double m_Angle;

		public AzDisplay()
		{
			// Double buffering avoids flicker, as every paint clears and redraws the whole dial.
			this.DoubleBuffered = true;
			this.SetStyle(ControlStyles.ResizeRedraw, true);
		}

		public double Angle
		{
			get { return m_Angle; }
			set { m_Angle = value; Invalidate(); }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.Clear(this.BackColor);
			// The 12-pixel margin leaves room for the letters drawn outside the circle.
			float radius = Math.Min(ClientSize.Width, ClientSize.Height) / 2f - 12;
			PointF centre = new PointF(ClientSize.Width / 2f, ClientSize.Height / 2f);
			// A control too small for a circle is left with only its background colour.
			if (radius <= 0)
				return;
			g.FillEllipse(Brushes.White, centre.X - radius, centre.Y - radius, 2 * radius, 2 * radius);
			g.DrawEllipse(Pens.Gray, centre.X - radius, centre.Y - radius, 2 * radius, 2 * radius);
			string[] marks = { "N", "E", "S", "W" };
			for (int i = 0; i < 4; i++)
			{
				// Letters sit 6 pixels outside the circle at 0, 90, 180 and 270 degrees, centred
				// on that point by their measured size.
				PointF p = OnCircle(centre, radius + 6, i * 90);
				SizeF size = g.MeasureString(marks[i], this.Font);
				g.DrawString(marks[i], this.Font, Brushes.Black, p.X - size.Width / 2, p.Y - size.Height / 2);
			}
			using (Pen needle = new Pen(Color.DarkBlue, 2))
				g.DrawLine(needle, centre, OnCircle(centre, radius, m_Angle));
		}

		private static PointF OnCircle(PointF centre, float radius, double degrees)
		{
			double a = degrees * Math.PI / 180;
			// Sine gives x and minus cosine gives y because screen y grows downward: 0 degrees
			// gives (cx, cy - r), the top, and 90 degrees gives (cx + r, cy), the right.
			return new PointF(centre.X + (float)(radius * Math.Sin(a)), centre.Y - (float)(radius * Math.Cos(a)));
		}
	}
}
