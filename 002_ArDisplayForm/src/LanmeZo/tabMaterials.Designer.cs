namespace LanmeZo
{
    partial class tabMaterials
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(tabMaterials));
            this.toolStrip2 = new System.Windows.Forms.ToolStrip();
            this.newMaterial = new System.Windows.Forms.ToolStripSplitButton();
            this.simpleMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.metalMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.glassMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.plasticMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.glossyMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.glazedMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.texturedMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.advancedMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.materialOpen = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.saveMaterial = new System.Windows.Forms.ToolStripButton();
            this.materialEdit = new System.Windows.Forms.ToolStripButton();
            this.attachMaterial = new System.Windows.Forms.ToolStripButton();
            this.removeMaterial = new System.Windows.Forms.ToolStripButton();
            this.materialLayers = new System.Windows.Forms.ToolStripButton();
            this.materialMapping = new System.Windows.Forms.ToolStripButton();
            this.materialList = new System.Windows.Forms.ListView();
            this.materialContext = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.showList = new System.Windows.Forms.ToolStripMenuItem();
            this.showIcons = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.materialSave = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.editMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.copyMaterial = new System.Windows.Forms.ToolStripMenuItem();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.toolStrip2.SuspendLayout();
            this.materialContext.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip2
            // 
            this.toolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.newMaterial,
            this.materialOpen,
            this.toolStripSeparator3,
            this.saveMaterial,
            this.materialEdit,
            this.attachMaterial,
            this.removeMaterial,
            this.materialLayers,
            this.materialMapping});
            this.toolStrip2.Location = new System.Drawing.Point(0, 0);
            this.toolStrip2.Name = "toolStrip2";
            this.toolStrip2.Size = new System.Drawing.Size(319, 25);
            this.toolStrip2.TabIndex = 2;
            this.toolStrip2.Text = "toolStrip2";
            // 
            // newMaterial
            // 
            this.newMaterial.AutoSize = false;
            this.newMaterial.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.newMaterial.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.simpleMaterial,
            this.metalMaterial,
            this.glassMaterial,
            this.plasticMaterial,
            this.glossyMaterial,
            this.glazedMaterial,
            this.texturedMaterial,
            this.toolStripSeparator1,
            this.advancedMaterial});
            this.newMaterial.Image = ((System.Drawing.Image)(resources.GetObject("newMaterial.Image")));
            this.newMaterial.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.newMaterial.Name = "newMaterial";
            this.newMaterial.Size = new System.Drawing.Size(52, 22);
            this.newMaterial.Text = "toolStripSplitButton1";
            this.newMaterial.ToolTipText = "New Material";
            this.newMaterial.ButtonClick += new System.EventHandler(this.newMaterial_ButtonClick);
            this.newMaterial.DropDownClosed += new System.EventHandler(this.newMaterial_DropDownClosed);
            // 
            // simpleMaterial
            // 
            this.simpleMaterial.Image = ((System.Drawing.Image)(resources.GetObject("simpleMaterial.Image")));
            this.simpleMaterial.Name = "simpleMaterial";
            this.simpleMaterial.Size = new System.Drawing.Size(152, 22);
            this.simpleMaterial.Text = "Solid Color...";
            this.simpleMaterial.Click += new System.EventHandler(this.simpleMaterial_Click);
            // 
            // metalMaterial
            // 
            this.metalMaterial.Image = ((System.Drawing.Image)(resources.GetObject("metalMaterial.Image")));
            this.metalMaterial.Name = "metalMaterial";
            this.metalMaterial.Size = new System.Drawing.Size(152, 22);
            this.metalMaterial.Text = "Metal...";
            this.metalMaterial.Click += new System.EventHandler(this.metalMaterial_Click);
            // 
            // glassMaterial
            // 
            this.glassMaterial.Image = ((System.Drawing.Image)(resources.GetObject("glassMaterial.Image")));
            this.glassMaterial.Name = "glassMaterial";
            this.glassMaterial.Size = new System.Drawing.Size(152, 22);
            this.glassMaterial.Text = "Glass...";
            this.glassMaterial.Click += new System.EventHandler(this.glassMaterial_Click);
            // 
            // plasticMaterial
            // 
            this.plasticMaterial.Image = ((System.Drawing.Image)(resources.GetObject("plasticMaterial.Image")));
            this.plasticMaterial.Name = "plasticMaterial";
            this.plasticMaterial.Size = new System.Drawing.Size(152, 22);
            this.plasticMaterial.Text = "Plastic...";
            this.plasticMaterial.Click += new System.EventHandler(this.plasticMaterial_Click);
            // 
            // glossyMaterial
            // 
            this.glossyMaterial.Image = ((System.Drawing.Image)(resources.GetObject("glossyMaterial.Image")));
            this.glossyMaterial.Name = "glossyMaterial";
            this.glossyMaterial.Size = new System.Drawing.Size(152, 22);
            this.glossyMaterial.Text = "Glossy...";
            this.glossyMaterial.Click += new System.EventHandler(this.glossyMaterial_Click);
            // 
            // glazedMaterial
            // 
            this.glazedMaterial.Image = ((System.Drawing.Image)(resources.GetObject("glazedMaterial.Image")));
            this.glazedMaterial.Name = "glazedMaterial";
            this.glazedMaterial.Size = new System.Drawing.Size(152, 22);
            this.glazedMaterial.Text = "Clear Finish...";
            this.glazedMaterial.Click += new System.EventHandler(this.glazedMaterial_Click);
            // 
            // texturedMaterial
            // 
            this.texturedMaterial.Image = ((System.Drawing.Image)(resources.GetObject("texturedMaterial.Image")));
            this.texturedMaterial.Name = "texturedMaterial";
            this.texturedMaterial.Size = new System.Drawing.Size(152, 22);
            this.texturedMaterial.Text = "Textured...";
            this.texturedMaterial.Click += new System.EventHandler(this.texturedMaterial_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(149, 6);
            // 
            // advancedMaterial
            // 
            this.advancedMaterial.Image = ((System.Drawing.Image)(resources.GetObject("advancedMaterial.Image")));
            this.advancedMaterial.Name = "advancedMaterial";
            this.advancedMaterial.Size = new System.Drawing.Size(152, 22);
            this.advancedMaterial.Text = "Advanced...";
            this.advancedMaterial.Click += new System.EventHandler(this.advancedMaterial_Click);
            // 
            // materialOpen
            // 
            this.materialOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.materialOpen.Image = ((System.Drawing.Image)(resources.GetObject("materialOpen.Image")));
            this.materialOpen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.materialOpen.Name = "materialOpen";
            this.materialOpen.Size = new System.Drawing.Size(23, 22);
            this.materialOpen.Text = "toolStripButton7";
            this.materialOpen.ToolTipText = "Get Material from File";
            this.materialOpen.Click += new System.EventHandler(this.materialOpen_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // saveMaterial
            // 
            this.saveMaterial.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.saveMaterial.Enabled = false;
            this.saveMaterial.Image = ((System.Drawing.Image)(resources.GetObject("saveMaterial.Image")));
            this.saveMaterial.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.saveMaterial.Name = "saveMaterial";
            this.saveMaterial.Size = new System.Drawing.Size(23, 22);
            this.saveMaterial.Text = "toolStripButton1";
            this.saveMaterial.ToolTipText = "Save Material to a File";
            this.saveMaterial.Click += new System.EventHandler(this.saveMaterial_Click);
            // 
            // materialEdit
            // 
            this.materialEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.materialEdit.Enabled = false;
            this.materialEdit.Image = ((System.Drawing.Image)(resources.GetObject("materialEdit.Image")));
            this.materialEdit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.materialEdit.Name = "materialEdit";
            this.materialEdit.Size = new System.Drawing.Size(23, 22);
            this.materialEdit.Text = "toolStripButton1";
            this.materialEdit.ToolTipText = "Edit Material";
            this.materialEdit.Click += new System.EventHandler(this.materialEdit_Click);
            // 
            // attachMaterial
            // 
            this.attachMaterial.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.attachMaterial.Enabled = false;
            this.attachMaterial.Image = ((System.Drawing.Image)(resources.GetObject("attachMaterial.Image")));
            this.attachMaterial.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.attachMaterial.Name = "attachMaterial";
            this.attachMaterial.Size = new System.Drawing.Size(23, 22);
            this.attachMaterial.Text = "toolStripButton4";
            this.attachMaterial.ToolTipText = "Attach Material to Objects";
            this.attachMaterial.Click += new System.EventHandler(this.attachMaterial_Click);
            // 
            // removeMaterial
            // 
            this.removeMaterial.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.removeMaterial.Image = ((System.Drawing.Image)(resources.GetObject("removeMaterial.Image")));
            this.removeMaterial.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.removeMaterial.Name = "removeMaterial";
            this.removeMaterial.Size = new System.Drawing.Size(23, 22);
            this.removeMaterial.Text = "toolStripButton5";
            this.removeMaterial.ToolTipText = "Remove Material from Objects";
            this.removeMaterial.Click += new System.EventHandler(this.removeMaterial_Click);
            // 
            // materialLayers
            // 
            this.materialLayers.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.materialLayers.Image = ((System.Drawing.Image)(resources.GetObject("materialLayers.Image")));
            this.materialLayers.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.materialLayers.Name = "materialLayers";
            this.materialLayers.Size = new System.Drawing.Size(23, 22);
            this.materialLayers.Text = "toolStripButton6";
            this.materialLayers.ToolTipText = "Assign Material to Layers";
            this.materialLayers.Click += new System.EventHandler(this.materialLayers_Click);
            // 
            // materialMapping
            // 
            this.materialMapping.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.materialMapping.Image = ((System.Drawing.Image)(resources.GetObject("materialMapping.Image")));
            this.materialMapping.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.materialMapping.Name = "materialMapping";
            this.materialMapping.Size = new System.Drawing.Size(23, 22);
            this.materialMapping.Text = "toolStripButton8";
            this.materialMapping.ToolTipText = "Material Mapping";
            this.materialMapping.Click += new System.EventHandler(this.materialMapping_Click);
            // 
            // materialList
            // 
            this.materialList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.materialList.ContextMenuStrip = this.materialContext;
            this.materialList.HideSelection = false;
            this.materialList.Location = new System.Drawing.Point(3, 28);
            this.materialList.MultiSelect = false;
            this.materialList.Name = "materialList";
            this.materialList.Size = new System.Drawing.Size(313, 466);
            this.materialList.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.materialList.TabIndex = 3;
            this.materialList.UseCompatibleStateImageBehavior = false;
            this.materialList.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.materialList_MouseDoubleClick);
            this.materialList.SelectedIndexChanged += new System.EventHandler(this.materialList_SelectedIndexChanged);
            this.materialList.MouseUp += new System.Windows.Forms.MouseEventHandler(this.materialList_MouseUp);
            this.materialList.MouseMove += new System.Windows.Forms.MouseEventHandler(this.materialList_MouseMove);
            this.materialList.MouseDown += new System.Windows.Forms.MouseEventHandler(this.materialList_MouseDown);
            // 
            // materialContext
            // 
            this.materialContext.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.showList,
            this.showIcons,
            this.toolStripSeparator6,
            this.materialSave,
            this.toolStripSeparator2,
            this.editMaterial,
            this.copyMaterial});
            this.materialContext.Name = "materialContext";
            this.materialContext.Size = new System.Drawing.Size(204, 126);
            // 
            // showList
            // 
            this.showList.Name = "showList";
            this.showList.Size = new System.Drawing.Size(203, 22);
            this.showList.Text = "List";
            this.showList.Click += new System.EventHandler(this.showList_Click);
            // 
            // showIcons
            // 
            this.showIcons.Checked = true;
            this.showIcons.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showIcons.Name = "showIcons";
            this.showIcons.Size = new System.Drawing.Size(203, 22);
            this.showIcons.Text = "Icons";
            this.showIcons.Click += new System.EventHandler(this.showIcons_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(200, 6);
            // 
            // materialSave
            // 
            this.materialSave.Enabled = false;
            this.materialSave.Name = "materialSave";
            this.materialSave.Size = new System.Drawing.Size(203, 22);
            this.materialSave.Text = "Save Material to a File...";
            this.materialSave.Click += new System.EventHandler(this.saveMaterial_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(200, 6);
            // 
            // editMaterial
            // 
            this.editMaterial.Enabled = false;
            this.editMaterial.Name = "editMaterial";
            this.editMaterial.Size = new System.Drawing.Size(203, 22);
            this.editMaterial.Text = "Edit...";
            this.editMaterial.Click += new System.EventHandler(this.materialEdit_Click);
            // 
            // copyMaterial
            // 
            this.copyMaterial.Enabled = false;
            this.copyMaterial.Name = "copyMaterial";
            this.copyMaterial.Size = new System.Drawing.Size(203, 22);
            this.copyMaterial.Text = "Copy and Edit...";
            this.copyMaterial.Click += new System.EventHandler(this.copyMaterial_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // tabMaterials
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.toolStrip2);
            this.Controls.Add(this.materialList);
            this.Name = "tabMaterials";
            this.Size = new System.Drawing.Size(319, 497);
            this.toolStrip2.ResumeLayout(false);
            this.toolStrip2.PerformLayout();
            this.materialContext.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public int m_bIgnore;
        public int m_bCaptured;
        public unsafe CCPServices* m_pHost;
        public unsafe CCPInput* m_pInput;
        public System.Drawing.Point m_CapturedLocation;
        public System.Windows.Forms.ListViewItem m_pCapturedItem;
        private System.Windows.Forms.ToolStrip toolStrip2;
        private System.Windows.Forms.ToolStripSplitButton newMaterial;
        private System.Windows.Forms.ToolStripMenuItem simpleMaterial;
        private System.Windows.Forms.ToolStripMenuItem metalMaterial;
        private System.Windows.Forms.ToolStripMenuItem glassMaterial;
        private System.Windows.Forms.ToolStripMenuItem plasticMaterial;
        private System.Windows.Forms.ToolStripMenuItem glazedMaterial;
        private System.Windows.Forms.ToolStripMenuItem texturedMaterial;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem advancedMaterial;
        private System.Windows.Forms.ToolStripButton materialOpen;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripButton saveMaterial;
        private System.Windows.Forms.ToolStripButton materialEdit;
        private System.Windows.Forms.ToolStripButton attachMaterial;
        private System.Windows.Forms.ToolStripButton removeMaterial;
        private System.Windows.Forms.ToolStripButton materialLayers;
        private System.Windows.Forms.ToolStripButton materialMapping;
        public System.Windows.Forms.ListView materialList;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.ContextMenuStrip materialContext;
        private System.Windows.Forms.ToolStripMenuItem showList;
        private System.Windows.Forms.ToolStripMenuItem showIcons;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.ToolStripMenuItem materialSave;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem editMaterial;
        private System.Windows.Forms.ToolStripMenuItem copyMaterial;
        private System.Windows.Forms.ToolStripMenuItem glossyMaterial;
    }
}
