/*
 * Edits an image sky. The panel holds an image button, a projection list (Planar, Cylindrical,
 * Spherical), an azimuth dial with its ImageAz box, Top and Bottom elevation boxes, and X and Y
 * scale and offset boxes. As in the HDR panel, the constructor builds the designer controls and
 * then lays a dial over a hidden placeholder, here the disabled ImageAzHolder button.
 * SetImageProjectionControls shows only the controls that suit the chosen projection. Top and
 * Bottom sit almost on top of XScale and YScale, and it never shows those two groups together.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ArWrapX64;



namespace LanmeZo
{
    public partial class ImageSkyForm : UserControl
    {
        public int m_Which;
        public int m_bIgnore;
        public unsafe ArWrapX64.CCPServices* m_pHost;
        public ArAzDisplay.AzDisplay m_pAzimuthDisplay;
        private NumericUpDown YOffset;
        private NumericUpDown YScale;
        private NumericUpDown Bottom;
        private NumericUpDown XOffset;
        private NumericUpDown XScale;
        private NumericUpDown Top;
        private NumericUpDown ImageAz;
        private Button ImageAzHolder;
        private Label YOffsetLbl;
        private ComboBox Projection;
        private Label YScaleLbl;
        private Label XOffsetLbl;
        public Button imageButton;
        private Label XScaleLbl;
        private Label BottomLbl;
        private Label TopLbl;
        private ToolTip toolTip1;
        private OpenFileDialog openFileDialog1;
        private IContainer components;
        public ImageSkyForm()
        {
            // A failure during construction disposes the partly built control before the exception
            // is rethrown.
            try
            {
                this.InitializeComponent();
                
                this.m_pAzimuthDisplay = new ArAzDisplay.AzDisplay();
                this.m_pAzimuthDisplay.Location = this.ImageAzHolder.Location;
                this.m_pAzimuthDisplay.Name = "AzDisplay";
                this.m_pAzimuthDisplay.Size = this.ImageAzHolder.Size;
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
        /// ImageAz stores its maximum as 35999 with scale 2, which is 359.99. Top and Bottom run
        /// from 0 to 90, and the scale and offset boxes run from 0 to 1000000 with two decimals.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.YOffset = new System.Windows.Forms.NumericUpDown();
            this.YScale = new System.Windows.Forms.NumericUpDown();
            this.Bottom = new System.Windows.Forms.NumericUpDown();
            this.XOffset = new System.Windows.Forms.NumericUpDown();
            this.XScale = new System.Windows.Forms.NumericUpDown();
            this.Top = new System.Windows.Forms.NumericUpDown();
            this.ImageAz = new System.Windows.Forms.NumericUpDown();
            this.ImageAzHolder = new System.Windows.Forms.Button();
            this.YOffsetLbl = new System.Windows.Forms.Label();
            this.Projection = new System.Windows.Forms.ComboBox();
            this.YScaleLbl = new System.Windows.Forms.Label();
            this.XOffsetLbl = new System.Windows.Forms.Label();
            this.imageButton = new System.Windows.Forms.Button();
            this.XScaleLbl = new System.Windows.Forms.Label();
            this.BottomLbl = new System.Windows.Forms.Label();
            this.TopLbl = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            ((System.ComponentModel.ISupportInitialize)(this.YOffset)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.YScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.Bottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.XOffset)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.XScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.Top)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ImageAz)).BeginInit();
            this.SuspendLayout();
            // 
            // YOffset
            // 
            this.YOffset.DecimalPlaces = 2;
            this.YOffset.Location = new System.Drawing.Point(197, 262);
            this.YOffset.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
            this.YOffset.Name = "YOffset";
            this.YOffset.Size = new System.Drawing.Size(60, 20);
            this.YOffset.TabIndex = 37;
            this.YOffset.ValueChanged += new System.EventHandler(this.YOffset_ValueChanged);
            // 
            // YScale
            // 
            this.YScale.DecimalPlaces = 2;
            this.YScale.Location = new System.Drawing.Point(197, 211);
            this.YScale.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
            this.YScale.Name = "YScale";
            this.YScale.Size = new System.Drawing.Size(60, 20);
            this.YScale.TabIndex = 36;
            this.YScale.ValueChanged += new System.EventHandler(this.YScale_ValueChanged);
            // 
            // Bottom
            // 
            this.Bottom.DecimalPlaces = 2;
            this.Bottom.Location = new System.Drawing.Point(197, 209);
            this.Bottom.Maximum = new decimal(new int[] {
            90,
            0,
            0,
            0});
            this.Bottom.Name = "Bottom";
            this.Bottom.Size = new System.Drawing.Size(60, 20);
            this.Bottom.TabIndex = 35;
            this.Bottom.ValueChanged += new System.EventHandler(this.Bottom_ValueChanged);
            // 
            // XOffset
            // 
            this.XOffset.DecimalPlaces = 2;
            this.XOffset.Location = new System.Drawing.Point(197, 236);
            this.XOffset.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
            this.XOffset.Name = "XOffset";
            this.XOffset.Size = new System.Drawing.Size(60, 20);
            this.XOffset.TabIndex = 40;
            this.XOffset.ValueChanged += new System.EventHandler(this.XOffset_ValueChanged);
            // 
            // XScale
            // 
            this.XScale.DecimalPlaces = 2;
            this.XScale.Location = new System.Drawing.Point(197, 185);
            this.XScale.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
            this.XScale.Name = "XScale";
            this.XScale.Size = new System.Drawing.Size(60, 20);
            this.XScale.TabIndex = 39;
            this.XScale.ValueChanged += new System.EventHandler(this.XScale_ValueChanged);
            // 
            // Top
            // 
            this.Top.DecimalPlaces = 2;
            this.Top.Location = new System.Drawing.Point(197, 183);
            this.Top.Maximum = new decimal(new int[] {
            90,
            0,
            0,
            0});
            this.Top.Name = "Top";
            this.Top.Size = new System.Drawing.Size(60, 20);
            this.Top.TabIndex = 38;
            this.Top.ValueChanged += new System.EventHandler(this.Top_ValueChanged);
            // 
            // ImageAz
            // 
            this.ImageAz.DecimalPlaces = 2;
            this.ImageAz.Location = new System.Drawing.Point(56, 302);
            this.ImageAz.Maximum = new decimal(new int[] {
            35999,
            0,
            0,
            131072});
            this.ImageAz.Name = "ImageAz";
            this.ImageAz.Size = new System.Drawing.Size(67, 20);
            this.ImageAz.TabIndex = 34;
            this.ImageAz.ValueChanged += new System.EventHandler(this.ImageAz_ValueChanged);
            // 
            // ImageAzHolder
            // 
            this.ImageAzHolder.Enabled = false;
            this.ImageAzHolder.Location = new System.Drawing.Point(3, 176);
            this.ImageAzHolder.Name = "ImageAzHolder";
            this.ImageAzHolder.Size = new System.Drawing.Size(120, 120);
            this.ImageAzHolder.TabIndex = 33;
            this.ImageAzHolder.Text = "button1";
            this.ImageAzHolder.UseVisualStyleBackColor = true;
            this.ImageAzHolder.Visible = false;
            // 
            // YOffsetLbl
            // 
            this.YOffsetLbl.Location = new System.Drawing.Point(124, 264);
            this.YOffsetLbl.Name = "YOffsetLbl";
            this.YOffsetLbl.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.YOffsetLbl.Size = new System.Drawing.Size(67, 18);
            this.YOffsetLbl.TabIndex = 28;
            this.YOffsetLbl.Text = "YOffset:";
            this.YOffsetLbl.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // Projection
            // 
            this.Projection.FormattingEnabled = true;
            this.Projection.Items.AddRange(new object[] {
            "Planar",
            "Cylindrical",
            "Spherical"});
            this.Projection.Location = new System.Drawing.Point(136, 144);
            this.Projection.Name = "Projection";
            this.Projection.Size = new System.Drawing.Size(121, 21);
            this.Projection.TabIndex = 26;
            this.Projection.SelectedIndexChanged += new System.EventHandler(this.Projection_SelectedIndexChanged);
            this.Projection.DropDownClosed += new System.EventHandler(this.Projection_DropDownClosed);
            this.Projection.DropDown += new System.EventHandler(this.Projection_DropDown);
            // 
            // YScaleLbl
            // 
            this.YScaleLbl.Location = new System.Drawing.Point(124, 213);
            this.YScaleLbl.Name = "YScaleLbl";
            this.YScaleLbl.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.YScaleLbl.Size = new System.Drawing.Size(67, 18);
            this.YScaleLbl.TabIndex = 27;
            this.YScaleLbl.Text = "YScale:";
            this.YScaleLbl.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // XOffsetLbl
            // 
            this.XOffsetLbl.Location = new System.Drawing.Point(124, 238);
            this.XOffsetLbl.Name = "XOffsetLbl";
            this.XOffsetLbl.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.XOffsetLbl.Size = new System.Drawing.Size(67, 18);
            this.XOffsetLbl.TabIndex = 29;
            this.XOffsetLbl.Text = "XOffset:";
            this.XOffsetLbl.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // imageButton
            // 
            this.imageButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.imageButton.Location = new System.Drawing.Point(3, 3);
            this.imageButton.Name = "imageButton";
            this.imageButton.Size = new System.Drawing.Size(159, 120);
            this.imageButton.TabIndex = 25;
            this.imageButton.UseVisualStyleBackColor = true;
            this.imageButton.Click += new System.EventHandler(this.imageButton_Click);
            // 
            // XScaleLbl
            // 
            this.XScaleLbl.Location = new System.Drawing.Point(124, 187);
            this.XScaleLbl.Name = "XScaleLbl";
            this.XScaleLbl.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.XScaleLbl.Size = new System.Drawing.Size(67, 18);
            this.XScaleLbl.TabIndex = 31;
            this.XScaleLbl.Text = "XScale:";
            this.XScaleLbl.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // BottomLbl
            // 
            this.BottomLbl.Location = new System.Drawing.Point(124, 211);
            this.BottomLbl.Name = "BottomLbl";
            this.BottomLbl.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.BottomLbl.Size = new System.Drawing.Size(67, 18);
            this.BottomLbl.TabIndex = 30;
            this.BottomLbl.Text = "Bottom:";
            this.BottomLbl.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // TopLbl
            // 
            this.TopLbl.Location = new System.Drawing.Point(124, 185);
            this.TopLbl.Name = "TopLbl";
            this.TopLbl.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.TopLbl.Size = new System.Drawing.Size(67, 18);
            this.TopLbl.TabIndex = 32;
            this.TopLbl.Text = "Top:";
            this.TopLbl.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // ImageSkyForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.YOffset);
            this.Controls.Add(this.Bottom);
            this.Controls.Add(this.XOffset);
            this.Controls.Add(this.Top);
            this.Controls.Add(this.ImageAz);
            this.Controls.Add(this.ImageAzHolder);
            this.Controls.Add(this.YOffsetLbl);
            this.Controls.Add(this.Projection);
            this.Controls.Add(this.YScaleLbl);
            this.Controls.Add(this.XOffsetLbl);
            this.Controls.Add(this.imageButton);
            this.Controls.Add(this.XScaleLbl);
            this.Controls.Add(this.BottomLbl);
            this.Controls.Add(this.TopLbl);
            this.Controls.Add(this.XScale);
            this.Controls.Add(this.YScale);
            this.Name = "ImageSkyForm";
            this.Size = new System.Drawing.Size(260, 336);
            ((System.ComponentModel.ISupportInitialize)(this.YOffset)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.YScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.Bottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.XOffset)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.XScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.Top)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ImageAz)).EndInit();
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Same mapping as the HDR panel: 0 degrees at the top of the dial, clockwise positive.
        /// Example: on the 120 by 120 dial the centre is (60, 60), so a click at (60, 0) gives
        /// atan2(0, 60) = 0.
        /// </summary>
        private void AzimuthDisplay_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                Rectangle clientRectangle = this.m_pAzimuthDisplay.ClientRectangle;
                int xCenter = clientRectangle.Width >> 1;
                int yCenter = clientRectangle.Height >> 1;
                int x = e.X - xCenter;
                int y = yCenter - e.Y;
                // Example: a click at (0, 60) on the 120 by 120 dial gives x = -60 and y = 0.
                // atan2 returns -90 degrees, which wraps to 270.
                decimal angle = new decimal(Math.Atan2(x, y) * 180d / 3.141593);
                // atan2 gives -180 to 180; the box runs 0 to 359.99, so the left half wraps round.
                if (angle < 0)
                    angle += 360;
                // Wrapping can give a value just under 360, which is above the 359.99 maximum.
                // Setting Value past Maximum throws, so the angle is clamped first.
                ImageAz.Value = Math.Min(angle, ImageAz.Maximum);
            }
        }
        private void AzimuthDisplay_MouseMove(object sender, MouseEventArgs e)
        {
            // Applies the click mapping continuously while the left button is held down.
            if (e.Button == MouseButtons.Left)
            {
                Rectangle clientRectangle = this.m_pAzimuthDisplay.ClientRectangle;
                int xCenter = clientRectangle.Width >> 1;
                int yCenter = clientRectangle.Height >> 1;
                int x = e.X - xCenter;
                int y = yCenter - e.Y;
                decimal angle = new decimal(Math.Atan2(x, y) * 180d / 3.141593);
                // atan2 gives -180 to 180; the box runs 0 to 359.99, so the left half wraps round.
                if (angle < 0)
                    angle += 360;
                ImageAz.Value = Math.Min(angle, ImageAz.Maximum);
            }
        }
        private void SetImageProjectionControls()
        {
            // Index 0 is Planar, following the list order. Planar shows only the scale and offset
            // boxes. Cylindrical shows the dial, ImageAz, Top and Bottom. Spherical shows just the
            // dial and ImageAz. With nothing selected the index is -1, which also leaves only the
            // dial and ImageAz visible.
            bool visible = Projection.SelectedIndex != 0;
            m_pAzimuthDisplay.Visible = visible;
            ImageAz.Visible = visible;
            visible = Projection.SelectedIndex == 1;
            Top.Visible = visible;
            TopLbl.Visible = visible;
            Bottom.Visible = visible;
            BottomLbl.Visible = visible;
            visible = Projection.SelectedIndex == 0;
            this.XScale.Visible = visible;
            this.XScaleLbl.Visible = visible;
            this.YScale.Visible = visible;
            this.YScaleLbl.Visible = visible;
            this.XOffset.Visible = visible;
            this.XOffsetLbl.Visible = visible;
            this.YOffset.Visible = visible;
            this.YOffsetLbl.Visible = visible;
        }
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Disposal follows the same order as the HDR panel: the component container first,
            // then the base inside finally.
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
