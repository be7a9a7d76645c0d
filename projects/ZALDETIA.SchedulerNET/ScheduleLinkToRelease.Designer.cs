using System.Resources;

namespace ZALDETIA.SchedulerNET
{
    partial class ScheduleLinkToRelease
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
            ResourceManager resources = new System.Resources.ResourceManager(typeof(ScheduleLinkToRelease));
            this.listViewDetails = new System.Windows.Forms.ListView();
            this.chSource = new System.Windows.Forms.ColumnHeader();
            this.chDestination = new System.Windows.Forms.ColumnHeader();
            this.chTypeSource = new System.Windows.Forms.ColumnHeader();
            this.chVice = new System.Windows.Forms.ColumnHeader();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblNameDestination = new System.Windows.Forms.Label();
            this.lblNameSource = new System.Windows.Forms.Label();
            this.chxVice = new System.Windows.Forms.CheckBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cbxNameDestination = new System.Windows.Forms.ComboBox();
            this.cbxNameSource = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblDestination = new System.Windows.Forms.Label();
            this.lblSource = new System.Windows.Forms.Label();
            this.cbxDestination = new System.Windows.Forms.ComboBox();
            this.cbxSource = new System.Windows.Forms.ComboBox();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.chTypeDestination = new System.Windows.Forms.ColumnHeader();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // listViewDetails
            // 
            this.listViewDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listViewDetails.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chSource,
            this.chDestination,
            this.chTypeSource,
            this.chTypeDestination,
            this.chVice});
            this.listViewDetails.FullRowSelect = true;
            this.listViewDetails.Location = new System.Drawing.Point(7, 182);
            this.listViewDetails.MultiSelect = false;
            this.listViewDetails.Name = "listViewDetails";
            this.listViewDetails.Size = new System.Drawing.Size(553, 232);
            this.listViewDetails.TabIndex = 0;
            this.listViewDetails.View = System.Windows.Forms.View.Details;
            // 
            // chSource
            // 
            this.chSource.Text = "Source";
            this.chSource.Width = 120;
            // 
            // chDestination
            // 
            this.chDestination.Text = "Destination";
            this.chDestination.Width = 120;
            // 
            // chTypeSource
            // 
            this.chTypeSource.Text = "Type Source";
            this.chTypeSource.Width = 100;
            // 
            // chVice
            // 
            this.chVice.Text = "Vice";
            this.chVice.Width = 80;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lblNameDestination);
            this.groupBox1.Controls.Add(this.lblNameSource);
            this.groupBox1.Controls.Add(this.chxVice);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.cbxNameDestination);
            this.groupBox1.Controls.Add(this.cbxNameSource);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.lblDestination);
            this.groupBox1.Controls.Add(this.lblSource);
            this.groupBox1.Controls.Add(this.cbxDestination);
            this.groupBox1.Controls.Add(this.cbxSource);
            this.groupBox1.Location = new System.Drawing.Point(8, 5);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(544, 136);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            // 
            // lblNameDestination
            // 
            this.lblNameDestination.AutoSize = true;
            this.lblNameDestination.Location = new System.Drawing.Point(296, 74);
            this.lblNameDestination.Name = "lblNameDestination";
            this.lblNameDestination.Size = new System.Drawing.Size(34, 13);
            this.lblNameDestination.TabIndex = 11;
            this.lblNameDestination.Text = "Name";
            // 
            // lblNameSource
            // 
            this.lblNameSource.AutoSize = true;
            this.lblNameSource.Location = new System.Drawing.Point(16, 78);
            this.lblNameSource.Name = "lblNameSource";
            this.lblNameSource.Size = new System.Drawing.Size(34, 13);
            this.lblNameSource.TabIndex = 10;
            this.lblNameSource.Text = "Name";
            // 
            // chxVice
            // 
            this.chxVice.Location = new System.Drawing.Point(64, 103);
            this.chxVice.Name = "chxVice";
            this.chxVice.Size = new System.Drawing.Size(168, 24);
            this.chxVice.TabIndex = 9;
            this.chxVice.Text = "Vice Versa Relationship";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(295, 46);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(29, 13);
            this.label3.TabIndex = 8;
            this.label3.Text = "Type";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(16, 46);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(29, 13);
            this.label2.TabIndex = 7;
            this.label2.Text = "Type";
            // 
            // cbxNameDestination
            // 
            this.cbxNameDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxNameDestination.Location = new System.Drawing.Point(350, 66);
            this.cbxNameDestination.Name = "cbxNameDestination";
            this.cbxNameDestination.Size = new System.Drawing.Size(171, 21);
            this.cbxNameDestination.TabIndex = 6;
            // 
            // cbxNameSource
            // 
            this.cbxNameSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxNameSource.Location = new System.Drawing.Point(65, 74);
            this.cbxNameSource.Name = "cbxNameSource";
            this.cbxNameSource.Size = new System.Drawing.Size(171, 21);
            this.cbxNameSource.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(248, 42);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(32, 23);
            this.label1.TabIndex = 4;
            this.label1.Text = "->";
            // 
            // lblDestination
            // 
            this.lblDestination.AutoSize = true;
            this.lblDestination.Location = new System.Drawing.Point(294, 22);
            this.lblDestination.Name = "lblDestination";
            this.lblDestination.Size = new System.Drawing.Size(61, 13);
            this.lblDestination.TabIndex = 3;
            this.lblDestination.Text = "Destination";
            this.lblDestination.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSource
            // 
            this.lblSource.AutoSize = true;
            this.lblSource.Location = new System.Drawing.Point(16, 20);
            this.lblSource.Name = "lblSource";
            this.lblSource.Size = new System.Drawing.Size(40, 13);
            this.lblSource.TabIndex = 2;
            this.lblSource.Text = "Source";
            this.lblSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbxDestination
            // 
            this.cbxDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxDestination.Location = new System.Drawing.Point(350, 42);
            this.cbxDestination.Name = "cbxDestination";
            this.cbxDestination.Size = new System.Drawing.Size(171, 21);
            this.cbxDestination.TabIndex = 1;
            this.cbxDestination.SelectedIndexChanged += new System.EventHandler(this.cbxDestination_SelectedIndexChanged);
            // 
            // cbxSource
            // 
            this.cbxSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxSource.Location = new System.Drawing.Point(65, 43);
            this.cbxSource.Name = "cbxSource";
            this.cbxSource.Size = new System.Drawing.Size(171, 21);
            this.cbxSource.TabIndex = 0;
            this.cbxSource.SelectedIndexChanged += new System.EventHandler(this.cbxSource_SelectedIndexChanged);
            // 
            // btnAdd
            // 
            this.btnAdd.Image = ((System.Drawing.Image)(resources.GetObject("btnAdd.Image")));
            this.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAdd.Location = new System.Drawing.Point(175, 152);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(100, 23);
            this.btnAdd.TabIndex = 2;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Image = ((System.Drawing.Image)(resources.GetObject("btnRemove.Image")));
            this.btnRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnRemove.Location = new System.Drawing.Point(285, 152);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(100, 23);
            this.btnRemove.TabIndex = 3;
            this.btnRemove.Text = "Remove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // chTypeDestination
            // 
            this.chTypeDestination.Text = "Type Destination";
            this.chTypeDestination.Width = 100;
            // 
            // ScheduleLinkToRelease
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.btnRemove,
            this.btnAdd,
            this.groupBox1,
            this.listViewDetails});
            this.Name = "ScheduleLinkToRelease";
            this.Size = new System.Drawing.Size(572, 432);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ColumnHeader chSource;
        private System.Windows.Forms.ColumnHeader chDestination;
        private System.Windows.Forms.ColumnHeader chVice;
        private System.Windows.Forms.ComboBox cbxSource;
        private System.Windows.Forms.ComboBox cbxDestination;
        private System.Windows.Forms.Label lblSource;
        private System.Windows.Forms.Label lblDestination;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cbxNameSource;
        private System.Windows.Forms.ComboBox cbxNameDestination;
        private System.Windows.Forms.Label lblNameSource;
        private System.Windows.Forms.Label lblNameDestination;
        private System.Windows.Forms.CheckBox chxVice;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnRemove;

        #region Class Members
        private System.Windows.Forms.ListView listViewDetails;

        private BaseDataAccess mIDataAccess;
        private ZALDETIA.User.clsUser mclsUser;
        private int mScheduleID;
        private System.Collections.Generic.List<LinkToReport> mLinkToReportLists;

        #endregion

        #region Properties

        public System.Collections.Generic.List<LinkToReport> LinkToReportLists
        {
            get
            {
                mLinkToReportLists = new System.Collections.Generic.List<LinkToReport>();
                for (int i = 0; i < listViewDetails.Items.Count; i++)
                {
                    LinkToReport mLinkToReport = (LinkToReport)(listViewDetails.Items[i].Tag);
                    mLinkToReportLists.Add(mLinkToReport);
                }
                return mLinkToReportLists;

            }
        }


        #endregion

    }
}
