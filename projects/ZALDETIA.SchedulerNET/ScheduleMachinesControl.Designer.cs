using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    partial class ScheduleMachinesControl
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
            this.buttonChangeView = new System.Windows.Forms.Button();
            this.dgvMain = new System.Windows.Forms.DataGridView();
            this.dgcolChecked = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.dgcolReleaseDefault = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.dgcolMachineName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgcolView = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonChangeView
            // 
            this.buttonChangeView.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonChangeView.Location = new System.Drawing.Point(236, 168);
            this.buttonChangeView.Name = "buttonChangeView";
            this.buttonChangeView.Size = new System.Drawing.Size(88, 23);
            this.buttonChangeView.TabIndex = 1;
            this.buttonChangeView.Text = "&Choose View...";
            this.buttonChangeView.Click += new System.EventHandler(this.buttonChangeView_Click);
            // 
            // dgvMain
            // 
            this.dgvMain.AllowUserToAddRows = false;
            this.dgvMain.AllowUserToDeleteRows = false;
            this.dgvMain.AllowUserToResizeRows = false;
            this.dgvMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvMain.BackgroundColor = System.Drawing.Color.White;
            this.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMain.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dgcolChecked,
            this.dgcolReleaseDefault,
            this.dgcolMachineName,
            this.dgcolView});
            this.dgvMain.Location = new System.Drawing.Point(0, 0);
            this.dgvMain.Name = "dgvMain";
            this.dgvMain.RowHeadersVisible = false;
            this.dgvMain.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvMain.Size = new System.Drawing.Size(332, 160);
            this.dgvMain.TabIndex = 0;
            this.dgvMain.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMain_CellClick);
            this.dgvMain.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMain_CellContentClick);
            // 
            // dgcolChecked
            // 
            this.dgcolChecked.HeaderText = "";
            this.dgcolChecked.Name = "dgcolChecked";
            this.dgcolChecked.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.dgcolChecked.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.dgcolChecked.Width = 35;
            // 
            // dgcolReleaseDefault
            // 
            this.dgcolReleaseDefault.HeaderText = "Release Default";
            this.dgcolReleaseDefault.Name = "dgcolReleaseDefault";
            this.dgcolReleaseDefault.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;            
            // 
            // dgcolMachineName
            // 
            this.dgcolMachineName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgcolMachineName.HeaderText = "Machine Name";
            this.dgcolMachineName.Name = "dgcolMachineName";
            this.dgcolMachineName.ReadOnly = true;
            // 
            // dgcolView
            // 
            this.dgcolView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgcolView.HeaderText = "View";
            this.dgcolView.Name = "dgcolView";
            this.dgcolView.ReadOnly = true;
            // 
            // ScheduleMachinesControl
            // 
            this.Controls.Add(this.dgvMain);
            this.Controls.Add(this.buttonChangeView);
            this.Name = "ScheduleMachinesControl";
            this.Size = new System.Drawing.Size(332, 200);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button buttonChangeView;

        #region Members

        private System.Windows.Forms.DataGridView dgvMain;
    private DataGridViewCheckBoxColumn dgcolChecked;
        private DataGridViewCheckBoxColumn dgcolReleaseDefault;
        private DataGridViewTextBoxColumn dgcolMachineName;
    private DataGridViewTextBoxColumn dgcolView;

        #endregion       
    }
}
