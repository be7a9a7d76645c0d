namespace ZALDETIA.SchedulerNET
{
    partial class BackOrderReasonControl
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cboReason = new System.Windows.Forms.ComboBox();
            this.lblReason = new System.Windows.Forms.Label();
            this.lblComment = new System.Windows.Forms.Label();
            this.txtComment = new System.Windows.Forms.TextBox();
            this.btnExploreReasons = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // cboReason
            // 
            this.cboReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboReason.FormattingEnabled = true;
            this.cboReason.Location = new System.Drawing.Point(64, 4);
            this.cboReason.Name = "cboReason";
            this.cboReason.Size = new System.Drawing.Size(233, 21);
            this.cboReason.TabIndex = 1;
            this.cboReason.SelectedIndexChanged += new System.EventHandler(this.cboReason_SelectedIndexChanged);
            // 
            // lblReason
            // 
            this.lblReason.AutoSize = true;
            this.lblReason.Location = new System.Drawing.Point(4, 8);
            this.lblReason.Name = "lblReason";
            this.lblReason.Size = new System.Drawing.Size(47, 13);
            this.lblReason.TabIndex = 0;
            this.lblReason.Text = "Reason:";
            // 
            // lblComment
            // 
            this.lblComment.AutoSize = true;
            this.lblComment.Location = new System.Drawing.Point(4, 32);
            this.lblComment.Name = "lblComment";
            this.lblComment.Size = new System.Drawing.Size(54, 13);
            this.lblComment.TabIndex = 3;
            this.lblComment.Text = "Comment:";
            // 
            // txtComment
            // 
            this.txtComment.Location = new System.Drawing.Point(64, 28);
            this.txtComment.Multiline = true;
            this.txtComment.Name = "txtComment";
            this.txtComment.Size = new System.Drawing.Size(264, 62);
            this.txtComment.TabIndex = 4;
            // 
            // btnExploreReasons
            // 
            this.btnExploreReasons.BackgroundImage = global::ZALDETIA.SchedulerNET.Properties.Resources.XPSearchUI;
            this.btnExploreReasons.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnExploreReasons.Location = new System.Drawing.Point(303, 4);
            this.btnExploreReasons.Name = "btnExploreReasons";
            this.btnExploreReasons.Size = new System.Drawing.Size(24, 21);
            this.btnExploreReasons.TabIndex = 2;
            this.btnExploreReasons.UseVisualStyleBackColor = true;
            this.btnExploreReasons.Click += new System.EventHandler(this.btnExploreReasons_Click);
            // 
            // BackOrderReasonControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnExploreReasons);
            this.Controls.Add(this.txtComment);
            this.Controls.Add(this.lblComment);
            this.Controls.Add(this.lblReason);
            this.Controls.Add(this.cboReason);
            this.Name = "BackOrderReasonControl";
            this.Size = new System.Drawing.Size(330, 92);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox cboReason;
        private System.Windows.Forms.Label lblReason;
        private System.Windows.Forms.Label lblComment;
        private System.Windows.Forms.TextBox txtComment;
        private System.Windows.Forms.Button btnExploreReasons;

    }
}
