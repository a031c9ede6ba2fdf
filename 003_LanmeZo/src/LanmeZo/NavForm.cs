/*
 * Builds the walkthrough window: a toolbar for viewport and named-view commands, a right-hand
 * panel of motion, speed, field-of-view, projection and resolution controls, and a hidden picture
 * box that only marks where the NavDisplay m_pDisplay should sit. SizeDisplay fits m_pDisplay into
 * that box at the aspect from Aspect(). Mouse handlers record the button and the press point in
 * shared fields. Trackbars pass focus on to the display.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace LanmeZo
{
   public partial class NavForm : System.Windows.Forms.Form
   {

	 private System.Windows.Forms.ToolStrip ShowRendering;
	 private System.Windows.Forms.PictureBox displayHolder;
	 private System.Windows.Forms.ToolStripButton Raytrace;
	 private System.Windows.Forms.TrackBar FOV;
	 private System.Windows.Forms.Panel panel1;
	 private System.Windows.Forms.Label label1;
	 public System.Windows.Forms.NumericUpDown totalPixels;
	 private System.Windows.Forms.Label pageWidthLabel;
	 private System.Windows.Forms.Label pixelWidthLabel;
	 private System.Windows.Forms.RadioButton radioPrint;
	 private System.Windows.Forms.Label pageHeightLabel;
	 private System.Windows.Forms.Label pixelHeightLabel;
	 private System.Windows.Forms.Label pageUnitsLabel;
	 private System.Windows.Forms.RadioButton radioViewport;
	 private System.Windows.Forms.Label totalPixelsLabel;
	 public System.Windows.Forms.NumericUpDown pageDensity;
	 public System.Windows.Forms.NumericUpDown pageHeight;
	 public System.Windows.Forms.NumericUpDown pixelHeight;
	 private System.Windows.Forms.ComboBox pageUnits;
	 public System.Windows.Forms.NumericUpDown pageWidth;
	 private System.Windows.Forms.RadioButton radioPixels;
	 public System.Windows.Forms.NumericUpDown pixelWidth;
	 private System.Windows.Forms.Label pageDensityLabel;
	 private System.Windows.Forms.ComboBox Projection;
	 private System.Windows.Forms.ToolStripButton SetCurrentView;
	 private System.Windows.Forms.Label label2;
	 private System.Windows.Forms.Label label3;
	 private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
	 private System.Windows.Forms.ToolStripButton toolStripButton3;
	 private System.Windows.Forms.ToolStripButton toolStripButton2;
	 private System.Windows.Forms.ToolStripButton toolStripButton1;
	 private System.Windows.Forms.ToolStripButton GetCurrentView;
	 private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
	 private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
	 private System.Windows.Forms.ToolStripMenuItem testToolStripMenuItem;
	 private System.Windows.Forms.ToolStripMenuItem helloToolStripMenuItem;
	 private System.Windows.Forms.Label SpeedVal;
	 private System.Windows.Forms.ToolStrip toolStrip1;
	 private System.Windows.Forms.ToolStripButton ShowRaytrace;
	 private System.Windows.Forms.ComboBox MotionDropdown;
	 private System.Windows.Forms.Label label4;
	 private System.Windows.Forms.ToolStripButton toolStripButton4;
	 private System.Windows.Forms.Timer timer1;
	 private System.Windows.Forms.ToolStripComboBox NamedViewList;
	 private System.Windows.Forms.ToolStripLabel toolStripLabel1;
	 private System.Windows.Forms.ToolStripButton NamedViews;
	 private System.Windows.Forms.TrackBar Speed;
	 private System.Windows.Forms.Label label5;
	 private System.Windows.Forms.Label FOVLabel;
 
	 private System.ComponentModel.IContainer components;
	 /// <summary>
	 /// Nothing here creates it, so each use first checks it for null.
	 /// </summary>
	 public unsafe NavDisplay m_pDisplay;
	 public unsafe CNavInfo* m_pInfo;
	 public unsafe CCPServices* m_pHost;
	 public int m_Initialized;
	 public Point m_MouseLocation;
	 /// <summary>
	 /// 0 means no button is held, 1 the left button and 2 any other button.
	 /// </summary>
	 public int m_bButton;
	 public int m_bIgnore;

      public NavForm() 
      {

	     try
	     {
			 // Value changes made while the controls are set up reach no handler; NavForm_Shown clears it.
			 m_bIgnore = 1;
	    	 InitializeComponent();

			 m_Initialized = 0;
			 m_bButton		 = 0;

			 Decimal minWidth	 = (Decimal)0.0;
			 Decimal maxWidth	 = (Decimal)1000.0;
			 Decimal minHeight	 = (Decimal)0.0;
			 Decimal maxHeight	 = (Decimal)1000.0;
			 int minDensity		 = 0;
			 int maxDensity		 = 10000;

			 // These run after InitializeComponent, so they replace the designer's 16 to 16000
			 // range with 0 to 1000.
			 pageWidth.Minimum	 = minWidth;
			 pageWidth.Maximum	 = maxWidth;
			 pageWidth.DecimalPlaces =2;

			 pageHeight.Minimum	 = minHeight;
			 pageHeight.Maximum	 = maxHeight;
			 pageHeight.DecimalPlaces =2;
			 // Density gets no designer range, so 0 to 10000 is set here, with two decimals so that
			 // a change of units keeps the pixels.
			 pageDensity.Minimum	 = minDensity;
			 pageDensity.Maximum	 = maxDensity;
			 pageDensity.DecimalPlaces =2;
			 pageUnits.Items.Add("Inches");
			 pageUnits.Items.Add("Centimeters");

			 toolStrip1.Visible = true;
			 toolStrip1.RenderMode = ToolStripRenderMode.Professional;
			 toolStrip1.Renderer = new System.Windows.Forms.ToolStripProfessionalRenderer(new ToolstripColors());

      	 }
		
		 finally
		 {
		 }


	 }
	 /// <summary>
	 /// components owns contextMenuStrip1 and timer1, so disposing it releases both.
	 /// </summary>
	 protected override void Dispose(bool disposing)
	 {
		if( disposing )
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	 }

	 /// <summary>
	 /// The three radio buttons are wired to Click rather than CheckedChanged, so their handlers
	 /// run only on a click.
	 /// </summary>
	 private void InitializeComponent()
	 {
		 this.components = new System.ComponentModel.Container();
		 System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NavForm));
		 this.toolStrip1 = new System.Windows.Forms.ToolStrip();
		 this.GetCurrentView = new System.Windows.Forms.ToolStripButton();
		 this.SetCurrentView = new System.Windows.Forms.ToolStripButton();
		 this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
		 this.NamedViews = new System.Windows.Forms.ToolStripButton();
		 this.Raytrace = new System.Windows.Forms.ToolStripButton();
		 this.ShowRaytrace = new System.Windows.Forms.ToolStripButton();
		 this.NamedViewList = new System.Windows.Forms.ToolStripComboBox();
		 this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
		 this.displayHolder = new System.Windows.Forms.PictureBox();
		 this.FOV = new System.Windows.Forms.TrackBar();
		 this.panel1 = new System.Windows.Forms.Panel();
		 this.FOVLabel = new System.Windows.Forms.Label();
		 this.Speed = new System.Windows.Forms.TrackBar();
		 this.MotionDropdown = new System.Windows.Forms.ComboBox();
		 this.SpeedVal = new System.Windows.Forms.Label();
		 this.label5 = new System.Windows.Forms.Label();
		 this.label3 = new System.Windows.Forms.Label();
		 this.Projection = new System.Windows.Forms.ComboBox();
		 this.label1 = new System.Windows.Forms.Label();
		 this.totalPixels = new System.Windows.Forms.NumericUpDown();
		 this.pageWidthLabel = new System.Windows.Forms.Label();
		 this.pixelWidthLabel = new System.Windows.Forms.Label();
		 this.radioPrint = new System.Windows.Forms.RadioButton();
		 this.pageHeightLabel = new System.Windows.Forms.Label();
		 this.pixelHeightLabel = new System.Windows.Forms.Label();
		 this.pageUnitsLabel = new System.Windows.Forms.Label();
		 this.radioViewport = new System.Windows.Forms.RadioButton();
		 this.totalPixelsLabel = new System.Windows.Forms.Label();
		 this.pageDensity = new System.Windows.Forms.NumericUpDown();
		 this.pageHeight = new System.Windows.Forms.NumericUpDown();
		 this.pixelHeight = new System.Windows.Forms.NumericUpDown();
		 this.pageUnits = new System.Windows.Forms.ComboBox();
		 this.pageWidth = new System.Windows.Forms.NumericUpDown();
		 this.radioPixels = new System.Windows.Forms.RadioButton();
		 this.pixelWidth = new System.Windows.Forms.NumericUpDown();
		 this.label4 = new System.Windows.Forms.Label();
		 this.label2 = new System.Windows.Forms.Label();
		 this.pageDensityLabel = new System.Windows.Forms.Label();
		 this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
		 this.testToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
		 this.helloToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
		 this.timer1 = new System.Windows.Forms.Timer(this.components);
		 this.toolStrip1.SuspendLayout();
		 ((System.ComponentModel.ISupportInitialize)(this.displayHolder)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.FOV)).BeginInit();
		 this.panel1.SuspendLayout();
		 ((System.ComponentModel.ISupportInitialize)(this.Speed)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.totalPixels)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pageDensity)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pageHeight)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pixelHeight)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pageWidth)).BeginInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pixelWidth)).BeginInit();
		 this.contextMenuStrip1.SuspendLayout();
		 this.SuspendLayout();
		 // 
		 // toolStrip1
		 // 
		 this.toolStrip1.AutoSize = false;
		 this.toolStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
		 this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
		 this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.GetCurrentView,
            this.SetCurrentView,
            this.toolStripSeparator2,
            this.NamedViews,
            this.Raytrace,
            this.ShowRaytrace,
            this.NamedViewList,
            this.toolStripLabel1});
		 this.toolStrip1.Location = new System.Drawing.Point(0, 0);
		 this.toolStrip1.Name = "toolStrip1";
		 this.toolStrip1.Size = new System.Drawing.Size(785, 36);
		 this.toolStrip1.TabIndex = 0;
		 this.toolStrip1.Text = "Show Raytrace Window...";
		 // 
		 // GetCurrentView
		 // 
		 this.GetCurrentView.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
		 this.GetCurrentView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		 this.GetCurrentView.Image = ((System.Drawing.Image)(resources.GetObject("GetCurrentView.Image")));
		 this.GetCurrentView.ImageTransparentColor = System.Drawing.Color.Magenta;
		 this.GetCurrentView.Name = "GetCurrentView";
		 this.GetCurrentView.Size = new System.Drawing.Size(23, 33);
		 this.GetCurrentView.Text = "Get Current View";
		 this.GetCurrentView.ToolTipText = "Get Current AutoCAD Viewport";
		 this.GetCurrentView.Click += new System.EventHandler(this.GetCurrentView_Click);
		 // 
		 // SetCurrentView
		 // 
		 this.SetCurrentView.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
		 this.SetCurrentView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		 this.SetCurrentView.Image = ((System.Drawing.Image)(resources.GetObject("SetCurrentView.Image")));
		 this.SetCurrentView.ImageTransparentColor = System.Drawing.Color.Magenta;
		 this.SetCurrentView.Name = "SetCurrentView";
		 this.SetCurrentView.Size = new System.Drawing.Size(23, 33);
		 this.SetCurrentView.Text = "toolStripButton2";
		 this.SetCurrentView.ToolTipText = "Set Current AutoCAD Viewport";
		 this.SetCurrentView.Click += new System.EventHandler(this.SetCurrentView_Click);
		 // 
		 // toolStripSeparator2
		 // 
		 this.toolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
		 this.toolStripSeparator2.Name = "toolStripSeparator2";
		 this.toolStripSeparator2.Size = new System.Drawing.Size(6, 36);
		 // 
		 // NamedViews
		 // 
		 this.NamedViews.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
		 this.NamedViews.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		 this.NamedViews.Image = ((System.Drawing.Image)(resources.GetObject("NamedViews.Image")));
		 this.NamedViews.ImageTransparentColor = System.Drawing.Color.Magenta;
		 this.NamedViews.Name = "NamedViews";
		 this.NamedViews.Size = new System.Drawing.Size(23, 33);
		 this.NamedViews.Text = "toolStripButton1";
		 this.NamedViews.ToolTipText = "Save Current View...";
		 this.NamedViews.Click += new System.EventHandler(this.NamedViews_Click);
		 // 
		 // Raytrace
		 // 
		 this.Raytrace.AutoSize = false;
		 this.Raytrace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		 this.Raytrace.Image = ((System.Drawing.Image)(resources.GetObject("Raytrace.Image")));
		 this.Raytrace.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
		 this.Raytrace.ImageTransparentColor = System.Drawing.Color.Magenta;
		 this.Raytrace.Name = "Raytrace";
		 this.Raytrace.Size = new System.Drawing.Size(60, 32);
		 this.Raytrace.Text = "Start Raytracing";
		 this.Raytrace.ToolTipText = "Start Raytracing...";
		 this.Raytrace.Click += new System.EventHandler(this.Raytrace_Click);
		 // 
		 // ShowRaytrace
		 // 
		 this.ShowRaytrace.AutoSize = false;
		 this.ShowRaytrace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		 this.ShowRaytrace.Image = ((System.Drawing.Image)(resources.GetObject("ShowRaytrace.Image")));
		 this.ShowRaytrace.ImageTransparentColor = System.Drawing.Color.Magenta;
		 this.ShowRaytrace.Name = "ShowRaytrace";
		 this.ShowRaytrace.Size = new System.Drawing.Size(32, 33);
		 this.ShowRaytrace.Text = "toolStripButton4";
		 this.ShowRaytrace.ToolTipText = "Show Raytracing";
		 this.ShowRaytrace.Click += new System.EventHandler(this.ShowRaytrace_Click);
		 // 
		 // NamedViewList
		 // 
		 this.NamedViewList.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
		 this.NamedViewList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		 this.NamedViewList.Name = "NamedViewList";
		 this.NamedViewList.Size = new System.Drawing.Size(150, 36);
		 this.NamedViewList.SelectedIndexChanged += new System.EventHandler(this.NamedViewList_SelectedIndexChanged);
		 // 
		 // toolStripLabel1
		 // 
		 this.toolStripLabel1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
		 this.toolStripLabel1.Name = "toolStripLabel1";
		 this.toolStripLabel1.Size = new System.Drawing.Size(33, 33);
		 this.toolStripLabel1.Text = "View:";
		 // 
		 // displayHolder
		 // 
		 this.displayHolder.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
		 this.displayHolder.BackColor = System.Drawing.Color.Transparent;
		 this.displayHolder.Location = new System.Drawing.Point(0, 37);
		 this.displayHolder.Name = "displayHolder";
		 this.displayHolder.Size = new System.Drawing.Size(514, 487);
		 this.displayHolder.TabIndex = 1;
		 this.displayHolder.TabStop = false;
		 this.displayHolder.Visible = false;
		 // 
		 // FOV
		 // 
		 this.FOV.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		 this.FOV.Location = new System.Drawing.Point(116, 110);
		 this.FOV.Maximum = 150;
		 this.FOV.Minimum = 5;
		 this.FOV.Name = "FOV";
		 this.FOV.Size = new System.Drawing.Size(100, 45);
		 this.FOV.TabIndex = 2;
		 this.FOV.TickFrequency = 5;
		 this.FOV.Value = 5;
		 this.FOV.Scroll += new System.EventHandler(this.FOV_Scroll);
		 this.FOV.Enter += new System.EventHandler(this.FOV_Enter);
		 // 
		 // panel1
		 // 
		 this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		 this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
		 this.panel1.Controls.Add(this.FOVLabel);
		 this.panel1.Controls.Add(this.Speed);
		 this.panel1.Controls.Add(this.MotionDropdown);
		 this.panel1.Controls.Add(this.SpeedVal);
		 this.panel1.Controls.Add(this.label5);
		 this.panel1.Controls.Add(this.label3);
		 this.panel1.Controls.Add(this.Projection);
		 this.panel1.Controls.Add(this.FOV);
		 this.panel1.Controls.Add(this.label1);
		 this.panel1.Controls.Add(this.totalPixels);
		 this.panel1.Controls.Add(this.pageWidthLabel);
		 this.panel1.Controls.Add(this.pixelWidthLabel);
		 this.panel1.Controls.Add(this.radioPrint);
		 this.panel1.Controls.Add(this.pageHeightLabel);
		 this.panel1.Controls.Add(this.pixelHeightLabel);
		 this.panel1.Controls.Add(this.pageUnitsLabel);
		 this.panel1.Controls.Add(this.radioViewport);
		 this.panel1.Controls.Add(this.totalPixelsLabel);
		 this.panel1.Controls.Add(this.pageDensity);
		 this.panel1.Controls.Add(this.pageHeight);
		 this.panel1.Controls.Add(this.pixelHeight);
		 this.panel1.Controls.Add(this.pageUnits);
		 this.panel1.Controls.Add(this.pageWidth);
		 this.panel1.Controls.Add(this.radioPixels);
		 this.panel1.Controls.Add(this.pixelWidth);
		 this.panel1.Controls.Add(this.label4);
		 this.panel1.Controls.Add(this.label2);
		 this.panel1.Controls.Add(this.pageDensityLabel);
		 this.panel1.Location = new System.Drawing.Point(521, 39);
		 this.panel1.Name = "panel1";
		 this.panel1.Size = new System.Drawing.Size(257, 481);
		 this.panel1.TabIndex = 3;
		 // 
		 // FOVLabel
		 // 
		 this.FOVLabel.Location = new System.Drawing.Point(213, 110);
		 this.FOVLabel.Name = "FOVLabel";
		 this.FOVLabel.Size = new System.Drawing.Size(35, 23);
		 this.FOVLabel.TabIndex = 80;
		 this.FOVLabel.Text = "0.00";
		 this.FOVLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // Speed
		 // 
		 this.Speed.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		 this.Speed.Location = new System.Drawing.Point(116, 41);
		 this.Speed.Maximum = 300;
		 this.Speed.Minimum = 1;
		 this.Speed.Name = "Speed";
		 this.Speed.Size = new System.Drawing.Size(100, 45);
		 this.Speed.TabIndex = 79;
		 this.Speed.TickFrequency = 5;
		 this.Speed.Value = 100;
		 this.Speed.Scroll += new System.EventHandler(this.Speed_Scroll);
		 this.Speed.Enter += new System.EventHandler(this.Speed_Enter);
		 // 
		 // MotionDropdown
		 // 
		 this.MotionDropdown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		 this.MotionDropdown.FormattingEnabled = true;
		 this.MotionDropdown.Items.AddRange(new object[] {
            "Walkthrough",
            "Flyover"});
		 this.MotionDropdown.Location = new System.Drawing.Point(116, 14);
		 this.MotionDropdown.Name = "MotionDropdown";
		 this.MotionDropdown.Size = new System.Drawing.Size(132, 21);
		 this.MotionDropdown.TabIndex = 78;
		 this.MotionDropdown.SelectedIndexChanged += new System.EventHandler(this.MotionDropdown_SelectedIndexChanged);
		 // 
		 // SpeedVal
		 // 
		 this.SpeedVal.Location = new System.Drawing.Point(213, 41);
		 this.SpeedVal.Name = "SpeedVal";
		 this.SpeedVal.Size = new System.Drawing.Size(35, 23);
		 this.SpeedVal.TabIndex = 77;
		 this.SpeedVal.Text = "0.00";
		 this.SpeedVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // label5
		 // 
		 this.label5.Location = new System.Drawing.Point(6, 41);
		 this.label5.Name = "label5";
		 this.label5.Size = new System.Drawing.Size(104, 23);
		 this.label5.TabIndex = 76;
		 this.label5.Text = "Increment:";
		 this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // label3
		 // 
		 this.label3.Location = new System.Drawing.Point(3, 110);
		 this.label3.Name = "label3";
		 this.label3.Size = new System.Drawing.Size(104, 23);
		 this.label3.TabIndex = 76;
		 this.label3.Text = "Field of View:";
		 this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // Projection
		 // 
		 this.Projection.FormattingEnabled = true;
		 this.Projection.Items.AddRange(new object[] {
            "Perspective",
            "Two-point Perspective",
            "Panorama"});
		 this.Projection.Location = new System.Drawing.Point(116, 161);
		 this.Projection.Name = "Projection";
		 this.Projection.Size = new System.Drawing.Size(132, 21);
		 this.Projection.TabIndex = 75;
		 this.Projection.SelectedIndexChanged += new System.EventHandler(this.Projection_SelectedIndexChanged);
		 // 
		 // label1
		 // 
		 this.label1.AutoSize = true;
		 this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		 this.label1.ForeColor = System.Drawing.Color.DarkBlue;
		 this.label1.Location = new System.Drawing.Point(3, 207);
		 this.label1.Name = "label1";
		 this.label1.Size = new System.Drawing.Size(67, 13);
		 this.label1.TabIndex = 70;
		 this.label1.Text = "Resolution";
		 // 
		 // totalPixels
		 // 
		 this.totalPixels.Increment = new decimal(new int[] {
            10000,
            0,
            0,
            0});
		 this.totalPixels.Location = new System.Drawing.Point(165, 260);
		 this.totalPixels.Maximum = new decimal(new int[] {
            30000000,
            0,
            0,
            0});
		 this.totalPixels.Minimum = new decimal(new int[] {
            10000,
            0,
            0,
            0});
		 this.totalPixels.Name = "totalPixels";
		 this.totalPixels.Size = new System.Drawing.Size(83, 20);
		 this.totalPixels.TabIndex = 55;
		 this.totalPixels.Value = new decimal(new int[] {
            10000,
            0,
            0,
            0});
		 this.totalPixels.ValueChanged += new System.EventHandler(this.totalPixels_ValueChanged);
		 // 
		 // pageWidthLabel
		 // 
		 this.pageWidthLabel.Enabled = false;
		 this.pageWidthLabel.Location = new System.Drawing.Point(62, 386);
		 this.pageWidthLabel.Name = "pageWidthLabel";
		 this.pageWidthLabel.Size = new System.Drawing.Size(24, 23);
		 this.pageWidthLabel.TabIndex = 59;
		 this.pageWidthLabel.Text = "X:";
		 this.pageWidthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // pixelWidthLabel
		 // 
		 this.pixelWidthLabel.Enabled = false;
		 this.pixelWidthLabel.Location = new System.Drawing.Point(62, 305);
		 this.pixelWidthLabel.Name = "pixelWidthLabel";
		 this.pixelWidthLabel.Size = new System.Drawing.Size(24, 23);
		 this.pixelWidthLabel.TabIndex = 58;
		 this.pixelWidthLabel.Text = "X:";
		 this.pixelWidthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // radioPrint
		 // 
		 this.radioPrint.AutoSize = true;
		 this.radioPrint.Location = new System.Drawing.Point(13, 342);
		 this.radioPrint.Name = "radioPrint";
		 this.radioPrint.Size = new System.Drawing.Size(46, 17);
		 this.radioPrint.TabIndex = 54;
		 this.radioPrint.TabStop = true;
		 this.radioPrint.Text = "Print";
		 this.radioPrint.UseVisualStyleBackColor = true;
		 this.radioPrint.Click += new System.EventHandler(this.radioPrint_CheckedChanged);
		 // 
		 // pageHeightLabel
		 // 
		 this.pageHeightLabel.Enabled = false;
		 this.pageHeightLabel.Location = new System.Drawing.Point(161, 386);
		 this.pageHeightLabel.Name = "pageHeightLabel";
		 this.pageHeightLabel.Size = new System.Drawing.Size(18, 23);
		 this.pageHeightLabel.TabIndex = 61;
		 this.pageHeightLabel.Text = "Y:";
		 this.pageHeightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // pixelHeightLabel
		 // 
		 this.pixelHeightLabel.Enabled = false;
		 this.pixelHeightLabel.Location = new System.Drawing.Point(161, 305);
		 this.pixelHeightLabel.Name = "pixelHeightLabel";
		 this.pixelHeightLabel.Size = new System.Drawing.Size(18, 23);
		 this.pixelHeightLabel.TabIndex = 60;
		 this.pixelHeightLabel.Text = "Y:";
		 this.pixelHeightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // pageUnitsLabel
		 // 
		 this.pageUnitsLabel.Location = new System.Drawing.Point(62, 362);
		 this.pageUnitsLabel.Name = "pageUnitsLabel";
		 this.pageUnitsLabel.Size = new System.Drawing.Size(80, 23);
		 this.pageUnitsLabel.TabIndex = 62;
		 this.pageUnitsLabel.Text = "Units:";
		 this.pageUnitsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // radioViewport
		 // 
		 this.radioViewport.AutoSize = true;
		 this.radioViewport.Location = new System.Drawing.Point(13, 237);
		 this.radioViewport.Name = "radioViewport";
		 this.radioViewport.Size = new System.Drawing.Size(66, 17);
		 this.radioViewport.TabIndex = 53;
		 this.radioViewport.TabStop = true;
		 this.radioViewport.Text = "Viewport";
		 this.radioViewport.UseVisualStyleBackColor = true;
		 this.radioViewport.Click += new System.EventHandler(this.radioViewport_CheckedChanged);
		 // 
		 // totalPixelsLabel
		 // 
		 this.totalPixelsLabel.Location = new System.Drawing.Point(44, 257);
		 this.totalPixelsLabel.Name = "totalPixelsLabel";
		 this.totalPixelsLabel.Size = new System.Drawing.Size(115, 23);
		 this.totalPixelsLabel.TabIndex = 57;
		 this.totalPixelsLabel.Text = "Total Pixels:";
		 this.totalPixelsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // pageDensity
		 // 
		 this.pageDensity.Location = new System.Drawing.Point(185, 415);
		 this.pageDensity.Name = "pageDensity";
		 this.pageDensity.Size = new System.Drawing.Size(63, 20);
		 this.pageDensity.TabIndex = 65;
		 this.pageDensity.ValueChanged += new System.EventHandler(this.pageDensity_ValueChanged);
		 // 
		 // pageHeight
		 // 
		 this.pageHeight.Enabled = false;
		 this.pageHeight.Increment = new decimal(new int[] {
            2,
            0,
            0,
            0});
		 this.pageHeight.Location = new System.Drawing.Point(185, 389);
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
		 this.pageHeight.TabIndex = 67;
		 this.pageHeight.Value = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pageHeight.ValueChanged += new System.EventHandler(this.pageHeight_ValueChanged);
		 // 
		 // pixelHeight
		 // 
		 this.pixelHeight.Enabled = false;
		 this.pixelHeight.Increment = new decimal(new int[] {
            2,
            0,
            0,
            0});
		 this.pixelHeight.Location = new System.Drawing.Point(185, 308);
		 this.pixelHeight.Maximum = new decimal(new int[] {
            16000,
            0,
            0,
            0});
		 this.pixelHeight.Minimum = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pixelHeight.Name = "pixelHeight";
		 this.pixelHeight.Size = new System.Drawing.Size(63, 20);
		 this.pixelHeight.TabIndex = 66;
		 this.pixelHeight.Value = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pixelHeight.ValueChanged += new System.EventHandler(this.pixelHeight_ValueChanged);
		 // 
		 // pageUnits
		 // 
		 this.pageUnits.FormattingEnabled = true;
		 this.pageUnits.Location = new System.Drawing.Point(149, 362);
		 this.pageUnits.Name = "pageUnits";
		 this.pageUnits.Size = new System.Drawing.Size(99, 21);
		 this.pageUnits.TabIndex = 68;
		 this.pageUnits.SelectedIndexChanged += new System.EventHandler(this.pageUnits_SelectedIndexChanged);
		 // 
		 // pageWidth
		 // 
		 this.pageWidth.Enabled = false;
		 this.pageWidth.Increment = new decimal(new int[] {
            2,
            0,
            0,
            0});
		 this.pageWidth.Location = new System.Drawing.Point(92, 389);
		 this.pageWidth.Maximum = new decimal(new int[] {
            16000,
            0,
            0,
            0});
		 this.pageWidth.Minimum = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pageWidth.Name = "pageWidth";
		 this.pageWidth.Size = new System.Drawing.Size(63, 20);
		 this.pageWidth.TabIndex = 63;
		 this.pageWidth.Value = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pageWidth.ValueChanged += new System.EventHandler(this.pageWidth_ValueChanged);
		 // 
		 // radioPixels
		 // 
		 this.radioPixels.AutoSize = true;
		 this.radioPixels.Location = new System.Drawing.Point(13, 284);
		 this.radioPixels.Name = "radioPixels";
		 this.radioPixels.Size = new System.Drawing.Size(52, 17);
		 this.radioPixels.TabIndex = 52;
		 this.radioPixels.TabStop = true;
		 this.radioPixels.Text = "Pixels";
		 this.radioPixels.UseVisualStyleBackColor = true;
		 this.radioPixels.Click += new System.EventHandler(this.radioPixels_CheckedChanged);
		 // 
		 // pixelWidth
		 // 
		 this.pixelWidth.Enabled = false;
		 this.pixelWidth.Increment = new decimal(new int[] {
            2,
            0,
            0,
            0});
		 this.pixelWidth.Location = new System.Drawing.Point(92, 308);
		 this.pixelWidth.Maximum = new decimal(new int[] {
            16000,
            0,
            0,
            0});
		 this.pixelWidth.Minimum = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pixelWidth.Name = "pixelWidth";
		 this.pixelWidth.Size = new System.Drawing.Size(63, 20);
		 this.pixelWidth.TabIndex = 64;
		 this.pixelWidth.Value = new decimal(new int[] {
            16,
            0,
            0,
            0});
		 this.pixelWidth.ValueChanged += new System.EventHandler(this.pixelWidth_ValueChanged);
		 // 
		 // label4
		 // 
		 this.label4.Location = new System.Drawing.Point(10, 14);
		 this.label4.Name = "label4";
		 this.label4.Size = new System.Drawing.Size(97, 23);
		 this.label4.TabIndex = 56;
		 this.label4.Text = "Motion:";
		 this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // label2
		 // 
		 this.label2.Location = new System.Drawing.Point(13, 161);
		 this.label2.Name = "label2";
		 this.label2.Size = new System.Drawing.Size(97, 23);
		 this.label2.TabIndex = 56;
		 this.label2.Text = "Projection:";
		 this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // pageDensityLabel
		 // 
		 this.pageDensityLabel.Location = new System.Drawing.Point(113, 415);
		 this.pageDensityLabel.Name = "pageDensityLabel";
		 this.pageDensityLabel.Size = new System.Drawing.Size(66, 23);
		 this.pageDensityLabel.TabIndex = 56;
		 this.pageDensityLabel.Text = "Density:";
		 this.pageDensityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		 // 
		 // contextMenuStrip1
		 // 
		 this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.testToolStripMenuItem,
            this.helloToolStripMenuItem});
		 this.contextMenuStrip1.Name = "contextMenuStrip1";
		 this.contextMenuStrip1.Size = new System.Drawing.Size(109, 48);
		 // 
		 // testToolStripMenuItem
		 // 
		 this.testToolStripMenuItem.Name = "testToolStripMenuItem";
		 this.testToolStripMenuItem.Size = new System.Drawing.Size(108, 22);
		 this.testToolStripMenuItem.Text = "Test";
		 // 
		 // helloToolStripMenuItem
		 // 
		 this.helloToolStripMenuItem.Name = "helloToolStripMenuItem";
		 this.helloToolStripMenuItem.Size = new System.Drawing.Size(108, 22);
		 this.helloToolStripMenuItem.Text = "Hello";
		 // 
		 // NavForm
		 // 
		 this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
		 this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		 this.ClientSize = new System.Drawing.Size(785, 525);
		 this.Controls.Add(this.panel1);
		 this.Controls.Add(this.displayHolder);
		 this.Controls.Add(this.toolStrip1);
		 this.MaximizeBox = false;
		 this.MinimizeBox = false;
		 this.Name = "NavForm";
		 this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		 this.Text = "WalkAbout";
		 this.SizeChanged += new System.EventHandler(this.NavForm_SizeChanged);
		 this.Shown += new System.EventHandler(this.NavForm_Shown);
		 this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.NavForm_FormClosing);
		 this.toolStrip1.ResumeLayout(false);
		 this.toolStrip1.PerformLayout();
		 ((System.ComponentModel.ISupportInitialize)(this.displayHolder)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.FOV)).EndInit();
		 this.panel1.ResumeLayout(false);
		 this.panel1.PerformLayout();
		 ((System.ComponentModel.ISupportInitialize)(this.Speed)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.totalPixels)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pageDensity)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pageHeight)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pixelHeight)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pageWidth)).EndInit();
		 ((System.ComponentModel.ISupportInitialize)(this.pixelWidth)).EndInit();
		 this.contextMenuStrip1.ResumeLayout(false);
		 this.ResumeLayout(false);

	 }

	/// <summary>
	/// Letterboxes m_pDisplay inside displayHolder, which is anchored on all sides and so follows
	/// the form's size.
	/// </summary>
	public unsafe void SizeDisplay()
	{
		if( m_pInfo == null ) return;

		// The reciprocal of Aspect() serves as width over height, for comparison with the holder's
		// own ratio.
		float	panelAspect		= (float)(1/Aspect());
		float	columnAspect	= (float)displayHolder.Width / displayHolder.Height;

		// Example: a 514x487 holder gives about 1.055; if Aspect() returns 0.75, panelAspect is
		// 1.333, so the width stays 514 and the height becomes 385.
		if( panelAspect > columnAspect )
		{
				m_pDisplay.Height = (int)(displayHolder.Width / panelAspect);
				m_pDisplay.Width = displayHolder.Width;
		}
		else
		{
				// A display ratio at or below the holder's is limited by height, and the width
				// shrinks to match.
				m_pDisplay.Width = (int)(displayHolder.Height * panelAspect);
				m_pDisplay.Height = displayHolder.Height;
		}
	}

	private void display_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
	{
		m_bButton = e.Button == System.Windows.Forms.MouseButtons.Left ? 1:2;
		// Keeps the press point so later mouse handling can measure movement from it.
		m_MouseLocation = e.Location;
	}

	private void display_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
	{
		m_bButton = 0;
	}

	private void display_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
    {
			 Draw();
     }

	private void display_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
	{
	}
	
	public unsafe void AddView(char *pName)
	{
   		// Reads the text up to its terminating null. The list does not filter out repeats.
   		NamedViewList.Items.Add(new string(pName));
		return;
	}

	private void Speed_Enter(object sender, System.EventArgs e)
	{
		// Moves keyboard focus off the trackbar and onto the display, once the display exists.
		if( m_pDisplay != null )
		{
			m_pDisplay.Focus();
		}
	}

	private void FOV_Enter(object sender, System.EventArgs e)
	{
		if( m_pDisplay != null )
		{
			m_pDisplay.Focus();
		}
	}
  }
}
