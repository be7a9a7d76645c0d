using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    partial class FormBranchFiltering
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
            this.cboUser = new System.Windows.Forms.ComboBox();
            this.lblUser = new System.Windows.Forms.Label();
            this.grpBranches = new System.Windows.Forms.GroupBox();
            this.dgvBranches = new System.Windows.Forms.DataGridView();
            this.chAccess = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chDefault = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.btnAccept = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.chkToggle = new System.Windows.Forms.CheckBox();
            this.lblDefaultBranch = new System.Windows.Forms.Label();
            this.cboDefaultBranch = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.dgvBranches)).BeginInit();
            this.SuspendLayout();
            this.grpBranches.SuspendLayout();
            // 
            // cboUser
            // 
            this.cboUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboUser.FormattingEnabled = true;
            this.cboUser.Location = new System.Drawing.Point(50, 6);
            this.cboUser.Name = "cboUser";
            this.cboUser.Size = new System.Drawing.Size(258, 21);
            this.cboUser.TabIndex = 0;
            this.cboUser.SelectedIndexChanged += new System.EventHandler(this.cboUser_SelectedIndexChanged);
            // 
            // lblUser
            // 
            this.lblUser.AutoSize = true;
            this.lblUser.Location = new System.Drawing.Point(12, 9);
            this.lblUser.Name = "lblUser";
            this.lblUser.Size = new System.Drawing.Size(32, 13);
            this.lblUser.TabIndex = 1;
            this.lblUser.Text = "User:";
            // 
            // grpBranches
            // 
            this.grpBranches.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpBranches.Controls.Add(this.dgvBranches);
            this.grpBranches.Location = new System.Drawing.Point(15, 33);
            this.grpBranches.Name = "grpBranches";
            this.grpBranches.Size = new System.Drawing.Size(525, 387);
            this.grpBranches.TabIndex = 2;
            this.grpBranches.TabStop = false;
            this.grpBranches.Text = "Branches";
            // 
            // dgvBranches
            // 
            this.dgvBranches.AllowUserToAddRows = false;
            this.dgvBranches.AllowUserToDeleteRows = false;
            this.dgvBranches.AllowUserToResizeRows = false;
            this.dgvBranches.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvBranches.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvBranches.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvBranches.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chAccess,
            this.chDefault});
            this.dgvBranches.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvBranches.Location = new System.Drawing.Point(6, 19);
            this.dgvBranches.MultiSelect = false;
            this.dgvBranches.Name = "dgvBranches";
            this.dgvBranches.RowHeadersVisible = false;
            this.dgvBranches.Size = new System.Drawing.Size(513, 362);
            this.dgvBranches.TabIndex = 0;
            this.dgvBranches.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvBranches_CellContentClick);
            // 
            // chAccess
            // 
            this.chAccess.FalseValue = false;
            this.chAccess.HeaderText = "Access";
            this.chAccess.IndeterminateValue = false;
            this.chAccess.Name = "chAccess";
            this.chAccess.TrueValue = true;
            this.chAccess.Visible = false;
            this.chAccess.Width = 50;
            // 
            // chDefault
            // 
            this.chDefault.FalseValue = false;
            this.chDefault.HeaderText = "Default";
            this.chDefault.IndeterminateValue = false;
            this.chDefault.Name = "chDefault";
            this.chDefault.TrueValue = true;
            this.chDefault.Visible = false;
            this.chDefault.Width = 50;
            // 
            // btnAccept
            // 
            this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAccept.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnAccept.Location = new System.Drawing.Point(384, 426);
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Size = new System.Drawing.Size(75, 23);
            this.btnAccept.TabIndex = 3;
            this.btnAccept.Text = "&Accept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(465, 426);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // chkToggle
            // 
            this.chkToggle.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkToggle.AutoSize = true;
            this.chkToggle.Location = new System.Drawing.Point(15, 430);
            this.chkToggle.Name = "chkToggle";
            this.chkToggle.Size = new System.Drawing.Size(135, 17);
            this.chkToggle.TabIndex = 5;
            this.chkToggle.Text = "Access to All Branches";
            this.chkToggle.UseVisualStyleBackColor = true;
            this.chkToggle.CheckedChanged += new System.EventHandler(this.chkToggle_CheckedChanged);
            // 
            // lblDefaultBranch
            // 
            this.lblDefaultBranch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblDefaultBranch.AutoSize = true;
            this.lblDefaultBranch.Location = new System.Drawing.Point(319, 9);
            this.lblDefaultBranch.Name = "lblDefaultBranch";
            this.lblDefaultBranch.Size = new System.Drawing.Size(81, 13);
            this.lblDefaultBranch.TabIndex = 6;
            this.lblDefaultBranch.Text = "Default Branch:";
            // 
            // cboDefaultBranch
            // 
            this.cboDefaultBranch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cboDefaultBranch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDefaultBranch.FormattingEnabled = true;
            this.cboDefaultBranch.Location = new System.Drawing.Point(406, 6);
            this.cboDefaultBranch.Name = "cboDefaultBranch";
            this.cboDefaultBranch.Size = new System.Drawing.Size(134, 21);
            this.cboDefaultBranch.TabIndex = 7;
            this.cboDefaultBranch.SelectedIndexChanged += new System.EventHandler(this.cboDefaultBranch_SelectedIndexChanged);
            // 
            // FormBranchFiltering
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(552, 455);
            this.Controls.Add(this.cboDefaultBranch);
            this.Controls.Add(this.lblDefaultBranch);
            this.Controls.Add(this.chkToggle);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnAccept);
            this.Controls.Add(this.grpBranches);
            this.Controls.Add(this.lblUser);
            this.Controls.Add(this.cboUser);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(560, 489);
            this.Name = "FormBranchFiltering";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Branch Filtering";
            this.Load += new System.EventHandler(this.FormBranchFiltering_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgvBranches)).EndInit();
            this.grpBranches.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox cboUser;
        private System.Windows.Forms.Label lblUser;
        private System.Windows.Forms.GroupBox grpBranches;
        private System.Windows.Forms.DataGridView dgvBranches;
        private System.Windows.Forms.Button btnAccept;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.CheckBox chkToggle;
        private System.Windows.Forms.Label lblDefaultBranch;
        private System.Windows.Forms.ComboBox cboDefaultBranch;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chAccess;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chDefault;
    }
}
