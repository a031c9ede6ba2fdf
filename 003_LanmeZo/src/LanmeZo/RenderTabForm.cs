/*
 * A settings panel for rendering, with a resolution group (Viewport, Pixels or Print mode, total
 * pixels, pixel size, page size, units, density) and a depth-of-field group (strength and focal
 * distance). InitializeComponent creates and places the controls and wires their events to handler
 * methods. Init then replaces some of the designer's ranges and fills the unit list. The
 * constructor holds m_bIgnore at 1 while both run.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace LanmeZo
{
	public partial class RenderTabForm : UserControl
    {
        /// <summary>
        /// A raw pointer, so code that dereferences it must be unsafe. The constructor leaves it at
        /// its default.
        /// </summary>
        public unsafe CCPServices* m_pHost;
        public int m_bIgnore;
        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.NumericUpDown totalPixels;
        private System.Windows.Forms.Label pixelWidthLabel;
        private System.Windows.Forms.RadioButton radioPrint;
        private System.Windows.Forms.Label pixelHeightLabel;
        private System.Windows.Forms.Label pageUnitsLabel;
        private System.Windows.Forms.RadioButton radioViewport;
        private System.Windows.Forms.Label totalPixelsLabel;
        public System.Windows.Forms.NumericUpDown pageDensity;
        public System.Windows.Forms.NumericUpDown pixelHeight;
        private System.Windows.Forms.ComboBox pageUnits;
        private System.Windows.Forms.RadioButton radioPixels;
        public System.Windows.Forms.NumericUpDown pixelWidth;
        private System.Windows.Forms.Label pageDensityLabel;
        public System.Windows.Forms.NumericUpDown pageWidth;
        public System.Windows.Forms.NumericUpDown pageHeight;
        private System.Windows.Forms.Label pageHeightLabel;
        private System.Windows.Forms.Label pageWidthLabel;
        private System.Windows.Forms.Button PickDistance;
        public System.Windows.Forms.NumericUpDown FocalDistance;
        public System.Windows.Forms.NumericUpDown DepthOfField;
        private System.Windows.Forms.Label FocalDistanceLabel;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label4;
        private System.ComponentModel.Container components;

		//¸ Constructor / Destructor
		//######################################################################
       public unsafe RenderTabForm()
		{
			// Value changes made while the controls are set up reach no handler.
			m_bIgnore = 1;
			// This call must come before Init. Init writes to controls that only exist once this
			// call has created them.
			InitializeComponent();
    
			 //Initializes the stuff in this UserControl
			Init();
			// Reset to 0 only after both setup calls, so later edits by the user are no longer
			// marked as setup changes.
			m_bIgnore = 0;
        }

		//¸ InitializeComponent
        //######################################################################
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            int[] nums={0,0,0,0};
            int[] nums2={0,0,0,0};

            int[] nums3={0,0,0,0};

            int[] nums4={0,0,0,0};


            int[] nums5={0,0,0,0};


            int[] nums6={0,0,0,0};

            int[] nums7={0,0,0,0};

            int[] nums8={0,0,0,0};


            int[] nums9={0,0,0,0};


            int[] nums10={0,0,0,0};

            int[] nums11={0,0,0,0};
            int[] nums12={0,0,0,0};


            int[] nums13={0,0,0,0};

            int[] nums14={0,0,0,0};


			this.label1 = new System.Windows.Forms.Label();
            this.totalPixels = new System.Windows.Forms.NumericUpDown();
            this.pixelWidthLabel = new System.Windows.Forms.Label();
            this.radioPrint = new System.Windows.Forms.RadioButton();
            this.pixelHeightLabel = new System.Windows.Forms.Label();
            this.pageUnitsLabel = new System.Windows.Forms.Label();
            this.radioViewport = new System.Windows.Forms.RadioButton();
            this.totalPixelsLabel = new System.Windows.Forms.Label();
            this.pageDensity = new System.Windows.Forms.NumericUpDown();
            this.pixelHeight = new System.Windows.Forms.NumericUpDown();
            this.pageUnits = new System.Windows.Forms.ComboBox();
            this.radioPixels = new System.Windows.Forms.RadioButton();
            this.pixelWidth = new System.Windows.Forms.NumericUpDown();
            this.pageDensityLabel = new System.Windows.Forms.Label();
            this.pageWidth = new System.Windows.Forms.NumericUpDown();
            this.pageHeight = new System.Windows.Forms.NumericUpDown();
            this.pageHeightLabel = new System.Windows.Forms.Label();
            this.pageWidthLabel = new System.Windows.Forms.Label();
            this.PickDistance = new System.Windows.Forms.Button();
            this.FocalDistance = new System.Windows.Forms.NumericUpDown();
            this.DepthOfField = new System.Windows.Forms.NumericUpDown();
            this.FocalDistanceLabel = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.totalPixels)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageDensity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pixelHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pixelWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.FocalDistance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DepthOfField)).BeginInit();
            this.SuspendLayout();

            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = System.Drawing.Color.DarkBlue;
            this.label1.Location = new System.Drawing.Point(3, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(67, 13);
            this.label1.TabIndex = 47;
            this.label1.Text = "Resolution";
            // 
            // totalPixels
            // 
            nums[0]=10000;
            nums[1]=0;
            nums[2]=0;
            nums[3]=0;

            this.totalPixels.Increment = new decimal(nums);
            this.totalPixels.Location = new System.Drawing.Point(165, 53);
            nums2[0]=30000000;
            nums2[1]=0;
            nums2[2]=0;
            nums2[3]=0;

            this.totalPixels.Maximum = new decimal(nums2);
            nums3[0]=10000;
            nums3[1]=0;
            nums3[2]=0;
            nums3[3]=0;


            this.totalPixels.Minimum = new decimal(nums3);
            this.totalPixels.Name = "totalPixels";
            this.totalPixels.Size = new System.Drawing.Size(83, 20);
            this.totalPixels.TabIndex = 33;
            nums4[0]=10000;
            nums4[1]=0;
            nums4[2]=0;
            nums4[3]=0;


            this.totalPixels.Value = new decimal(nums4);
            this.totalPixels.ValueChanged += new System.EventHandler(this.totalPixels_ValueChanged);


            // 
            // pixelWidthLabel
            // 
            this.pixelWidthLabel.Enabled = false;
            this.pixelWidthLabel.Location = new System.Drawing.Point(62, 98);
            this.pixelWidthLabel.Name = "pixelWidthLabel";
            this.pixelWidthLabel.Size = new System.Drawing.Size(24, 23);
            this.pixelWidthLabel.TabIndex = 38;
            this.pixelWidthLabel.Text = "X:";
            this.pixelWidthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // radioPrint
            // 
            this.radioPrint.AutoSize = true;
            this.radioPrint.Location = new System.Drawing.Point(13, 135);
            this.radioPrint.Name = "radioPrint";
            this.radioPrint.Size = new System.Drawing.Size(46, 17);
            this.radioPrint.TabIndex = 32;
            this.radioPrint.TabStop = true;
            this.radioPrint.Text = "Print";
            this.radioPrint.UseVisualStyleBackColor = true;
            this.radioPrint.CheckedChanged += new System.EventHandler(this.radioPrint_CheckedChanged);


            // 
            // pixelHeightLabel
            // 
            this.pixelHeightLabel.Enabled = false;
            this.pixelHeightLabel.Location = new System.Drawing.Point(161, 98);
            this.pixelHeightLabel.Name = "pixelHeightLabel";
            this.pixelHeightLabel.Size = new System.Drawing.Size(18, 23);
            this.pixelHeightLabel.TabIndex = 39;
            this.pixelHeightLabel.Text = "Y:";
            this.pixelHeightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // pageUnitsLabel
            // 
            this.pageUnitsLabel.Location = new System.Drawing.Point(62, 155);
            this.pageUnitsLabel.Name = "pageUnitsLabel";
            this.pageUnitsLabel.Size = new System.Drawing.Size(80, 23);
            this.pageUnitsLabel.TabIndex = 40;
            this.pageUnitsLabel.Text = "Units:";
            this.pageUnitsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // radioViewport
            // 
            this.radioViewport.AutoSize = true;
            this.radioViewport.Location = new System.Drawing.Point(13, 30);
            this.radioViewport.Name = "radioViewport";
            this.radioViewport.Size = new System.Drawing.Size(66, 17);
            this.radioViewport.TabIndex = 31;
            this.radioViewport.TabStop = true;
            this.radioViewport.Text = "Viewport";
            this.radioViewport.UseVisualStyleBackColor = true;
            this.radioViewport.CheckedChanged += new System.EventHandler(this.radioViewport_CheckedChanged);
            // 
            // totalPixelsLabel
            // 
            this.totalPixelsLabel.Location = new System.Drawing.Point(44, 50);
            this.totalPixelsLabel.Name = "totalPixelsLabel";
            this.totalPixelsLabel.Size = new System.Drawing.Size(115, 23);
            this.totalPixelsLabel.TabIndex = 35;
            this.totalPixelsLabel.Text = "Total Pixels:";
            this.totalPixelsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // pageDensity
            // 
            this.pageDensity.Location = new System.Drawing.Point(185, 208);
            this.pageDensity.Name = "pageDensity";
            this.pageDensity.Size = new System.Drawing.Size(63, 20);
            this.pageDensity.TabIndex = 43;
            this.pageDensity.ValueChanged += new System.EventHandler(this.pageDensity_ValueChanged);
            // 
            // pixelHeight
            // 
            this.pixelHeight.Enabled = false;
            nums5[0]=2;
            nums5[1]=0;
            nums5[2]=0;
            nums5[3]=0;


            this.pixelHeight.Increment = new decimal(nums5);
            this.pixelHeight.Location = new System.Drawing.Point(185, 101);
            nums6[0]=16000;
            nums6[1]=0;
            nums6[2]=0;
            nums6[3]=0;


            this.pixelHeight.Maximum = new decimal(nums6);
            nums7[0]=16;
            nums7[1]=0;
            nums7[2]=0;
            nums7[3]=0;


            this.pixelHeight.Minimum = new decimal(nums7);
            this.pixelHeight.Name = "pixelHeight";
            this.pixelHeight.Size = new System.Drawing.Size(63, 20);
            this.pixelHeight.TabIndex = 45;
            nums8[0]=16;
            nums8[1]=0;
            nums8[2]=0;
            nums8[3]=0;


            this.pixelHeight.Value = new decimal(nums8);
            this.pixelHeight.ValueChanged += new System.EventHandler(this.pixelHeight_ValueChanged);
            this.pixelHeight.Leave += new System.EventHandler(this.pixelHeight_Leave);
            // 
            // pageUnits
            // 
            this.pageUnits.FormattingEnabled = true;
            this.pageUnits.Location = new System.Drawing.Point(149, 155);
            this.pageUnits.Name = "pageUnits";
            this.pageUnits.Size = new System.Drawing.Size(99, 21);
            this.pageUnits.TabIndex = 46;
            this.pageUnits.SelectedIndexChanged += new System.EventHandler(this.pageUnits_SelectedIndexChanged);
            this.pageUnits.DropDownClosed += new System.EventHandler(this.pageUnits_DropDownClosed);
            this.pageUnits.DropDown += new System.EventHandler(this.pageUnits_DropDown);
            // 
            // radioPixels
            // 
            this.radioPixels.AutoSize = true;
            this.radioPixels.Location = new System.Drawing.Point(13, 77);
            this.radioPixels.Name = "radioPixels";
            this.radioPixels.Size = new System.Drawing.Size(52, 17);
            this.radioPixels.TabIndex = 30;
            this.radioPixels.TabStop = true;
            this.radioPixels.Text = "Pixels";
            this.radioPixels.UseVisualStyleBackColor = true;
            this.radioPixels.CheckedChanged += new System.EventHandler(this.radioPixels_CheckedChanged);
            // 
            // pixelWidth
            // 
            this.pixelWidth.Enabled = false;
            nums9[0]=2;
            nums9[1]=0;
            nums9[2]=0;
            nums9[3]=0;


            this.pixelWidth.Increment = new decimal(nums9);
            this.pixelWidth.Location = new System.Drawing.Point(92, 101);
            nums10[0]=16000;
            nums10[1]=0;
            nums10[2]=0;
            nums10[3]=0;


            this.pixelWidth.Maximum = new decimal(nums10);
            nums11[0]=16;
            nums11[1]=0;
            nums11[2]=0;
            nums11[3]=0;


            this.pixelWidth.Minimum = new decimal(nums11);
            this.pixelWidth.Name = "pixelWidth";
            this.pixelWidth.Size = new System.Drawing.Size(63, 20);
            this.pixelWidth.TabIndex = 42;
            nums12[0]=16;
            nums12[1]=0;
            nums12[2]=0;
            nums12[3]=0;


            this.pixelWidth.Value = new decimal(nums12);
            this.pixelWidth.ValueChanged += new System.EventHandler(this.pixelWidth_ValueChanged);
            // 
            // pageDensityLabel
            // 
            this.pageDensityLabel.Location = new System.Drawing.Point(113, 208);
            this.pageDensityLabel.Name = "pageDensityLabel";
            this.pageDensityLabel.Size = new System.Drawing.Size(66, 23);
            this.pageDensityLabel.TabIndex = 34;
            this.pageDensityLabel.Text = "Density:";
            this.pageDensityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // pageWidth
            // 
            this.pageWidth.Enabled = false;
            nums13[0]=2;
            nums13[1]=0;
            nums13[2]=0;
            nums13[3]=0;


            this.pageWidth.Increment = new decimal(nums13);
            this.pageWidth.Location = new System.Drawing.Point(92, 182);
            nums14[0]=16000;
            nums14[1]=0;
            nums14[2]=0;
            nums14[3]=0;


            this.pageWidth.Maximum = new decimal(nums14);
            this.pageWidth.Minimum = new decimal(new int[] {
            16,
            0,
            0,
            0});
            this.pageWidth.Name = "pageWidth";
            this.pageWidth.Size = new System.Drawing.Size(63, 20);
            this.pageWidth.TabIndex = 42;
            this.pageWidth.Value = new decimal(new int[] {
            16,
            0,
            0,
            0});
            this.pageWidth.ValueChanged += new System.EventHandler(this.pageWidth_ValueChanged);
            // 
            // pageHeight
            // 
            this.pageHeight.Enabled = false;
            this.pageHeight.Increment = new decimal(new int[] {
            2,
            0,
            0,
            0});
            this.pageHeight.Location = new System.Drawing.Point(185, 182);
            this.pageHeight.Maximum = new decimal(new int[] {
            16000,
            0,
            0,
            0});
            this.pageHeight.Minimum = new decimal(new int[] {
            16,
            0,
            0,
            0});
            this.pageHeight.Name = "pageHeight";
            this.pageHeight.Size = new System.Drawing.Size(63, 20);
            this.pageHeight.TabIndex = 45;
            this.pageHeight.Value = new decimal(new int[] {
            16,
            0,
            0,
            0});
            this.pageHeight.ValueChanged += new System.EventHandler(this.pageHeight_ValueChanged);
            // 
            // pageHeightLabel
            // 
            this.pageHeightLabel.Enabled = false;
            this.pageHeightLabel.Location = new System.Drawing.Point(161, 179);
            this.pageHeightLabel.Name = "pageHeightLabel";
            this.pageHeightLabel.Size = new System.Drawing.Size(18, 23);
            this.pageHeightLabel.TabIndex = 39;
            this.pageHeightLabel.Text = "Y:";
            this.pageHeightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // pageWidthLabel
            // 
            this.pageWidthLabel.Enabled = false;
            this.pageWidthLabel.Location = new System.Drawing.Point(62, 179);
            this.pageWidthLabel.Name = "pageWidthLabel";
            this.pageWidthLabel.Size = new System.Drawing.Size(24, 23);
            this.pageWidthLabel.TabIndex = 38;
            this.pageWidthLabel.Text = "X:";
            this.pageWidthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // PickDistance
            // 
            this.PickDistance.Enabled = false;
            this.PickDistance.Location = new System.Drawing.Point(217, 300);
            this.PickDistance.Name = "PickDistance";
            this.PickDistance.Size = new System.Drawing.Size(30, 23);
            this.PickDistance.TabIndex = 52;
            this.PickDistance.Text = ">";
            this.PickDistance.UseVisualStyleBackColor = true;
            this.PickDistance.Click += new System.EventHandler(this.PickDistance_Click);
            // 
            // FocalDistance
            // 
            this.FocalDistance.DecimalPlaces = 2;
            this.FocalDistance.Enabled = false;
            this.FocalDistance.Location = new System.Drawing.Point(138, 303);
            this.FocalDistance.Name = "FocalDistance";
            this.FocalDistance.Size = new System.Drawing.Size(75, 20);
            this.FocalDistance.TabIndex = 51;
            this.FocalDistance.ValueChanged += new System.EventHandler(this.FocalDistance_ValueChanged);
            // 
            // DepthOfField
            // 
            this.DepthOfField.DecimalPlaces = 2;
            this.DepthOfField.Location = new System.Drawing.Point(149, 279);
            this.DepthOfField.Name = "DepthOfField";
            this.DepthOfField.Size = new System.Drawing.Size(64, 20);
            this.DepthOfField.TabIndex = 50;
            this.DepthOfField.ValueChanged += new System.EventHandler(this.DepthOfField_ValueChanged);
            // 
            // FocalDistanceLabel
            // 
            this.FocalDistanceLabel.Enabled = false;
            this.FocalDistanceLabel.Location = new System.Drawing.Point(10, 300);
            this.FocalDistanceLabel.Name = "FocalDistanceLabel";
            this.FocalDistanceLabel.Size = new System.Drawing.Size(122, 23);
            this.FocalDistanceLabel.TabIndex = 48;
            this.FocalDistanceLabel.Text = "Focal Distance:";
            this.FocalDistanceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(22, 276);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(121, 23);
            this.label6.TabIndex = 49;
            this.label6.Text = "Strength:";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.ForeColor = System.Drawing.Color.DarkBlue;
            this.label4.Location = new System.Drawing.Point(3, 246);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(87, 13);
            this.label4.TabIndex = 47;
            this.label4.Text = "Depth of Field";
            // 
            // RenderTabForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.PickDistance);
            this.Controls.Add(this.FocalDistance);
            this.Controls.Add(this.DepthOfField);
            this.Controls.Add(this.FocalDistanceLabel);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.totalPixels);
            this.Controls.Add(this.pageWidthLabel);
            this.Controls.Add(this.pixelWidthLabel);
            this.Controls.Add(this.radioPrint);
            this.Controls.Add(this.pageHeightLabel);
            this.Controls.Add(this.pixelHeightLabel);
            this.Controls.Add(this.pageUnitsLabel);
            this.Controls.Add(this.radioViewport);
            this.Controls.Add(this.totalPixelsLabel);
            this.Controls.Add(this.pageDensity);
            this.Controls.Add(this.pageHeight);
            this.Controls.Add(this.pixelHeight);
            this.Controls.Add(this.pageUnits);
            this.Controls.Add(this.pageWidth);
            this.Controls.Add(this.radioPixels);
            this.Controls.Add(this.pixelWidth);
            this.Controls.Add(this.pageDensityLabel);
            this.Name = "RenderTabForm";
            this.Size = new System.Drawing.Size(259, 335);
            ((System.ComponentModel.ISupportInitialize)(this.totalPixels)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageDensity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pixelHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pixelWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.FocalDistance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DepthOfField)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		//¸ Init
		//######################################################################
        public void Init()
        {
            // This overrides the designer range of 16 to 16000 whole numbers. The current Value of
            // 16 still fits inside 0 to 1000, and the Increment of 2 is unchanged.
            this.pageWidth.Minimum = new decimal(0);
            this.pageWidth.Maximum = new decimal(1000);
            this.pageWidth.DecimalPlaces = 2;

            this.pageHeight.Minimum = new decimal(0);
            this.pageHeight.Maximum = new decimal(1000);
            this.pageHeight.DecimalPlaces = 2;

            // Density accepts 0 to 10000 with two decimals, so a change of units keeps the pixels.
            // Zero is allowed here.
            this.pageDensity.Minimum = 0;
            this.pageDensity.Maximum = 10000;
            this.pageDensity.DecimalPlaces = 2;
            // The order fixes the indexes: 0 is Inches and 1 is Centimeters. No SelectedIndex is
            // set, so the box starts empty.
            this.pageUnits.Items.Add("Inches");
            this.pageUnits.Items.Add("Centimeters");
            // The Minimum keeps its default of 0, so strength runs from 0 to 10 in steps of 0.01.
            this.DepthOfField.DecimalPlaces = 3;
            this.DepthOfField.Increment = new decimal(0.01);
            this.DepthOfField.Maximum = new decimal(10);
            // Only the upper bound is raised. The Minimum stays 0 and the designer's two decimal
            // places stay.
            this.FocalDistance.Maximum = new decimal(100000000);
        }


		//¸ Dispose
		//##########################################################
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The finally block makes base.Dispose run even if components.Dispose throws.
			// InitializeComponent never creates components, so that branch is normally skipped.
			if(disposing)
			{
				try
				{
					//free managed resources 
					if(components != null)
					{
						components.Dispose();
					}
				}
				finally
				{
					//This actually dispose the control 
					base.Dispose(disposing);
				}
			}
			else 
				base.Dispose(disposing);
		}
	}

}
