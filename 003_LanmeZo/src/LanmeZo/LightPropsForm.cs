/*
 * Light properties dialog that a host fills through its public fields and then updates by calling
 * EnableControls. m_Varies is read as a bit mask, and m_nLights is the number of lights being
 * edited; together they decide which controls the user may change. The partial class links each
 * control's change event to a handler, and OK or Cancel closes the form with the matching
 * DialogResult for the host to read.
 */
namespace LanmeZo
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class LightPropsForm : Form
    {
        private GroupBox groupBox1;
        private CheckBox ObjectColor;
        public Button Color;
        private Button Cancel;
        private Button OK;
        private CheckBox VisCheck;
        private CheckBox OnCheck;
        private GroupBox groupBox2;
        private CheckBox FromFileCheck;
        private NumericUpDown BrightnessEdit;
        private ComboBox BrightnessUnits;
        private GroupBox DistributionGroup;
        private Label FileName;
        private Button Browse;
        private NumericUpDown BeamAngle;
        private ComboBox Distribution;
        private Label BeamAngleLabel;
        private Label NameLabel;
        private TextBox NameEdit;
        private NumericUpDown Strength;
        private Label StrengthLabel;
        private OpenFileDialog openFileDialog1;

        public LightPropsForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Sets each control's Enabled state from the current m_Varies and m_nLights, so call it
        /// again after either one changes. For example, m_Varies = 6 (bits 2 and 4) enables beam
        /// angle, visibility, color and distribution, and leaves file, brightness and strength
        /// disabled. OnCheck, OK and Cancel are never changed here.
        /// </summary>
        public void EnableControls()
        {
            // The name can be edited only when exactly one light is selected; zero lights or
            // several lights disable it.
            if ((this.m_nLights == 1))
            {
                this.NameEdit.Enabled = true;
            }
            else
            {
                this.NameEdit.Enabled = false;
            }
            // Beam angle needs both bit 4 and bit 2, and its label follows the same state.
            if ((((0 == (4 & this.m_Varies)) 
                        || (0 == (2 & this.m_Varies)))))
            {
                this.BeamAngle.Enabled = false;
                this.BeamAngleLabel.Enabled = this.BeamAngle.Enabled;
            }
            else
            {
                this.BeamAngle.Enabled = true;
                this.BeamAngleLabel.Enabled = this.BeamAngle.Enabled;
            }
            // The goniometry file controls need bits 16 and 2, and the button, file label and From
            // File check move together.
            if ((((0 == (16 & this.m_Varies)) 
                        || (0 == (2 & this.m_Varies)))))
            {
                this.Browse.Enabled = false;
                this.FileName.Enabled = this.Browse.Enabled;
                this.FromFileCheck.Enabled = this.Browse.Enabled;
            }
            else
            {
                this.Browse.Enabled = true;
                this.FileName.Enabled = this.Browse.Enabled;
                this.FromFileCheck.Enabled = this.Browse.Enabled;
            }
            // Bit 2 on its own gates visibility, color and distribution.
            if ((0 == (2 & this.m_Varies)))
            {
                this.VisCheck.Enabled = false;
            }
            else
            {
                this.VisCheck.Enabled = true;
            }
            // Brightness value and units use the same test, bits 8 and 2, so they are always
            // enabled or disabled together.
            if ((((0 == (8 & this.m_Varies)) 
                        || (0 == (2 & this.m_Varies)))))
            {
                this.BrightnessEdit.Enabled = false;
            }
            else
            {
                this.BrightnessEdit.Enabled = true;
            }
            if ((((0 == (8 & this.m_Varies)) 
                        || (0 == (2 & this.m_Varies)))))
            {
                this.BrightnessUnits.Enabled = false;
            }
            else
            {
                this.BrightnessUnits.Enabled = true;
            }
            if ((0 == (2 & this.m_Varies)))
            {
                this.Color.Enabled = false;
                this.ObjectColor.Enabled = this.Color.Enabled;
            }
            else
            {
                this.Color.Enabled = true;
                this.ObjectColor.Enabled = this.Color.Enabled;
            }
            if ((0 == (2 & this.m_Varies)))
            {
                this.Distribution.Enabled = false;
            }
            else
            {
                this.Distribution.Enabled = true;
            }
            // Strength depends only on bit 1, so it can be enabled even while bit 2 is clear, for
            // example when m_Varies = 1.
            if ((0 == (1 & this.m_Varies)))
            {
                this.Strength.Enabled = false;
                this.StrengthLabel.Enabled = this.Strength.Enabled;
            }
            else
            {
                this.Strength.Enabled = true;
                this.StrengthLabel.Enabled = this.Strength.Enabled;
            }
        }

        private void OK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            base.Close();
        }

        private void Cancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            base.Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Browse and BeamAngle start disabled until EnableControls runs. BeamAngle is limited to 2
        /// through 140 with one decimal place, and Strength and BrightnessEdit run from 0 to
        /// 1,000,000 (0xf4240).
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox1 = new GroupBox();
            this.ObjectColor = new CheckBox();
            this.Color = new Button();
            this.Cancel = new Button();
            this.OK = new Button();
            this.VisCheck = new CheckBox();
            this.OnCheck = new CheckBox();
            this.groupBox2 = new GroupBox();
            this.FromFileCheck = new CheckBox();
            this.Strength = new NumericUpDown();
            this.BrightnessEdit = new NumericUpDown();
            this.BrightnessUnits = new ComboBox();
            this.StrengthLabel = new Label();
            this.DistributionGroup = new GroupBox();
            this.FileName = new Label();
            this.Browse = new Button();
            this.BeamAngle = new NumericUpDown();
            this.Distribution = new ComboBox();
            this.BeamAngleLabel = new Label();
            this.NameLabel = new Label();
            this.NameEdit = new TextBox();
            this.openFileDialog1 = new OpenFileDialog();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.Strength.BeginInit();
            this.BrightnessEdit.BeginInit();
            this.DistributionGroup.SuspendLayout();
            this.BeamAngle.BeginInit();
            base.SuspendLayout();
            this.groupBox1.Controls.Add(this.ObjectColor);
            this.groupBox1.Controls.Add(this.Color);
            this.groupBox1.Location = new Point(0x10, 0x113);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(0x136, 0x49);
            this.groupBox1.TabIndex = 0x17;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Color";
            this.ObjectColor.AutoSize = true;
            this.ObjectColor.Location = new Point(6, 0x30);
            this.ObjectColor.Name = "ObjectColor";
            this.ObjectColor.Size = new Size(0x6a, 0x11);
            this.ObjectColor.TabIndex = 13;
            this.ObjectColor.Text = "Use Object Color";
            this.ObjectColor.UseVisualStyleBackColor = true;
            this.ObjectColor.CheckedChanged += new EventHandler(this.ObjectColor_CheckedChanged);
            this.Color.BackColor = System.Drawing.Color.White;
            this.Color.FlatStyle = FlatStyle.Flat;
            this.Color.Location = new Point(6, 0x13);
            this.Color.Name = "Color";
            this.Color.Size = new Size(0x9f, 0x17);
            this.Color.TabIndex = 12;
            this.Color.UseVisualStyleBackColor = false;
            this.Color.Click += new EventHandler(this.Color_Click);
            this.Cancel.Location = new Point(0xa6, 0x16c);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new Size(0x4b, 0x17);
            this.Cancel.TabIndex = 0x15;
            this.Cancel.Text = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            this.Cancel.Click += new EventHandler(this.Cancel_Click);
            this.OK.Location = new Point(0x55, 0x16c);
            this.OK.Name = "OK";
            this.OK.Size = new Size(0x4b, 0x17);
            this.OK.TabIndex = 0x16;
            this.OK.Text = "OK";
            this.OK.UseVisualStyleBackColor = true;
            this.OK.Click += new EventHandler(this.OK_Click);
            this.VisCheck.AutoSize = true;
            this.VisCheck.Checked = true;
            this.VisCheck.CheckState = CheckState.Checked;
            this.VisCheck.Location = new Point(0x57, 0x10);
            this.VisCheck.Name = "VisCheck";
            this.VisCheck.Size = new Size(0x38, 0x11);
            this.VisCheck.TabIndex = 0x13;
            this.VisCheck.Text = "Visible";
            this.VisCheck.UseVisualStyleBackColor = true;
            this.VisCheck.CheckedChanged += new EventHandler(this.VisCheck_CheckedChanged);
            this.OnCheck.AutoSize = true;
            this.OnCheck.Checked = true;
            this.OnCheck.CheckState = CheckState.Checked;
            this.OnCheck.Location = new Point(20, 0x10);
            this.OnCheck.Name = "OnCheck";
            this.OnCheck.Size = new Size(40, 0x11);
            this.OnCheck.TabIndex = 20;
            this.OnCheck.Text = "On";
            this.OnCheck.UseVisualStyleBackColor = true;
            this.OnCheck.CheckedChanged += new EventHandler(this.OnCheck_CheckedChanged);
            this.groupBox2.Controls.Add(this.FromFileCheck);
            this.groupBox2.Controls.Add(this.Strength);
            this.groupBox2.Controls.Add(this.BrightnessEdit);
            this.groupBox2.Controls.Add(this.BrightnessUnits);
            this.groupBox2.Controls.Add(this.StrengthLabel);
            this.groupBox2.Location = new Point(14, 0x9d);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new Size(0x136, 0x70);
            this.groupBox2.TabIndex = 0x11;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Brightness";
            this.FromFileCheck.AutoSize = true;
            this.FromFileCheck.Location = new Point(6, 0x2e);
            this.FromFileCheck.Name = "FromFileCheck";
            this.FromFileCheck.Size = new Size(0x44, 0x11);
            this.FromFileCheck.TabIndex = 2;
            this.FromFileCheck.Text = "From File";
            this.FromFileCheck.UseVisualStyleBackColor = true;
            this.FromFileCheck.CheckedChanged += new EventHandler(this.FromFileCheck_CheckedChanged);
            this.Strength.DecimalPlaces = 3;
            this.Strength.Increment = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.Strength.Location = new Point(0xe4, 0x56);
            this.Strength.Maximum = new decimal(new int[] {
            0xf4240,
            0,
            0,
            0});
            this.Strength.Name = "Strength";
            this.Strength.Size = new Size(0x40, 20);
            this.Strength.TabIndex = 1;
            this.Strength.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.Strength.ValueChanged += new EventHandler(this.Strength_ValueChanged);
            this.BrightnessEdit.DecimalPlaces = 2;
            this.BrightnessEdit.Increment = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.BrightnessEdit.Location = new Point(6, 0x13);
            this.BrightnessEdit.Maximum = new decimal(new int[] {
            0xf4240,
            0,
            0,
            0});
            this.BrightnessEdit.Name = "BrightnessEdit";
            this.BrightnessEdit.Size = new Size(0x4d, 20);
            this.BrightnessEdit.TabIndex = 1;
            this.BrightnessEdit.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            this.BrightnessEdit.ValueChanged += new EventHandler(this.BrightnessEdit_ValueChanged);
            this.BrightnessUnits.DropDownStyle = ComboBoxStyle.DropDownList;
            this.BrightnessUnits.FormattingEnabled = true;
            this.BrightnessUnits.Items.AddRange(new object[] { "Incandescent Watts", "Lumens" });
            this.BrightnessUnits.Location = new Point(0x59, 0x13);
            this.BrightnessUnits.Name = "BrightnessUnits";
            this.BrightnessUnits.Size = new Size(0xcb, 0x15);
            this.BrightnessUnits.TabIndex = 0;
            this.BrightnessUnits.SelectedIndexChanged += new EventHandler(this.BrightnessUnits_SelectedIndexChanged);
            this.StrengthLabel.Location = new Point(100, 0x54);
            this.StrengthLabel.Name = "StrengthLabel";
            this.StrengthLabel.Size = new Size(0x7f, 20);
            this.StrengthLabel.TabIndex = 1;
            this.StrengthLabel.Text = "Strength:";
            this.StrengthLabel.TextAlign = ContentAlignment.MiddleRight;
            this.DistributionGroup.Controls.Add(this.FileName);
            this.DistributionGroup.Controls.Add(this.Browse);
            this.DistributionGroup.Controls.Add(this.BeamAngle);
            this.DistributionGroup.Controls.Add(this.Distribution);
            this.DistributionGroup.Controls.Add(this.BeamAngleLabel);
            this.DistributionGroup.Location = new Point(14, 0x41);
            this.DistributionGroup.Name = "DistributionGroup";
            this.DistributionGroup.Size = new Size(0x137, 0x56);
            this.DistributionGroup.TabIndex = 18;
            this.DistributionGroup.TabStop = false;
            this.DistributionGroup.Text = "Light Pattern";
            this.FileName.Location = new Point(0x6a, 0x3b);
            this.FileName.Name = "FileName";
            this.FileName.Size = new Size(0xbb, 0x12);
            this.FileName.TabIndex = 3;
            this.FileName.Text = "c:\\ies\\test.ies";
            this.Browse.Enabled = false;
            this.Browse.Location = new Point(6, 0x36);
            this.Browse.Name = "Browse";
            this.Browse.Size = new Size(0x5e, 0x17);
            this.Browse.TabIndex = 2;
            this.Browse.Text = "Browse...";
            this.Browse.UseVisualStyleBackColor = true;
            this.Browse.Click += new EventHandler(this.Browse_Click);
            this.BeamAngle.DecimalPlaces = 1;
            this.BeamAngle.Enabled = false;
            this.BeamAngle.Location = new Point(0xe4, 0x1c);
            this.BeamAngle.Maximum = new decimal(new int[] {
            140,
            0,
            0,
            0});
            this.BeamAngle.Minimum = new decimal(new int[] {
            2,
            0,
            0,
            0});
            this.BeamAngle.Name = "BeamAngle";
            this.BeamAngle.Size = new Size(0x40, 20);
            this.BeamAngle.TabIndex = 1;
            this.BeamAngle.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            this.BeamAngle.ValueChanged += new EventHandler(this.BeamAngle_ValueChanged);
            this.Distribution.DropDownStyle = ComboBoxStyle.DropDownList;
            this.Distribution.FormattingEnabled = true;
            this.Distribution.Items.AddRange(new object[] { "Omnidirectional", "Spot", "Diffuse", "Goniometry File" });
            this.Distribution.Location = new Point(0x77, 0);
            this.Distribution.Name = "Distribution";
            this.Distribution.Size = new Size(0xae, 0x15);
            this.Distribution.TabIndex = 0;
            this.Distribution.SelectedIndexChanged += new EventHandler(this.Distribution_SelectedIndexChanged);
            this.BeamAngleLabel.Location = new Point(0x74, 0x1a);
            this.BeamAngleLabel.Name = "BeamAngleLabel";
            this.BeamAngleLabel.Size = new Size(109, 20);
            this.BeamAngleLabel.TabIndex = 1;
            this.BeamAngleLabel.Text = "Beam Angle:";
            this.BeamAngleLabel.TextAlign = ContentAlignment.MiddleRight;
            this.NameLabel.Location = new Point(14, 0x24);
            this.NameLabel.Name = "NameLabel";
            this.NameLabel.Size = new Size(0x43, 0x17);
            this.NameLabel.TabIndex = 16;
            this.NameLabel.Text = "Name:";
            this.NameLabel.TextAlign = ContentAlignment.MiddleRight;
            this.NameEdit.Location = new Point(0x57, 0x27);
            this.NameEdit.Name = "NameEdit";
            this.NameEdit.Size = new Size(0xdb, 20);
            this.NameEdit.TabIndex = 15;
            this.NameEdit.TextChanged += new EventHandler(this.NameEdit_TextChanged);
            this.openFileDialog1.FileName = "openFileDialog1";
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(0x152, 400);
            base.Controls.Add(this.groupBox1);
            base.Controls.Add(this.Cancel);
            base.Controls.Add(this.OK);
            base.Controls.Add(this.VisCheck);
            base.Controls.Add(this.OnCheck);
            base.Controls.Add(this.groupBox2);
            base.Controls.Add(this.DistributionGroup);
            base.Controls.Add(this.NameLabel);
            base.Controls.Add(this.NameEdit);
            base.Name = "LightPropsForm";
            this.Text = "Light Properties";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.Strength.EndInit();
            this.BrightnessEdit.EndInit();
            this.DistributionGroup.ResumeLayout(false);
            this.BeamAngle.EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        public unsafe float* m_pCol;
        public unsafe CCPServices* m_pHost;
        public unsafe CSunDlg* m_pSunDlg;
        /// <summary>
        /// Bit mask read by EnableControls; the bits used are 1, 2, 4, 8 and 16.
        /// </summary>
        public int m_Varies;
        public int m_bIgnore;
        public unsafe CArLight* m_pLight;
        public int m_nLights;
        private IContainer components;
    }
}
