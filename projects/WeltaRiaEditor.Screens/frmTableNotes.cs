/*
 * Builds the notes dialog: a text box that starts read-only with a Ctrl+A handler, and four
 * buttons in a flow panel, where Edit and Save share one click handler and Close and Cancel share
 * another.
 */
using System;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmTableNotes : Form
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmTableNotes));
            this.txtTableNotes = new System.Windows.Forms.TextBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.flowLayoutPanelBottomButtons = new System.Windows.Forms.FlowLayoutPanel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.flowLayoutPanelBottomButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtTableNotes
            // 
            resources.ApplyResources(this.txtTableNotes, "txtTableNotes");
            this.txtTableNotes.Name = "txtTableNotes";
            this.txtTableNotes.ReadOnly = true;
            this.txtTableNotes.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtTableNotes_KeyDown);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnCancelClose_Click);
            // 
            // btnEdit
            // 
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEditSave_Click);
            // 
            // flowLayoutPanelBottomButtons
            // 
            resources.ApplyResources(this.flowLayoutPanelBottomButtons, "flowLayoutPanelBottomButtons");
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnClose);
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnEdit);
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnCancel);
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnSave);
            this.flowLayoutPanelBottomButtons.Name = "flowLayoutPanelBottomButtons";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancelClose_Click);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnEditSave_Click);
            // 
            // frmTableNotes
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.Controls.Add(this.txtTableNotes);
            this.Controls.Add(this.flowLayoutPanelBottomButtons);
            this.Name = "frmTableNotes";
            this.flowLayoutPanelBottomButtons.ResumeLayout(false);
            this.flowLayoutPanelBottomButtons.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private TextBox txtTableNotes;
        private Button btnClose;
        private Button btnEdit;
        private FlowLayoutPanel flowLayoutPanelBottomButtons;
        private Button btnCancel;
        private Button btnSave;
    }
}
