using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ObbeLor
{
    partial class frmWindowDialogShell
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
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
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

        #endregion

        private System.Windows.Forms.Integration.ElementHost WPFHost;


    }
}
