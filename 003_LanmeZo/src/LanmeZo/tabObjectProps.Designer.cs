using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace LanmeZo
{
	partial class tabObjectProps : UserControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		unsafe protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
				Marshal.FreeHGlobal((IntPtr)m_pInfo);
				m_pInfo = null;
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.Caustics = new System.Windows.Forms.CheckBox();
			this.listDecal = new System.Windows.Forms.ListView();
			this.decalMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.newDecalFlyout = new System.Windows.Forms.ToolStripMenuItem();
			this.newDecal = new System.Windows.Forms.ToolStripMenuItem();
			this.decalProperties = new System.Windows.Forms.ToolStripMenuItem();
			this.decalEditPosition = new System.Windows.Forms.ToolStripMenuItem();
			this.decalMoveUp = new System.Windows.Forms.ToolStripMenuItem();
			this.decalMoveDown = new System.Windows.Forms.ToolStripMenuItem();
			this.decalRemove = new System.Windows.Forms.ToolStripMenuItem();
			this.checkThin = new System.Windows.Forms.CheckBox();
			this.DaylightPortal = new System.Windows.Forms.CheckBox();
			this.AdvancedLabel = new System.Windows.Forms.Label();
			this.Status = new System.Windows.Forms.Label();
			this.Alpha = new System.Windows.Forms.CheckBox();
			this.labelDecal = new System.Windows.Forms.Label();
			this.panelAdvanced = new System.Windows.Forms.Panel();
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.panel2 = new System.Windows.Forms.Panel();
			this.luminaireNoLighting = new System.Windows.Forms.CheckBox();
			this.luminaireGlow = new System.Windows.Forms.CheckBox();
			this.luminaireNoShadows = new System.Windows.Forms.CheckBox();
			this.lumLabel = new System.Windows.Forms.Label();
			this.decalMenu.SuspendLayout();
			this.panelAdvanced.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// Caustics
			// 
			this.Caustics.AutoSize = true;
			this.Caustics.Location = new System.Drawing.Point(3, 48);
			this.Caustics.Name = "Caustics";
			this.Caustics.Size = new System.Drawing.Size(66, 17);
			this.Caustics.TabIndex = 1;
			this.Caustics.Text = "Caustics";
			this.Caustics.UseVisualStyleBackColor = true;
			this.Caustics.CheckedChanged += new System.EventHandler(this.Caustics_CheckedChanged);
			// 
			// listDecal
			// 
			this.listDecal.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
			            | AnchorStyles.Right)));
			this.listDecal.ContextMenuStrip = this.decalMenu;
			this.listDecal.HideSelection = false;
			this.listDecal.Location = new System.Drawing.Point(14, 54);
			this.listDecal.MultiSelect = false;
			this.listDecal.Name = "listDecal";
			this.listDecal.Size = new System.Drawing.Size(294, 81);
			this.listDecal.TabIndex = 8;
			this.listDecal.UseCompatibleStateImageBehavior = false;
			this.listDecal.View = System.Windows.Forms.View.Details;
			this.listDecal.SelectedIndexChanged += new System.EventHandler(this.listDecal_SelectedIndexChanged);
			// 
			// decalMenu
			// 
			this.decalMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
									this.newDecalFlyout,
									this.decalProperties,
									this.decalEditPosition,
									this.decalMoveUp,
									this.decalMoveDown,
									this.decalRemove});
			this.decalMenu.Name = "decalMenu";
			this.decalMenu.Size = new System.Drawing.Size(219, 136);
			// 
			// newDecalFlyout
			// 
			this.newDecalFlyout.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
									this.newDecal});
			this.newDecalFlyout.Name = "newDecalFlyout";
			this.newDecalFlyout.Size = new System.Drawing.Size(218, 22);
			this.newDecalFlyout.Text = "New";
			// 
			// newDecal
			// 
			this.newDecal.Name = "newDecal";
			this.newDecal.Size = new System.Drawing.Size(156, 22);
			this.newDecal.Text = "Planar Decal...";
			this.newDecal.Click += new System.EventHandler(this.newDecal_Click);
			// 
			// decalProperties
			// 
			this.decalProperties.Enabled = false;
			this.decalProperties.Name = "decalProperties";
			this.decalProperties.Size = new System.Drawing.Size(218, 22);
			this.decalProperties.Text = "Properties...";
			this.decalProperties.Click += new System.EventHandler(this.decalProperties_Click);
			// 
			// decalEditPosition
			// 
			this.decalEditPosition.Enabled = false;
			this.decalEditPosition.Name = "decalEditPosition";
			this.decalEditPosition.Size = new System.Drawing.Size(218, 22);
			this.decalEditPosition.Text = "Edit Position and Location <";
			this.decalEditPosition.Click += new System.EventHandler(this.decalEditPosition_Click);
			// 
			// decalMoveUp
			// 
			this.decalMoveUp.Enabled = false;
			this.decalMoveUp.Name = "decalMoveUp";
			this.decalMoveUp.Size = new System.Drawing.Size(218, 22);
			this.decalMoveUp.Text = "Move Up";
			this.decalMoveUp.Click += new System.EventHandler(this.decalMoveUp_Click);
			// 
			// decalMoveDown
			// 
			this.decalMoveDown.Enabled = false;
			this.decalMoveDown.Name = "decalMoveDown";
			this.decalMoveDown.Size = new System.Drawing.Size(218, 22);
			this.decalMoveDown.Text = "Move Down";
			this.decalMoveDown.Click += new System.EventHandler(this.decalMoveDown_Click);
			// 
			// decalRemove
			// 
			this.decalRemove.Enabled = false;
			this.decalRemove.Name = "decalRemove";
			this.decalRemove.Size = new System.Drawing.Size(218, 22);
			this.decalRemove.Text = "Remove...";
			this.decalRemove.Click += new System.EventHandler(this.decalRemove_Click);
			// 
			// checkThin
			// 
			this.checkThin.AutoSize = true;
			this.checkThin.Location = new System.Drawing.Point(3, 3);
			this.checkThin.Name = "checkThin";
			this.checkThin.Size = new System.Drawing.Size(47, 17);
			this.checkThin.TabIndex = 0;
			this.checkThin.Text = "Thin";
			this.checkThin.UseVisualStyleBackColor = true;
			this.checkThin.CheckedChanged += new System.EventHandler(this.checkThin_CheckedChanged);
			// 
			// DaylightPortal
			// 
			this.DaylightPortal.AutoSize = true;
			this.DaylightPortal.Location = new System.Drawing.Point(3, 25);
			this.DaylightPortal.Name = "DaylightPortal";
			this.DaylightPortal.Size = new System.Drawing.Size(94, 17);
			this.DaylightPortal.TabIndex = 0;
			this.DaylightPortal.Text = "Daylight Portal";
			this.DaylightPortal.UseVisualStyleBackColor = true;
			this.DaylightPortal.CheckedChanged += new System.EventHandler(this.DaylightPortal_CheckedChanged);
			// 
			// AdvancedLabel
			// 
			this.AdvancedLabel.AutoSize = true;
			this.AdvancedLabel.ForeColor = System.Drawing.Color.Blue;
			this.AdvancedLabel.Location = new System.Drawing.Point(14, 148);
			this.AdvancedLabel.Name = "AdvancedLabel";
			this.AdvancedLabel.Size = new System.Drawing.Size(106, 13);
			this.AdvancedLabel.TabIndex = 7;
			this.AdvancedLabel.Text = "Advanced Properties";
			// 
			// Status
			// 
			this.Status.AutoSize = true;
			this.Status.Location = new System.Drawing.Point(14, 12);
			this.Status.Name = "Status";
			this.Status.Size = new System.Drawing.Size(105, 13);
			this.Status.TabIndex = 4;
			this.Status.Text = "No Objects Selected";
			// 
			// Alpha
			// 
			this.Alpha.AutoSize = true;
			this.Alpha.Location = new System.Drawing.Point(3, 71);
			this.Alpha.Name = "Alpha";
			this.Alpha.Size = new System.Drawing.Size(95, 17);
			this.Alpha.TabIndex = 1;
			this.Alpha.Text = "Alpha Channel";
			this.Alpha.UseVisualStyleBackColor = true;
			this.Alpha.CheckedChanged += new System.EventHandler(this.Alpha_CheckedChanged);
			// 
			// labelDecal
			// 
			this.labelDecal.AutoSize = true;
			this.labelDecal.ForeColor = System.Drawing.Color.Blue;
			this.labelDecal.Location = new System.Drawing.Point(14, 38);
			this.labelDecal.Name = "labelDecal";
			this.labelDecal.Size = new System.Drawing.Size(40, 13);
			this.labelDecal.TabIndex = 6;
			this.labelDecal.Text = "Decals";
			// 
			// panelAdvanced
			// 
			this.panelAdvanced.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
			            | AnchorStyles.Right)));
			this.panelAdvanced.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panelAdvanced.Controls.Add(this.Alpha);
			this.panelAdvanced.Controls.Add(this.Caustics);
			this.panelAdvanced.Controls.Add(this.checkThin);
			this.panelAdvanced.Controls.Add(this.DaylightPortal);
			this.panelAdvanced.Location = new System.Drawing.Point(14, 166);
			this.panelAdvanced.Name = "panelAdvanced";
			this.panelAdvanced.Size = new System.Drawing.Size(292, 94);
			this.panelAdvanced.TabIndex = 5;
			// 
			// openFileDialog1
			// 
			this.openFileDialog1.FileName = "openFileDialog1";
			// 
			// panel2
			// 
			this.panel2.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
			            | AnchorStyles.Right)));
			this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panel2.Controls.Add(this.luminaireNoLighting);
			this.panel2.Controls.Add(this.luminaireGlow);
			this.panel2.Controls.Add(this.luminaireNoShadows);
			this.panel2.Location = new System.Drawing.Point(14, 298);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(292, 76);
			this.panel2.TabIndex = 6;
			// 
			// luminaireNoLighting
			// 
			this.luminaireNoLighting.AutoSize = true;
			this.luminaireNoLighting.Location = new System.Drawing.Point(3, 48);
			this.luminaireNoLighting.Name = "luminaireNoLighting";
			this.luminaireNoLighting.Size = new System.Drawing.Size(92, 17);
			this.luminaireNoLighting.TabIndex = 4;
			this.luminaireNoLighting.Text = "Dont Receive";
			this.luminaireNoLighting.UseVisualStyleBackColor = true;
			this.luminaireNoLighting.CheckedChanged += new System.EventHandler(this.luminaireNoLighting_CheckedChanged);
			// 
			// luminaireGlow
			// 
			this.luminaireGlow.AutoSize = true;
			this.luminaireGlow.Location = new System.Drawing.Point(3, 3);
			this.luminaireGlow.Name = "luminaireGlow";
			this.luminaireGlow.Size = new System.Drawing.Size(50, 17);
			this.luminaireGlow.TabIndex = 3;
			this.luminaireGlow.Text = "Glow";
			this.luminaireGlow.UseVisualStyleBackColor = true;
			this.luminaireGlow.CheckedChanged += new System.EventHandler(this.luminaireGlow_CheckedChanged);
			// 
			// luminaireNoShadows
			// 
			this.luminaireNoShadows.AutoSize = true;
			this.luminaireNoShadows.Location = new System.Drawing.Point(3, 25);
			this.luminaireNoShadows.Name = "luminaireNoShadows";
			this.luminaireNoShadows.Size = new System.Drawing.Size(91, 17);
			this.luminaireNoShadows.TabIndex = 2;
			this.luminaireNoShadows.Text = "Dont Shadow";
			this.luminaireNoShadows.UseVisualStyleBackColor = true;
			this.luminaireNoShadows.CheckedChanged += new System.EventHandler(this.luminaireNoShadows_CheckedChanged);
			// 
			// lumLabel
			// 
			this.lumLabel.AutoSize = true;
			this.lumLabel.ForeColor = System.Drawing.Color.Blue;
			this.lumLabel.Location = new System.Drawing.Point(15, 282);
			this.lumLabel.Name = "lumLabel";
			this.lumLabel.Size = new System.Drawing.Size(102, 13);
			this.lumLabel.TabIndex = 7;
			this.lumLabel.Text = "Luminaire Properties";
			// 
			// tabObjectProps
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.Status);
			this.Controls.Add(this.listDecal);
			this.Controls.Add(this.labelDecal);
			this.Controls.Add(this.lumLabel);
			this.Controls.Add(this.AdvancedLabel);
			this.Controls.Add(this.panelAdvanced);
			this.Name = "tabObjectProps";
			this.Size = new System.Drawing.Size(318, 395);
			this.decalMenu.ResumeLayout(false);
			this.panelAdvanced.ResumeLayout(false);
			this.panelAdvanced.PerformLayout();
			this.panel2.ResumeLayout(false);
			this.panel2.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		private CheckBox Caustics;
		public ListView listDecal;
		private CheckBox checkThin;
		private CheckBox DaylightPortal;
		private Label AdvancedLabel;
		public Label Status;
		private CheckBox Alpha;
		private Label labelDecal;
		private Panel panelAdvanced;
		private ContextMenuStrip decalMenu;
		private ToolStripMenuItem newDecalFlyout;
		private ToolStripMenuItem newDecal;
		private ToolStripMenuItem decalProperties;
		private ToolStripMenuItem decalEditPosition;
		private ToolStripMenuItem decalMoveUp;
		private ToolStripMenuItem decalMoveDown;
		private ToolStripMenuItem decalRemove;
		private OpenFileDialog openFileDialog1;
		private Panel panel2;
		private CheckBox luminaireNoLighting;
		private CheckBox luminaireGlow;
		private CheckBox luminaireNoShadows;
		private Label lumLabel;
		private Panel panel1;
	}
}
