using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    partial class FormForecasting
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormForecasting));
            this.ctrlForecasting1 = new ZALDETIA.ItemMasterControl.CtrlForecasting();
            this.SuspendLayout();
            // 
            // ctrlForecasting1
            // 
            this.ctrlForecasting1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctrlForecasting1.Location = new System.Drawing.Point(0, 0);
            this.ctrlForecasting1.Name = "ctrlForecasting1";
            this.ctrlForecasting1.Size = new System.Drawing.Size(866, 644);
            this.ctrlForecasting1.TabIndex = 0;
            // 
            // FormForecasting
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(866, 644);
            this.Controls.Add(this.ctrlForecasting1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormForecasting";
            this.Text = "Inventory Forecasting";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormForecasting_FormClosing);
            this.ResumeLayout(false);

        }

        #endregion

        private CtrlForecasting ctrlForecasting1;
    }
}
