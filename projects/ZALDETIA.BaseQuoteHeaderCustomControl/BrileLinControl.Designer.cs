namespace ZALDETIA.BaseQuoteHeaderCustomControl
{
    partial class BrileLinControl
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
            this.pnlJobSiteDelivery = new System.Windows.Forms.Panel();
            this.cboJobSiteDelivery = new System.Windows.Forms.ComboBox();
            this.lblJobSiteDelivery = new System.Windows.Forms.Label();
            this.pnlCustomerCare = new System.Windows.Forms.Panel();
            this.cboCustomerCare = new System.Windows.Forms.ComboBox();
            this.lblCustomerCare = new System.Windows.Forms.Label();
            this.pnlPackaging = new System.Windows.Forms.Panel();
            this.cboPackaging = new System.Windows.Forms.ComboBox();
            this.lblPackaging = new System.Windows.Forms.Label();
            this.pnlTakenBy = new System.Windows.Forms.Panel();
            this.cboTakenBy = new System.Windows.Forms.ComboBox();
            this.lblTakenBy = new System.Windows.Forms.Label();
            this.pnlOrderedBy = new System.Windows.Forms.Panel();
            this.txtOrderedBy = new System.Windows.Forms.TextBox();
            this.lblOrderedBy = new System.Windows.Forms.Label();
            this.pnlERPNumber = new System.Windows.Forms.Panel();
            this.txtERPNumber = new System.Windows.Forms.TextBox();
            this.lblERPNumber = new System.Windows.Forms.Label();
            this.pnlServiceTeam = new System.Windows.Forms.Panel();
            this.tbServiceTeam = new System.Windows.Forms.TextBox();
            this.lblServiceTeam = new System.Windows.Forms.Label();
            this.pnlConfirmedDeliveryDate = new System.Windows.Forms.Panel();
            this.tbConfirmedDeliveryDate = new System.Windows.Forms.TextBox();
            this.lblConfirmedDeliveryDate = new System.Windows.Forms.Label();
            this.pnlEstimatedDeliveryDate = new System.Windows.Forms.Panel();
            this.tbEstimatedDeliveryDateRange = new System.Windows.Forms.TextBox();
            this.lblEstimatedDeliveryDate = new System.Windows.Forms.Label();
            this.pnlEstimatedShipDate = new System.Windows.Forms.Panel();
            this.dtSmtShipDate = new ZALDETIA.Controls.ZALDETIACalendarControl.DatePicker();
            this.lblEstimatedShipDate = new System.Windows.Forms.Label();
            this.pnlDeliveryZone = new System.Windows.Forms.Panel();
            this.txtDeliveryZone = new System.Windows.Forms.TextBox();
            this.lblDeliveryZone = new System.Windows.Forms.Label();
            this.pnlLockout = new System.Windows.Forms.Panel();
            this.cbxLockOut = new System.Windows.Forms.ComboBox();
            this.lblLockOut = new System.Windows.Forms.Label();
            this.chkHiddenSuperService = new System.Windows.Forms.CheckBox();
            this.pnlJobSiteDelivery.SuspendLayout();
            this.pnlCustomerCare.SuspendLayout();
            this.pnlPackaging.SuspendLayout();
            this.pnlTakenBy.SuspendLayout();
            this.pnlOrderedBy.SuspendLayout();
            this.pnlERPNumber.SuspendLayout();
            this.pnlServiceTeam.SuspendLayout();
            this.pnlConfirmedDeliveryDate.SuspendLayout();
            this.pnlEstimatedDeliveryDate.SuspendLayout();
            this.pnlEstimatedShipDate.SuspendLayout();
            this.pnlDeliveryZone.SuspendLayout();
            this.pnlLockout.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlJobSiteDelivery
            // 
            this.pnlJobSiteDelivery.AutoSize = true;
            this.pnlJobSiteDelivery.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlJobSiteDelivery.Controls.Add(this.cboJobSiteDelivery);
            this.pnlJobSiteDelivery.Controls.Add(this.lblJobSiteDelivery);
            this.pnlJobSiteDelivery.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlJobSiteDelivery.Location = new System.Drawing.Point(0, 0);
            this.pnlJobSiteDelivery.Name = "pnlJobSiteDelivery";
            this.pnlJobSiteDelivery.Size = new System.Drawing.Size(344, 27);
            this.pnlJobSiteDelivery.TabIndex = 2;
            // 
            // cboJobSiteDelivery
            // 
            this.cboJobSiteDelivery.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboJobSiteDelivery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboJobSiteDelivery.FormattingEnabled = true;
            this.cboJobSiteDelivery.Location = new System.Drawing.Point(128, 3);
            this.cboJobSiteDelivery.Name = "cboJobSiteDelivery";
            this.cboJobSiteDelivery.Size = new System.Drawing.Size(208, 21);
            this.cboJobSiteDelivery.TabIndex = 3;
            // 
            // lblJobSiteDelivery
            // 
            this.lblJobSiteDelivery.AutoSize = true;
            this.lblJobSiteDelivery.Location = new System.Drawing.Point(8, 6);
            this.lblJobSiteDelivery.Name = "lblJobSiteDelivery";
            this.lblJobSiteDelivery.Size = new System.Drawing.Size(89, 13);
            this.lblJobSiteDelivery.TabIndex = 2;
            this.lblJobSiteDelivery.Text = "Job Site Delivery:";
            this.lblJobSiteDelivery.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlCustomerCare
            // 
            this.pnlCustomerCare.AutoSize = true;
            this.pnlCustomerCare.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlCustomerCare.Controls.Add(this.cboCustomerCare);
            this.pnlCustomerCare.Controls.Add(this.lblCustomerCare);
            this.pnlCustomerCare.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlCustomerCare.Location = new System.Drawing.Point(0, 27);
            this.pnlCustomerCare.Name = "pnlCustomerCare";
            this.pnlCustomerCare.Size = new System.Drawing.Size(344, 27);
            this.pnlCustomerCare.TabIndex = 3;
            // 
            // cboCustomerCare
            // 
            this.cboCustomerCare.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboCustomerCare.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCustomerCare.FormattingEnabled = true;
            this.cboCustomerCare.Location = new System.Drawing.Point(128, 3);
            this.cboCustomerCare.Name = "cboCustomerCare";
            this.cboCustomerCare.Size = new System.Drawing.Size(208, 21);
            this.cboCustomerCare.TabIndex = 1;
            // 
            // lblCustomerCare
            // 
            this.lblCustomerCare.AutoSize = true;
            this.lblCustomerCare.Location = new System.Drawing.Point(8, 6);
            this.lblCustomerCare.Name = "lblCustomerCare";
            this.lblCustomerCare.Size = new System.Drawing.Size(79, 13);
            this.lblCustomerCare.TabIndex = 0;
            this.lblCustomerCare.Text = "Customer Care:";
            this.lblCustomerCare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlPackaging
            // 
            this.pnlPackaging.AutoSize = true;
            this.pnlPackaging.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlPackaging.Controls.Add(this.cboPackaging);
            this.pnlPackaging.Controls.Add(this.lblPackaging);
            this.pnlPackaging.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlPackaging.Location = new System.Drawing.Point(0, 54);
            this.pnlPackaging.Name = "pnlPackaging";
            this.pnlPackaging.Size = new System.Drawing.Size(344, 27);
            this.pnlPackaging.TabIndex = 4;
            // 
            // cboPackaging
            // 
            this.cboPackaging.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboPackaging.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboPackaging.FormattingEnabled = true;
            this.cboPackaging.Location = new System.Drawing.Point(128, 3);
            this.cboPackaging.Name = "cboPackaging";
            this.cboPackaging.Size = new System.Drawing.Size(208, 21);
            this.cboPackaging.TabIndex = 1;
            // 
            // lblPackaging
            // 
            this.lblPackaging.AutoSize = true;
            this.lblPackaging.Location = new System.Drawing.Point(8, 6);
            this.lblPackaging.Name = "lblPackaging";
            this.lblPackaging.Size = new System.Drawing.Size(61, 13);
            this.lblPackaging.TabIndex = 0;
            this.lblPackaging.Text = "Packaging:";
            this.lblPackaging.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlTakenBy
            // 
            this.pnlTakenBy.AutoSize = true;
            this.pnlTakenBy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlTakenBy.Controls.Add(this.cboTakenBy);
            this.pnlTakenBy.Controls.Add(this.lblTakenBy);
            this.pnlTakenBy.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTakenBy.Location = new System.Drawing.Point(0, 81);
            this.pnlTakenBy.Name = "pnlTakenBy";
            this.pnlTakenBy.Size = new System.Drawing.Size(344, 27);
            this.pnlTakenBy.TabIndex = 5;
            // 
            // cboTakenBy
            // 
            this.cboTakenBy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboTakenBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTakenBy.FormattingEnabled = true;
            this.cboTakenBy.Location = new System.Drawing.Point(128, 3);
            this.cboTakenBy.Name = "cboTakenBy";
            this.cboTakenBy.Size = new System.Drawing.Size(208, 21);
            this.cboTakenBy.TabIndex = 1;
            // 
            // lblTakenBy
            // 
            this.lblTakenBy.AutoSize = true;
            this.lblTakenBy.Location = new System.Drawing.Point(8, 6);
            this.lblTakenBy.Name = "lblTakenBy";
            this.lblTakenBy.Size = new System.Drawing.Size(56, 13);
            this.lblTakenBy.TabIndex = 0;
            this.lblTakenBy.Text = "Taken By:";
            this.lblTakenBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlOrderedBy
            // 
            this.pnlOrderedBy.AutoSize = true;
            this.pnlOrderedBy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlOrderedBy.Controls.Add(this.txtOrderedBy);
            this.pnlOrderedBy.Controls.Add(this.lblOrderedBy);
            this.pnlOrderedBy.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlOrderedBy.Location = new System.Drawing.Point(0, 108);
            this.pnlOrderedBy.Name = "pnlOrderedBy";
            this.pnlOrderedBy.Size = new System.Drawing.Size(344, 26);
            this.pnlOrderedBy.TabIndex = 6;
            // 
            // txtOrderedBy
            // 
            this.txtOrderedBy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtOrderedBy.Location = new System.Drawing.Point(128, 3);
            this.txtOrderedBy.Name = "txtOrderedBy";
            this.txtOrderedBy.Size = new System.Drawing.Size(208, 20);
            this.txtOrderedBy.TabIndex = 1;
            // 
            // lblOrderedBy
            // 
            this.lblOrderedBy.AutoSize = true;
            this.lblOrderedBy.Location = new System.Drawing.Point(8, 6);
            this.lblOrderedBy.Name = "lblOrderedBy";
            this.lblOrderedBy.Size = new System.Drawing.Size(63, 13);
            this.lblOrderedBy.TabIndex = 0;
            this.lblOrderedBy.Text = "Ordered By:";
            this.lblOrderedBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlERPNumber
            // 
            this.pnlERPNumber.AutoSize = true;
            this.pnlERPNumber.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlERPNumber.Controls.Add(this.txtERPNumber);
            this.pnlERPNumber.Controls.Add(this.lblERPNumber);
            this.pnlERPNumber.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlERPNumber.Location = new System.Drawing.Point(0, 134);
            this.pnlERPNumber.Name = "pnlERPNumber";
            this.pnlERPNumber.Size = new System.Drawing.Size(344, 26);
            this.pnlERPNumber.TabIndex = 7;
            // 
            // txtERPNumber
            // 
            this.txtERPNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtERPNumber.Enabled = false;
            this.txtERPNumber.Location = new System.Drawing.Point(128, 3);
            this.txtERPNumber.Name = "txtERPNumber";
            this.txtERPNumber.Size = new System.Drawing.Size(208, 20);
            this.txtERPNumber.TabIndex = 1;
            // 
            // lblERPNumber
            // 
            this.lblERPNumber.AutoSize = true;
            this.lblERPNumber.Location = new System.Drawing.Point(8, 6);
            this.lblERPNumber.Name = "lblERPNumber";
            this.lblERPNumber.Size = new System.Drawing.Size(72, 13);
            this.lblERPNumber.TabIndex = 0;
            this.lblERPNumber.Text = "ERP Number:";
            this.lblERPNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlServiceTeam
            // 
            this.pnlServiceTeam.AutoSize = true;
            this.pnlServiceTeam.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlServiceTeam.Controls.Add(this.tbServiceTeam);
            this.pnlServiceTeam.Controls.Add(this.lblServiceTeam);
            this.pnlServiceTeam.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlServiceTeam.Location = new System.Drawing.Point(0, 263);
            this.pnlServiceTeam.Name = "pnlServiceTeam";
            this.pnlServiceTeam.Size = new System.Drawing.Size(344, 26);
            this.pnlServiceTeam.TabIndex = 18;
            // 
            // tbServiceTeam
            // 
            this.tbServiceTeam.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbServiceTeam.Enabled = false;
            this.tbServiceTeam.Location = new System.Drawing.Point(128, 3);
            this.tbServiceTeam.Name = "tbServiceTeam";
            this.tbServiceTeam.ReadOnly = true;
            this.tbServiceTeam.Size = new System.Drawing.Size(208, 20);
            this.tbServiceTeam.TabIndex = 10;
            // 
            // lblServiceTeam
            // 
            this.lblServiceTeam.AutoSize = true;
            this.lblServiceTeam.Location = new System.Drawing.Point(8, 6);
            this.lblServiceTeam.Name = "lblServiceTeam";
            this.lblServiceTeam.Size = new System.Drawing.Size(73, 13);
            this.lblServiceTeam.TabIndex = 7;
            this.lblServiceTeam.Text = "Service Team";
            // 
            // pnlConfirmedDeliveryDate
            // 
            this.pnlConfirmedDeliveryDate.AutoSize = true;
            this.pnlConfirmedDeliveryDate.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlConfirmedDeliveryDate.Controls.Add(this.tbConfirmedDeliveryDate);
            this.pnlConfirmedDeliveryDate.Controls.Add(this.lblConfirmedDeliveryDate);
            this.pnlConfirmedDeliveryDate.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlConfirmedDeliveryDate.Location = new System.Drawing.Point(0, 237);
            this.pnlConfirmedDeliveryDate.Name = "pnlConfirmedDeliveryDate";
            this.pnlConfirmedDeliveryDate.Size = new System.Drawing.Size(344, 26);
            this.pnlConfirmedDeliveryDate.TabIndex = 17;
            // 
            // tbConfirmedDeliveryDate
            // 
            this.tbConfirmedDeliveryDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbConfirmedDeliveryDate.Enabled = false;
            this.tbConfirmedDeliveryDate.Location = new System.Drawing.Point(128, 3);
            this.tbConfirmedDeliveryDate.Name = "tbConfirmedDeliveryDate";
            this.tbConfirmedDeliveryDate.ReadOnly = true;
            this.tbConfirmedDeliveryDate.Size = new System.Drawing.Size(208, 20);
            this.tbConfirmedDeliveryDate.TabIndex = 10;
            // 
            // lblConfirmedDeliveryDate
            // 
            this.lblConfirmedDeliveryDate.AutoSize = true;
            this.lblConfirmedDeliveryDate.Location = new System.Drawing.Point(8, 6);
            this.lblConfirmedDeliveryDate.Name = "lblConfirmedDeliveryDate";
            this.lblConfirmedDeliveryDate.Size = new System.Drawing.Size(95, 13);
            this.lblConfirmedDeliveryDate.TabIndex = 7;
            this.lblConfirmedDeliveryDate.Text = "Confirmed Delivery";
            // 
            // pnlEstimatedDeliveryDate
            // 
            this.pnlEstimatedDeliveryDate.AutoSize = true;
            this.pnlEstimatedDeliveryDate.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlEstimatedDeliveryDate.Controls.Add(this.tbEstimatedDeliveryDateRange);
            this.pnlEstimatedDeliveryDate.Controls.Add(this.lblEstimatedDeliveryDate);
            this.pnlEstimatedDeliveryDate.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlEstimatedDeliveryDate.Location = new System.Drawing.Point(0, 212);
            this.pnlEstimatedDeliveryDate.Name = "pnlEstimatedDeliveryDate";
            this.pnlEstimatedDeliveryDate.Size = new System.Drawing.Size(344, 25);
            this.pnlEstimatedDeliveryDate.TabIndex = 16;
            // 
            // tbEstimatedDeliveryDateRange
            // 
            this.tbEstimatedDeliveryDateRange.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbEstimatedDeliveryDateRange.Enabled = false;
            this.tbEstimatedDeliveryDateRange.Location = new System.Drawing.Point(128, 2);
            this.tbEstimatedDeliveryDateRange.Name = "tbEstimatedDeliveryDateRange";
            this.tbEstimatedDeliveryDateRange.ReadOnly = true;
            this.tbEstimatedDeliveryDateRange.Size = new System.Drawing.Size(208, 20);
            this.tbEstimatedDeliveryDateRange.TabIndex = 11;
            // 
            // lblEstimatedDeliveryDate
            // 
            this.lblEstimatedDeliveryDate.AutoSize = true;
            this.lblEstimatedDeliveryDate.Location = new System.Drawing.Point(8, 6);
            this.lblEstimatedDeliveryDate.Name = "lblEstimatedDeliveryDate";
            this.lblEstimatedDeliveryDate.Size = new System.Drawing.Size(94, 13);
            this.lblEstimatedDeliveryDate.TabIndex = 7;
            this.lblEstimatedDeliveryDate.Text = "Estimated Delivery";
            // 
            // pnlEstimatedShipDate
            // 
            this.pnlEstimatedShipDate.AutoSize = true;
            this.pnlEstimatedShipDate.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlEstimatedShipDate.Controls.Add(this.dtSmtShipDate);
            this.pnlEstimatedShipDate.Controls.Add(this.lblEstimatedShipDate);
            this.pnlEstimatedShipDate.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlEstimatedShipDate.Location = new System.Drawing.Point(0, 186);
            this.pnlEstimatedShipDate.Name = "pnlEstimatedShipDate";
            this.pnlEstimatedShipDate.Size = new System.Drawing.Size(344, 26);
            this.pnlEstimatedShipDate.TabIndex = 15;
            // 
            // dtSmtShipDate
            // 
            this.dtSmtShipDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dtSmtShipDate.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.dtSmtShipDate.Location = new System.Drawing.Point(128, 3);
            this.dtSmtShipDate.LockExcludedDays = true;
            this.dtSmtShipDate.Name = "dtSmtShipDate";
            this.dtSmtShipDate.Size = new System.Drawing.Size(208, 20);
            this.dtSmtShipDate.TabIndex = 9;
            this.dtSmtShipDate.Value = new System.DateTime(2002, 7, 11, 0, 0, 0, 0);
            this.dtSmtShipDate.DateChanged += new System.EventHandler(this.dtSmtShipDate_DateChanged);
            this.dtSmtShipDate.Click += new System.EventHandler(this.dtSmtShipDate_Click);
            // 
            // lblEstimatedShipDate
            // 
            this.lblEstimatedShipDate.AutoSize = true;
            this.lblEstimatedShipDate.Location = new System.Drawing.Point(7, 6);
            this.lblEstimatedShipDate.Name = "lblEstimatedShipDate";
            this.lblEstimatedShipDate.Size = new System.Drawing.Size(103, 13);
            this.lblEstimatedShipDate.TabIndex = 7;
            this.lblEstimatedShipDate.Text = "Estimated Ship Date";
            // 
            // pnlDeliveryZone
            // 
            this.pnlDeliveryZone.AutoSize = true;
            this.pnlDeliveryZone.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlDeliveryZone.Controls.Add(this.txtDeliveryZone);
            this.pnlDeliveryZone.Controls.Add(this.lblDeliveryZone);
            this.pnlDeliveryZone.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlDeliveryZone.Location = new System.Drawing.Point(0, 160);
            this.pnlDeliveryZone.Name = "pnlDeliveryZone";
            this.pnlDeliveryZone.Size = new System.Drawing.Size(344, 26);
            this.pnlDeliveryZone.TabIndex = 19;
            // 
            // txtDeliveryZone
            // 
            this.txtDeliveryZone.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDeliveryZone.Enabled = false;
            this.txtDeliveryZone.Location = new System.Drawing.Point(128, 3);
            this.txtDeliveryZone.Name = "txtDeliveryZone";
            this.txtDeliveryZone.ReadOnly = true;
            this.txtDeliveryZone.Size = new System.Drawing.Size(208, 20);
            this.txtDeliveryZone.TabIndex = 10;
            // 
            // lblDeliveryZone
            // 
            this.lblDeliveryZone.AutoSize = true;
            this.lblDeliveryZone.Location = new System.Drawing.Point(8, 6);
            this.lblDeliveryZone.Name = "lblDeliveryZone";
            this.lblDeliveryZone.Size = new System.Drawing.Size(73, 13);
            this.lblDeliveryZone.TabIndex = 7;
            this.lblDeliveryZone.Text = "Delivery Zone";
            // 
            // pnlLockout
            // 
            this.pnlLockout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlLockout.Controls.Add(this.cbxLockOut);
            this.pnlLockout.Controls.Add(this.lblLockOut);
            this.pnlLockout.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlLockout.Location = new System.Drawing.Point(0, 289);
            this.pnlLockout.Name = "pnlLockout";
            this.pnlLockout.Size = new System.Drawing.Size(344, 25);
            this.pnlLockout.TabIndex = 20;
            // 
            // cbxLockOut
            // 
            this.cbxLockOut.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cbxLockOut.BackColor = System.Drawing.SystemColors.Control;
            this.cbxLockOut.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxLockOut.DropDownWidth = 197;
            this.cbxLockOut.FormattingEnabled = true;
            this.cbxLockOut.Location = new System.Drawing.Point(128, 3);
            this.cbxLockOut.MaximumSize = new System.Drawing.Size(50000, 0);
            this.cbxLockOut.MaxLength = 50000;
            this.cbxLockOut.Name = "cbxLockOut";
            this.cbxLockOut.Size = new System.Drawing.Size(208, 21);
            this.cbxLockOut.TabIndex = 1;
            this.cbxLockOut.SelectionChangeCommitted += new System.EventHandler(this.cbxLockOut_SelectionChangeComitted);
            // 
            // lblLockOut
            // 
            this.lblLockOut.AutoSize = true;
            this.lblLockOut.Location = new System.Drawing.Point(7, 8);
            this.lblLockOut.Name = "lblLockOut";
            this.lblLockOut.Size = new System.Drawing.Size(115, 13);
            this.lblLockOut.TabIndex = 0;
            this.lblLockOut.Text = "Delayed Release Type";
            // 
            // chkHiddenSuperService
            // 
            this.chkHiddenSuperService.AutoSize = true;
            this.chkHiddenSuperService.Location = new System.Drawing.Point(4, 323);
            this.chkHiddenSuperService.Name = "chkHiddenSuperService";
            this.chkHiddenSuperService.Size = new System.Drawing.Size(153, 17);
            this.chkHiddenSuperService.TabIndex = 21;
            this.chkHiddenSuperService.Text = "Hidden Super Service Flag";
            this.chkHiddenSuperService.UseVisualStyleBackColor = true;
            this.chkHiddenSuperService.Visible = false;
            // 
            // BrileLinControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.chkHiddenSuperService);
            this.Controls.Add(this.pnlLockout);
            this.Controls.Add(this.pnlServiceTeam);
            this.Controls.Add(this.pnlConfirmedDeliveryDate);
            this.Controls.Add(this.pnlEstimatedDeliveryDate);
            this.Controls.Add(this.pnlEstimatedShipDate);
            this.Controls.Add(this.pnlDeliveryZone);
            this.Controls.Add(this.pnlERPNumber);
            this.Controls.Add(this.pnlOrderedBy);
            this.Controls.Add(this.pnlTakenBy);
            this.Controls.Add(this.pnlPackaging);
            this.Controls.Add(this.pnlCustomerCare);
            this.Controls.Add(this.pnlJobSiteDelivery);
            this.Margin = new System.Windows.Forms.Padding(8);
            this.Name = "BrileLinControl";
            this.Size = new System.Drawing.Size(344, 343);
            this.Load += new System.EventHandler(this.BrileLinControl_Load);
            this.pnlJobSiteDelivery.ResumeLayout(false);
            this.pnlJobSiteDelivery.PerformLayout();
            this.pnlCustomerCare.ResumeLayout(false);
            this.pnlCustomerCare.PerformLayout();
            this.pnlPackaging.ResumeLayout(false);
            this.pnlPackaging.PerformLayout();
            this.pnlTakenBy.ResumeLayout(false);
            this.pnlTakenBy.PerformLayout();
            this.pnlOrderedBy.ResumeLayout(false);
            this.pnlOrderedBy.PerformLayout();
            this.pnlERPNumber.ResumeLayout(false);
            this.pnlERPNumber.PerformLayout();
            this.pnlServiceTeam.ResumeLayout(false);
            this.pnlServiceTeam.PerformLayout();
            this.pnlConfirmedDeliveryDate.ResumeLayout(false);
            this.pnlConfirmedDeliveryDate.PerformLayout();
            this.pnlEstimatedDeliveryDate.ResumeLayout(false);
            this.pnlEstimatedDeliveryDate.PerformLayout();
            this.pnlEstimatedShipDate.ResumeLayout(false);
            this.pnlEstimatedShipDate.PerformLayout();
            this.pnlDeliveryZone.ResumeLayout(false);
            this.pnlDeliveryZone.PerformLayout();
            this.pnlLockout.ResumeLayout(false);
            this.pnlLockout.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.Windows.Forms.Panel pnlJobSiteDelivery;
        private System.Windows.Forms.Label lblJobSiteDelivery;
        private System.Windows.Forms.ComboBox cboJobSiteDelivery;
        private System.Windows.Forms.Panel pnlCustomerCare;
        private System.Windows.Forms.Label lblCustomerCare;
        private System.Windows.Forms.ComboBox cboCustomerCare;
        private System.Windows.Forms.Panel pnlPackaging;
        private System.Windows.Forms.ComboBox cboPackaging;
        private System.Windows.Forms.Label lblPackaging;
        private System.Windows.Forms.Panel pnlTakenBy;
        private System.Windows.Forms.ComboBox cboTakenBy;
        private System.Windows.Forms.Label lblTakenBy;
        private System.Windows.Forms.Panel pnlOrderedBy;
        private System.Windows.Forms.TextBox txtOrderedBy;
        private System.Windows.Forms.Label lblOrderedBy;
        private System.Windows.Forms.Panel pnlERPNumber;
        private System.Windows.Forms.TextBox txtERPNumber;
        private System.Windows.Forms.Label lblERPNumber;
        private System.Windows.Forms.Panel pnlServiceTeam;
        private System.Windows.Forms.TextBox tbServiceTeam;
        private System.Windows.Forms.Label lblServiceTeam;
        private System.Windows.Forms.Panel pnlConfirmedDeliveryDate;
        private System.Windows.Forms.TextBox tbConfirmedDeliveryDate;
        private System.Windows.Forms.Label lblConfirmedDeliveryDate;
        private System.Windows.Forms.Panel pnlEstimatedDeliveryDate;
        private System.Windows.Forms.TextBox tbEstimatedDeliveryDateRange;
        private System.Windows.Forms.Label lblEstimatedDeliveryDate;
        private System.Windows.Forms.Panel pnlEstimatedShipDate;
        private ZALDETIA.Controls.ZALDETIACalendarControl.DatePicker dtSmtShipDate;
        private System.Windows.Forms.Label lblEstimatedShipDate;
        private System.Windows.Forms.Panel pnlDeliveryZone;
        private System.Windows.Forms.TextBox txtDeliveryZone;
        private System.Windows.Forms.Label lblDeliveryZone;
        private System.Windows.Forms.Panel pnlLockout;
        private System.Windows.Forms.ComboBox cbxLockOut;
        private System.Windows.Forms.Label lblLockOut;
        private System.Windows.Forms.CheckBox chkHiddenSuperService;
    }
}
