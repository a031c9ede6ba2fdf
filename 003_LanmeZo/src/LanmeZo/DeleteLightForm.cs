/*
 * Modal choice dialog that reports one of three outcomes through DialogResult and then closes
 * itself: OK when the user picks Remove (strip lighting information from the objects), Yes for
 * Delete (remove the objects from the model), and Cancel for neither. The caller reads
 * DialogResult after the form closes, so it must tell OK apart from Yes to know which action was
 * chosen.
 */
namespace LanmeZo
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class DeleteLightForm : Form
    {
        private Label label1;
        private Label label2;
        private Button Remove;
        private Button Delete;
        private Button Cancel;

        public DeleteLightForm()
        {
            this.InitializeComponent();
        }

        private void Remove_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            base.Close();
        }

        private void Delete_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Yes;
            base.Close();
        }

        private void Cancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            base.Close();
        }

        /// <summary>
        /// Keeps the caller's native dialog pointer in m_pSunDlg for this form and returns 1 in
        /// every case.
        /// </summary>
        public unsafe int Init(CSunDlg* pSunDlg)
        {
            this.m_pSunDlg = pSunDlg;
            return 1;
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

        private void InitializeComponent()
        {
            this.label1 = new Label();
            this.label2 = new Label();
            this.Remove = new Button();
            this.Delete = new Button();
            this.Cancel = new Button();
            base.SuspendLayout();
            this.label1.AutoSize = true;
            this.label1.Location = new Point(12, 9);
            this.label1.Name = "label1";
            this.label1.Size = new Size(0x133, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Choose Remove to remove lighting information from the objects.";
            this.label2.AutoSize = true;
            this.label2.Location = new Point(12, 0x23);
            this.label2.Name = "label2";
            this.label2.Size = new Size(0xfb, 13);
            this.label2.TabIndex = 0;
            this.label2.Text = "Choose Delete to delete the objects from the model.";
            this.Remove.Location = new Point(0x81, 0x75);
            this.Remove.Name = "Remove";
            this.Remove.Size = new Size(0x62, 0x17);
            this.Remove.TabIndex = 1;
            this.Remove.Text = "Remove";
            this.Remove.UseVisualStyleBackColor = true;
            this.Remove.Click += new EventHandler(this.Remove_Click);
            this.Delete.Location = new Point(0xe9, 0x75);
            this.Delete.Name = "Delete";
            this.Delete.Size = new Size(0x62, 0x17);
            this.Delete.TabIndex = 1;
            this.Delete.Text = "Delete";
            this.Delete.UseVisualStyleBackColor = true;
            this.Delete.Click += new EventHandler(this.Delete_Click);
            this.Cancel.Location = new Point(0x151, 0x75);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new Size(0x58, 0x17);
            this.Cancel.TabIndex = 1;
            this.Cancel.Text = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            this.Cancel.Click += new EventHandler(this.Cancel_Click);
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(0x1b5, 0x98);
            base.Controls.Add(this.Cancel);
            base.Controls.Add(this.Delete);
            base.Controls.Add(this.Remove);
            base.Controls.Add(this.label2);
            base.Controls.Add(this.label1);
            base.Name = "DeleteLightForm";
            this.Text = "Remove Light";
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private unsafe CSunDlg* m_pSunDlg;
        private IContainer components;
    }
}
