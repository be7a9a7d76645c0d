using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TorraTo.Modules.ClientShipping
{
    /// <summary>
    /// ClientShipping
    /// </summary>
    public partial class ClientShipping
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            label3 = new System.Windows.Forms.Label();
            ckbDeliveryZoneX = new System.Windows.Forms.CheckBox();
            pnDeliveryZone = new System.Windows.Forms.Panel();
            pnDeliveryZone.SuspendLayout();
            this.SuspendLayout();
            // 
            // label3
            // 
            label3.Location = new System.Drawing.Point(14, 13);
            label3.Name = "label3";
            label3.Size = new System.Drawing.Size(123, 31);
            label3.TabIndex = 11;
            label3.Text = "Drop Ship Delivery Zones:";
            // 
            // ckbDeliveryZoneX
            // 
            ckbDeliveryZoneX.AutoSize = true;
            ckbDeliveryZoneX.Location = new System.Drawing.Point(148, 13);
            ckbDeliveryZoneX.Name = "ckbDeliveryZoneX";
            ckbDeliveryZoneX.Size = new System.Drawing.Size(35, 17);
            ckbDeliveryZoneX.TabIndex = 12;
            ckbDeliveryZoneX.Text = "M";
            ckbDeliveryZoneX.UseVisualStyleBackColor = true;
            ckbDeliveryZoneX.Visible = false;
            // 
            // pnDeliveryZone
            // 
            pnDeliveryZone.AutoScroll = true;
            pnDeliveryZone.Controls.Add(ckbDeliveryZoneX);
            pnDeliveryZone.Controls.Add(label3);
            pnDeliveryZone.Dock = System.Windows.Forms.DockStyle.Fill;
            pnDeliveryZone.Location = new System.Drawing.Point(0, 0);
            pnDeliveryZone.Name = "pnDeliveryZone";
            pnDeliveryZone.Size = new System.Drawing.Size(496, 458);
            pnDeliveryZone.TabIndex = 14;
            // 
            // ClientShipping
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(pnDeliveryZone);
            this.Name = "ClientShipping";
            this.Size = new System.Drawing.Size(496, 458);
            pnDeliveryZone.ResumeLayout(false);
            pnDeliveryZone.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox ckbDeliveryZoneX;
        private System.Windows.Forms.Panel pnDeliveryZone;
    }
}
