/*
 * Gives the form one ElementHost, left empty here for the constructor to fill with the WPF setup
 * view, and routes FormClosing to a handler that may cancel the close.
 */
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmSizeRecAwardSetupShell : Form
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSizeRecAwardSetupShell));
            this.WPFhost = new System.Windows.Forms.Integration.ElementHost();
            this.SuspendLayout();
            // 
            // WPFhost
            // 
            resources.ApplyResources(this.WPFhost, "WPFhost");
            this.WPFhost.Name = "WPFhost";
            this.WPFhost.Child = null;
            // 
            // frmSizeRecAwardSetupShell
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.WPFhost);
            this.Name = "frmSizeRecAwardSetupShell";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormClosingDisplay);
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Integration.ElementHost WPFhost;
        private WPFSizeRecAwardSetupView display;
    }
}
