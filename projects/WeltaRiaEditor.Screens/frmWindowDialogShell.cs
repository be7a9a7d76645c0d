/*
 * Sets up a dialog with no control box, icon, taskbar entry or size grip, holding one ElementHost
 * that the constructor fills with the WPF dialog view.
 */
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmWindowDialogShell : Form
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowDialogShell));
            this.WPFHost = new System.Windows.Forms.Integration.ElementHost();
            this.SuspendLayout();
            // 
            // WPFHost
            // 
            resources.ApplyResources(this.WPFHost, "WPFHost");
            this.WPFHost.Name = "WPFHost";
            this.WPFHost.Child = null;
            // 
            // frmWindowDialogShell
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ControlBox = false;
            this.Controls.Add(this.WPFHost);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindowDialogShell";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Integration.ElementHost WPFHost;
    }
}
