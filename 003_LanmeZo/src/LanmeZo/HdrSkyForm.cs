/*
 * Edits the settings of an HDR sky: a browse button, intensity and saturation boxes, a rotation
 * box, a mirror checkbox and a clickable azimuth dial. The constructor builds the designer
 * controls first. It then places a dial over the hidden azPlaceHolder picture box, copying that
 * box's location and size. Clicking or dragging on the dial writes an angle into HdrRotation. Each
 * box and the checkbox sends its change event to its own handler.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ArWrapX64;






namespace LanmeZo
{
    public partial class HdrSkyForm : UserControl
    {
        public unsafe ArWrapX64.CCPServices* m_pHost;
        public int m_Which;
        public int m_bIgnore;
        public ArAzDisplay.AzDisplay m_pAzimuthDisplay;
        private NumericUpDown HdrRotation;
        private PictureBox azPlaceHolder;
        private Button BrowseHdr;
        
        private ToolTip toolTip1;
        private OpenFileDialog openFileDialog1;
        private NumericUpDown SkyIntensity;
        private Label label1;
        private CheckBox Mirror;
        private Label label2;
        private NumericUpDown Saturation;
        private System.ComponentModel.IContainer components;
        public HdrSkyForm()
        {
            // If building the controls throws, the half-built control is disposed before the
            // exception is passed on.
            try
            {
                this.InitializeComponent();
                
                this.m_pAzimuthDisplay = new ArAzDisplay.AzDisplay();
                this.m_pAzimuthDisplay.Location = this.azPlaceHolder.Location;
                this.m_pAzimuthDisplay.Name = "AzDisplay";
                this.m_pAzimuthDisplay.Size = this.azPlaceHolder.Size;
                this.m_pAzimuthDisplay.Cursor = Cursors.Hand;
                this.m_pAzimuthDisplay.MouseMove += new MouseEventHandler(this.AzimuthDisplay_MouseMove);
                this.m_pAzimuthDisplay.MouseDown += new MouseEventHandler(this.AzimuthDisplay_MouseDown);
                
               
                this.Controls.Add(this.m_pAzimuthDisplay);
            }
            catch
            {
                base.Dispose(true);
                throw;
            }
        }
        /// <summary>
        /// HdrRotation runs from -180 to 180 and starts at 180. SkyIntensity and Saturation both
        /// step by 0.01, up to 100000 and 1 respectively.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.HdrRotation = new System.Windows.Forms.NumericUpDown();
            this.azPlaceHolder = new System.Windows.Forms.PictureBox();
            this.BrowseHdr = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.SkyIntensity = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.Mirror = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.Saturation = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.HdrRotation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.azPlaceHolder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.SkyIntensity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.Saturation)).BeginInit();
            this.SuspendLayout();
            // 
            // HdrRotation
            // 
            this.HdrRotation.DecimalPlaces = 2;
            this.HdrRotation.Location = new System.Drawing.Point(37, 313);
            this.HdrRotation.Maximum = new decimal(new int[] {
            180,
            0,
            0,
            0});
            this.HdrRotation.Minimum = new decimal(new int[] {
            180,
            0,
            0,
            -2147483648});
            this.HdrRotation.Name = "HdrRotation";
            this.HdrRotation.Size = new System.Drawing.Size(82, 20);
            this.HdrRotation.TabIndex = 12;
            this.HdrRotation.Value = new decimal(new int[] {
            180,
            0,
            0,
            0});
            this.HdrRotation.ValueChanged += new System.EventHandler(this.HdrRotation_ValueChanged);
            // 
            // azPlaceHolder
            // 
            this.azPlaceHolder.Location = new System.Drawing.Point(3, 188);
            this.azPlaceHolder.Name = "azPlaceHolder";
            this.azPlaceHolder.Size = new System.Drawing.Size(116, 110);
            this.azPlaceHolder.TabIndex = 35;
            this.azPlaceHolder.TabStop = false;
            this.azPlaceHolder.Visible = false;
            // 
            // BrowseHdr
            // 
            this.BrowseHdr.Location = new System.Drawing.Point(5, 3);
            this.BrowseHdr.Name = "BrowseHdr";
            this.BrowseHdr.Size = new System.Drawing.Size(240, 120);
            this.BrowseHdr.TabIndex = 36;
            this.BrowseHdr.Text = "Browse...";
            this.BrowseHdr.UseVisualStyleBackColor = true;
            this.BrowseHdr.Click += new System.EventHandler(this.BrowseHdr_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // SkyIntensity
            // 
            this.SkyIntensity.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.SkyIntensity.DecimalPlaces = 3;
            this.SkyIntensity.Increment = new decimal(new int[] {
            1,
            0,
            0,
            131072});
            this.SkyIntensity.Location = new System.Drawing.Point(163, 129);
            this.SkyIntensity.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.SkyIntensity.Name = "SkyIntensity";
            this.SkyIntensity.Size = new System.Drawing.Size(82, 20);
            this.SkyIntensity.TabIndex = 14;
            this.SkyIntensity.ValueChanged += new System.EventHandler(this.SkyIntensity_ValueChanged);
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.BackColor = System.Drawing.Color.Transparent;
            this.label1.Location = new System.Drawing.Point(51, 131);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(104, 13);
            this.label1.TabIndex = 13;
            this.label1.Text = "Intensity:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Mirror
            // 
            this.Mirror.AutoSize = true;
            this.Mirror.Location = new System.Drawing.Point(3, 339);
            this.Mirror.Name = "Mirror";
            this.Mirror.Size = new System.Drawing.Size(164, 17);
            this.Mirror.TabIndex = 37;
            this.Mirror.Text = "Don\'t Reverse Left and Right";
            this.Mirror.UseVisualStyleBackColor = true;
            this.Mirror.CheckedChanged += new System.EventHandler(this.Mirror_CheckedChanged);
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label2.BackColor = System.Drawing.Color.Transparent;
            this.label2.Location = new System.Drawing.Point(51, 157);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(104, 13);
            this.label2.TabIndex = 38;
            this.label2.Text = "Saturation:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Saturation
            // 
            this.Saturation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.Saturation.DecimalPlaces = 3;
            this.Saturation.Increment = new decimal(new int[] {
            1,
            0,
            0,
            131072});
            this.Saturation.Location = new System.Drawing.Point(163, 155);
            this.Saturation.Maximum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.Saturation.Name = "Saturation";
            this.Saturation.Size = new System.Drawing.Size(82, 20);
            this.Saturation.TabIndex = 39;
            this.Saturation.ValueChanged += new System.EventHandler(this.Saturation_ValueChanged);
            // 
            // HdrSkyForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label2);
            this.Controls.Add(this.Saturation);
            this.Controls.Add(this.Mirror);
            this.Controls.Add(this.BrowseHdr);
            this.Controls.Add(this.azPlaceHolder);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.SkyIntensity);
            this.Controls.Add(this.HdrRotation);
            this.Name = "HdrSkyForm";
            this.Size = new System.Drawing.Size(260, 363);
            ((System.ComponentModel.ISupportInitialize)(this.HdrRotation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.azPlaceHolder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.SkyIntensity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.Saturation)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        private void Mirror_CheckedChanged(object sender, EventArgs e)
        {
            // Passes 1 when the box is checked and 0 when it is not, under the SkyMirror setting.
            SetSky(CCPServices.SkyMirror, Mirror.Checked ? 1 : 0);
        }
        /// <summary>
        /// A left click turns the dial position into a compass angle: 0 is straight up, growing
        /// clockwise. Example: a click at (100, 20) on a 116 by 110 dial gives centre (58, 55), x = 42,
        /// y = 35, and atan2(42, 35) of about 50.2 degrees.
        /// </summary>
        private void AzimuthDisplay_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                Rectangle clientRectangle = this.m_pAzimuthDisplay.ClientRectangle;
                int xCenter = clientRectangle.Width >> 1;
                // Halving by shift rounds down on odd sizes. y is flipped so that up is positive.
                // A click at the exact centre gives atan2(0, 0) = 0.
                int yCenter = clientRectangle.Height >> 1;
                int x = e.X - xCenter;
                int y = yCenter - e.Y;
                // Because 3.141593 is slightly above pi, the result never goes past 180 either
                // way, so it stays inside the box's range.
                HdrRotation.Value = new decimal(Math.Atan2(x, y) * 180d / 3.141593);
            }
        }
        private void AzimuthDisplay_MouseMove(object sender, MouseEventArgs e)
        {
            // Works only while the left button is held, so dragging keeps updating the rotation
            // with the same mapping as a click.
            if (e.Button == MouseButtons.Left)
            {
                Rectangle clientRectangle = this.m_pAzimuthDisplay.ClientRectangle;
                int xCenter = clientRectangle.Width >> 1;
                int yCenter = clientRectangle.Height >> 1;
                int x = e.X - xCenter;
                int y = yCenter - e.Y;
                HdrRotation.Value = new decimal(Math.Atan2(x, y) * 180d / 3.141593);
            }
        }
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Base disposal sits in finally, so it still runs if disposing the tooltip's container
            // throws.
            if (disposing)
            {
                try
                {
                    if (components != null)
                    {
                        components.Dispose();
                    }
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        
        }
    }
}
