namespace ZALDETIA.SchedulerNET
{
    partial class FormDataArchive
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
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDataArchive));
            this.panelSearch = new System.Windows.Forms.Panel();
            this.labelWildcard = new System.Windows.Forms.Label();
            this.checkIncludeIntReqs = new System.Windows.Forms.CheckBox();
            this.txtClientName = new System.Windows.Forms.TextBox();
            this.labelClientName = new System.Windows.Forms.Label();
            this.txtProjectName = new System.Windows.Forms.TextBox();
            this.labelProjectName = new System.Windows.Forms.Label();
            this.txtQuoteName = new System.Windows.Forms.TextBox();
            this.labelQuoteName = new System.Windows.Forms.Label();
            this.txtQuoteNumber = new System.Windows.Forms.TextBox();
            this.labelQuoteNumber = new System.Windows.Forms.Label();
            this.toolStripSearch = new System.Windows.Forms.ToolStrip();
            this.toolStripButtonSearch = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonClear = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonStop = new System.Windows.Forms.ToolStripButton();
            this.dgvQuotes = new System.Windows.Forms.DataGridView();
            this.colQuoteNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colQuoteName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colProjectName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colClientName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colManufacturingDataArchive = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colQuoteArchive = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnRestore = new System.Windows.Forms.Button();
            this.groupBoxSummary = new System.Windows.Forms.GroupBox();
            this.labelNumberOfWorkOrdersInArchive = new System.Windows.Forms.Label();
            this.labelNumberOfQuotesWithManufacturingDataArchived = new System.Windows.Forms.Label();
            this.labelNumberOfQuotesFullyArchived = new System.Windows.Forms.Label();
            this.labelNumberOfWorkOrdersInActiveDatabase = new System.Windows.Forms.Label();
            this.txtNumberOfWorkOrdersInActiveDatabase = new System.Windows.Forms.TextBox();
            this.labelNumberOfQuotesInActiveDatabase = new System.Windows.Forms.Label();
            this.txtNumberOfWorkOrdersInArchive = new System.Windows.Forms.TextBox();
            this.txtNumberOfQuotesWithManufacturingDataArchived = new System.Windows.Forms.TextBox();
            this.txtNumQuotesInActiveDatabase = new System.Windows.Forms.TextBox();
            this.txtNumberOfQuotesFullyArchived = new System.Windows.Forms.TextBox();
            this.labelTotal = new System.Windows.Forms.Label();
            this.labelSelected = new System.Windows.Forms.Label();
            this.labelTotalValue = new System.Windows.Forms.Label();
            this.labelSelectedValue = new System.Windows.Forms.Label();
            this.restoreProgressBar = new System.Windows.Forms.ProgressBar();
            this.labelPortionComplete = new System.Windows.Forms.Label();
            this.labelRestoringQuote = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn5 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn6 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.radioShowManufacturingDataArchived = new System.Windows.Forms.RadioButton();
            this.radioShowFullyArchived = new System.Windows.Forms.RadioButton();
            this.radioShowBoth = new System.Windows.Forms.RadioButton();
            this.panelSearch.SuspendLayout();
            this.toolStripSearch.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvQuotes)).BeginInit();
            this.groupBoxSummary.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelSearch
            // 
            this.panelSearch.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panelSearch.AutoScroll = true;
            this.panelSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelSearch.Controls.Add(this.radioShowBoth);
            this.panelSearch.Controls.Add(this.radioShowFullyArchived);
            this.panelSearch.Controls.Add(this.radioShowManufacturingDataArchived);
            this.panelSearch.Controls.Add(this.labelWildcard);
            this.panelSearch.Controls.Add(this.checkIncludeIntReqs);
            this.panelSearch.Controls.Add(this.txtClientName);
            this.panelSearch.Controls.Add(this.labelClientName);
            this.panelSearch.Controls.Add(this.txtProjectName);
            this.panelSearch.Controls.Add(this.labelProjectName);
            this.panelSearch.Controls.Add(this.txtQuoteName);
            this.panelSearch.Controls.Add(this.labelQuoteName);
            this.panelSearch.Controls.Add(this.txtQuoteNumber);
            this.panelSearch.Controls.Add(this.labelQuoteNumber);
            this.panelSearch.Controls.Add(this.toolStripSearch);
            this.panelSearch.Location = new System.Drawing.Point(13, 13);
            this.panelSearch.Name = "panelSearch";
            this.panelSearch.Size = new System.Drawing.Size(243, 556);
            this.panelSearch.TabIndex = 0;
            // 
            // labelWildcard
            // 
            this.labelWildcard.AutoSize = true;
            this.labelWildcard.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelWildcard.Location = new System.Drawing.Point(123, 137);
            this.labelWildcard.Name = "labelWildcard";
            this.labelWildcard.Size = new System.Drawing.Size(96, 13);
            this.labelWildcard.TabIndex = 11;
            this.labelWildcard.Text = "Use  *  for wildcard";
            // 
            // checkIncludeIntReqs
            // 
            this.checkIncludeIntReqs.AutoSize = true;
            this.checkIncludeIntReqs.Location = new System.Drawing.Point(7, 236);
            this.checkIncludeIntReqs.Name = "checkIncludeIntReqs";
            this.checkIncludeIntReqs.Size = new System.Drawing.Size(153, 17);
            this.checkIncludeIntReqs.TabIndex = 10;
            this.checkIncludeIntReqs.Text = "Include internal requisitions";
            this.toolTip1.SetToolTip(this.checkIncludeIntReqs, "Include internal requisition quotes that are archived in search results");
            this.checkIncludeIntReqs.UseVisualStyleBackColor = true;
            // 
            // txtClientName
            // 
            this.txtClientName.Location = new System.Drawing.Point(123, 110);
            this.txtClientName.Name = "txtClientName";
            this.txtClientName.Size = new System.Drawing.Size(112, 20);
            this.txtClientName.TabIndex = 9;
            // 
            // labelClientName
            // 
            this.labelClientName.AutoSize = true;
            this.labelClientName.Location = new System.Drawing.Point(4, 113);
            this.labelClientName.Name = "labelClientName";
            this.labelClientName.Size = new System.Drawing.Size(65, 13);
            this.labelClientName.TabIndex = 8;
            this.labelClientName.Text = "Client name:";
            // 
            // txtProjectName
            // 
            this.txtProjectName.Location = new System.Drawing.Point(123, 82);
            this.txtProjectName.Name = "txtProjectName";
            this.txtProjectName.Size = new System.Drawing.Size(112, 20);
            this.txtProjectName.TabIndex = 7;
            // 
            // labelProjectName
            // 
            this.labelProjectName.AutoSize = true;
            this.labelProjectName.Location = new System.Drawing.Point(4, 85);
            this.labelProjectName.Name = "labelProjectName";
            this.labelProjectName.Size = new System.Drawing.Size(72, 13);
            this.labelProjectName.TabIndex = 6;
            this.labelProjectName.Text = "Project name:";
            // 
            // txtQuoteName
            // 
            this.txtQuoteName.Location = new System.Drawing.Point(123, 54);
            this.txtQuoteName.Name = "txtQuoteName";
            this.txtQuoteName.Size = new System.Drawing.Size(112, 20);
            this.txtQuoteName.TabIndex = 5;
            // 
            // labelQuoteName
            // 
            this.labelQuoteName.AutoSize = true;
            this.labelQuoteName.Location = new System.Drawing.Point(4, 57);
            this.labelQuoteName.Name = "labelQuoteName";
            this.labelQuoteName.Size = new System.Drawing.Size(68, 13);
            this.labelQuoteName.TabIndex = 4;
            this.labelQuoteName.Text = "Quote name:";
            // 
            // txtQuoteNumber
            // 
            this.txtQuoteNumber.Location = new System.Drawing.Point(123, 26);
            this.txtQuoteNumber.Name = "txtQuoteNumber";
            this.txtQuoteNumber.Size = new System.Drawing.Size(112, 20);
            this.txtQuoteNumber.TabIndex = 3;
            // 
            // labelQuoteNumber
            // 
            this.labelQuoteNumber.AutoSize = true;
            this.labelQuoteNumber.Location = new System.Drawing.Point(4, 29);
            this.labelQuoteNumber.Name = "labelQuoteNumber";
            this.labelQuoteNumber.Size = new System.Drawing.Size(77, 13);
            this.labelQuoteNumber.TabIndex = 2;
            this.labelQuoteNumber.Text = "Quote number:";
            // 
            // toolStripSearch
            // 
            this.toolStripSearch.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonSearch,
            this.toolStripButtonClear,
            this.toolStripButtonStop});
            this.toolStripSearch.Location = new System.Drawing.Point(0, 0);
            this.toolStripSearch.Name = "toolStripSearch";
            this.toolStripSearch.Size = new System.Drawing.Size(241, 25);
            this.toolStripSearch.TabIndex = 1;
            this.toolStripSearch.Text = "toolStrip1";
            // 
            // toolStripButtonSearch
            // 
            this.toolStripButtonSearch.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPSearchUI;
            this.toolStripButtonSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonSearch.Name = "toolStripButtonSearch";
            this.toolStripButtonSearch.Size = new System.Drawing.Size(62, 22);
            this.toolStripButtonSearch.Text = "Search";
            this.toolStripButtonSearch.Click += new System.EventHandler(this.toolStripButtonSearch_Click);
            // 
            // toolStripButtonClear
            // 
            this.toolStripButtonClear.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPClear;
            this.toolStripButtonClear.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonClear.Name = "toolStripButtonClear";
            this.toolStripButtonClear.Size = new System.Drawing.Size(54, 22);
            this.toolStripButtonClear.Text = "Clear";
            this.toolStripButtonClear.Click += new System.EventHandler(this.toolStripButtonClear_Click);
            // 
            // toolStripButtonStop
            // 
            this.toolStripButtonStop.Enabled = false;
            this.toolStripButtonStop.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.toolStripButtonStop.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonStop.Name = "toolStripButtonStop";
            this.toolStripButtonStop.Size = new System.Drawing.Size(51, 22);
            this.toolStripButtonStop.Text = "Stop";
            this.toolStripButtonStop.Click += new System.EventHandler(this.toolStripButtonStop_Click);
            // 
            // dgvQuotes
            // 
            this.dgvQuotes.AllowUserToAddRows = false;
            this.dgvQuotes.AllowUserToDeleteRows = false;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(235)))), ((int)(((byte)(235)))));
            this.dgvQuotes.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvQuotes.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvQuotes.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvQuotes.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dgvQuotes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvQuotes.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colQuoteNumber,
            this.colQuoteName,
            this.colProjectName,
            this.colClientName,
            this.colManufacturingDataArchive,
            this.colQuoteArchive});
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvQuotes.DefaultCellStyle = dataGridViewCellStyle3;
            this.dgvQuotes.Location = new System.Drawing.Point(263, 124);
            this.dgvQuotes.Name = "dgvQuotes";
            this.dgvQuotes.ReadOnly = true;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvQuotes.RowHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvQuotes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvQuotes.Size = new System.Drawing.Size(709, 395);
            this.dgvQuotes.TabIndex = 1;
            this.dgvQuotes.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvQuotes_ColumnHeaderMouseClick);
            this.dgvQuotes.SelectionChanged += new System.EventHandler(this.dgvQuotes_SelectionChanged);
            // 
            // colQuoteNumber
            // 
            this.colQuoteNumber.DataPropertyName = "SalesOrderNumber";
            this.colQuoteNumber.HeaderText = "Quote Number";
            this.colQuoteNumber.Name = "colQuoteNumber";
            this.colQuoteNumber.ReadOnly = true;
            this.colQuoteNumber.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // colQuoteName
            // 
            this.colQuoteName.DataPropertyName = "QuoteName";
            this.colQuoteName.HeaderText = "Quote Name";
            this.colQuoteName.Name = "colQuoteName";
            this.colQuoteName.ReadOnly = true;
            // 
            // colProjectName
            // 
            this.colProjectName.DataPropertyName = "ProjectName";
            this.colProjectName.HeaderText = "Project Name";
            this.colProjectName.Name = "colProjectName";
            this.colProjectName.ReadOnly = true;
            // 
            // colClientName
            // 
            this.colClientName.DataPropertyName = "ClientName";
            this.colClientName.HeaderText = "Client Name";
            this.colClientName.Name = "colClientName";
            this.colClientName.ReadOnly = true;
            // 
            // colManufacturingDataArchive
            // 
            this.colManufacturingDataArchive.DataPropertyName = "ManufacturingDataArchived";
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.colManufacturingDataArchive.DefaultCellStyle = dataGridViewCellStyle5;
            this.colManufacturingDataArchive.HeaderText = "Manufacturing Data Archived";
            this.colManufacturingDataArchive.Name = "colManufacturingDataArchive";
            this.colManufacturingDataArchive.ReadOnly = true;
            this.colManufacturingDataArchive.ToolTipText = "Only manufacturing data for the quote is archived";
            // 
            // colQuoteArchive
            // 
            this.colQuoteArchive.DataPropertyName = "QuoteArchived";
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.colQuoteArchive.DefaultCellStyle = dataGridViewCellStyle6;
            this.colQuoteArchive.HeaderText = "Quote Archived";
            this.colQuoteArchive.Name = "colQuoteArchive";
            this.colQuoteArchive.ReadOnly = true;
            this.colQuoteArchive.ToolTipText = "The quote is fully archived";
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.Location = new System.Drawing.Point(897, 546);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 2;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnRestore
            // 
            this.btnRestore.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRestore.Enabled = false;
            this.btnRestore.Location = new System.Drawing.Point(816, 546);
            this.btnRestore.Name = "btnRestore";
            this.btnRestore.Size = new System.Drawing.Size(75, 23);
            this.btnRestore.TabIndex = 3;
            this.btnRestore.Text = "Restore";
            this.toolTip1.SetToolTip(this.btnRestore, "Restore all selected quotes with manufacturing data archived");
            this.btnRestore.UseVisualStyleBackColor = true;
            this.btnRestore.Click += new System.EventHandler(this.btnRestore_Click);
            // 
            // groupBoxSummary
            // 
            this.groupBoxSummary.Controls.Add(this.labelNumberOfWorkOrdersInArchive);
            this.groupBoxSummary.Controls.Add(this.labelNumberOfQuotesWithManufacturingDataArchived);
            this.groupBoxSummary.Controls.Add(this.labelNumberOfQuotesFullyArchived);
            this.groupBoxSummary.Controls.Add(this.labelNumberOfWorkOrdersInActiveDatabase);
            this.groupBoxSummary.Controls.Add(this.txtNumberOfWorkOrdersInActiveDatabase);
            this.groupBoxSummary.Controls.Add(this.labelNumberOfQuotesInActiveDatabase);
            this.groupBoxSummary.Controls.Add(this.txtNumberOfWorkOrdersInArchive);
            this.groupBoxSummary.Controls.Add(this.txtNumberOfQuotesWithManufacturingDataArchived);
            this.groupBoxSummary.Controls.Add(this.txtNumQuotesInActiveDatabase);
            this.groupBoxSummary.Controls.Add(this.txtNumberOfQuotesFullyArchived);
            this.groupBoxSummary.Location = new System.Drawing.Point(263, 13);
            this.groupBoxSummary.Name = "groupBoxSummary";
            this.groupBoxSummary.Size = new System.Drawing.Size(709, 103);
            this.groupBoxSummary.TabIndex = 4;
            this.groupBoxSummary.TabStop = false;
            this.groupBoxSummary.Text = "Archive Summary";
            // 
            // labelNumberOfWorkOrdersInArchive
            // 
            this.labelNumberOfWorkOrdersInArchive.AutoSize = true;
            this.labelNumberOfWorkOrdersInArchive.Location = new System.Drawing.Point(379, 45);
            this.labelNumberOfWorkOrdersInArchive.Name = "labelNumberOfWorkOrdersInArchive";
            this.labelNumberOfWorkOrdersInArchive.Size = new System.Drawing.Size(136, 13);
            this.labelNumberOfWorkOrdersInArchive.TabIndex = 0;
            this.labelNumberOfWorkOrdersInArchive.Text = "# of work orders in archive:";
            // 
            // labelNumberOfQuotesWithManufacturingDataArchived
            // 
            this.labelNumberOfQuotesWithManufacturingDataArchived.AutoSize = true;
            this.labelNumberOfQuotesWithManufacturingDataArchived.Location = new System.Drawing.Point(3, 71);
            this.labelNumberOfQuotesWithManufacturingDataArchived.Name = "labelNumberOfQuotesWithManufacturingDataArchived";
            this.labelNumberOfQuotesWithManufacturingDataArchived.Size = new System.Drawing.Size(224, 13);
            this.labelNumberOfQuotesWithManufacturingDataArchived.TabIndex = 0;
            this.labelNumberOfQuotesWithManufacturingDataArchived.Text = "# of quotes with manufacturing data archived:";
            // 
            // labelNumberOfQuotesFullyArchived
            // 
            this.labelNumberOfQuotesFullyArchived.AutoSize = true;
            this.labelNumberOfQuotesFullyArchived.Location = new System.Drawing.Point(3, 45);
            this.labelNumberOfQuotesFullyArchived.Name = "labelNumberOfQuotesFullyArchived";
            this.labelNumberOfQuotesFullyArchived.Size = new System.Drawing.Size(129, 13);
            this.labelNumberOfQuotesFullyArchived.TabIndex = 0;
            this.labelNumberOfQuotesFullyArchived.Text = "# of quotes fully archived:";
            // 
            // labelNumberOfWorkOrdersInActiveDatabase
            // 
            this.labelNumberOfWorkOrdersInActiveDatabase.AutoSize = true;
            this.labelNumberOfWorkOrdersInActiveDatabase.Location = new System.Drawing.Point(379, 19);
            this.labelNumberOfWorkOrdersInActiveDatabase.Name = "labelNumberOfWorkOrdersInActiveDatabase";
            this.labelNumberOfWorkOrdersInActiveDatabase.Size = new System.Drawing.Size(177, 13);
            this.labelNumberOfWorkOrdersInActiveDatabase.TabIndex = 0;
            this.labelNumberOfWorkOrdersInActiveDatabase.Text = "# of work orders in active database:";
            // 
            // txtNumberOfWorkOrdersInActiveDatabase
            // 
            this.txtNumberOfWorkOrdersInActiveDatabase.Location = new System.Drawing.Point(592, 16);
            this.txtNumberOfWorkOrdersInActiveDatabase.Name = "txtNumberOfWorkOrdersInActiveDatabase";
            this.txtNumberOfWorkOrdersInActiveDatabase.ReadOnly = true;
            this.txtNumberOfWorkOrdersInActiveDatabase.Size = new System.Drawing.Size(80, 20);
            this.txtNumberOfWorkOrdersInActiveDatabase.TabIndex = 3;
            this.txtNumberOfWorkOrdersInActiveDatabase.Text = "0";
            this.txtNumberOfWorkOrdersInActiveDatabase.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // labelNumberOfQuotesInActiveDatabase
            // 
            this.labelNumberOfQuotesInActiveDatabase.AutoSize = true;
            this.labelNumberOfQuotesInActiveDatabase.Location = new System.Drawing.Point(3, 19);
            this.labelNumberOfQuotesInActiveDatabase.Name = "labelNumberOfQuotesInActiveDatabase";
            this.labelNumberOfQuotesInActiveDatabase.Size = new System.Drawing.Size(154, 13);
            this.labelNumberOfQuotesInActiveDatabase.TabIndex = 0;
            this.labelNumberOfQuotesInActiveDatabase.Text = "# of quotes in active database:";
            // 
            // txtNumberOfWorkOrdersInArchive
            // 
            this.txtNumberOfWorkOrdersInArchive.Location = new System.Drawing.Point(592, 42);
            this.txtNumberOfWorkOrdersInArchive.Name = "txtNumberOfWorkOrdersInArchive";
            this.txtNumberOfWorkOrdersInArchive.ReadOnly = true;
            this.txtNumberOfWorkOrdersInArchive.Size = new System.Drawing.Size(80, 20);
            this.txtNumberOfWorkOrdersInArchive.TabIndex = 5;
            this.txtNumberOfWorkOrdersInArchive.Text = "0";
            this.txtNumberOfWorkOrdersInArchive.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtNumberOfQuotesWithManufacturingDataArchived
            // 
            this.txtNumberOfQuotesWithManufacturingDataArchived.Location = new System.Drawing.Point(251, 68);
            this.txtNumberOfQuotesWithManufacturingDataArchived.Name = "txtNumberOfQuotesWithManufacturingDataArchived";
            this.txtNumberOfQuotesWithManufacturingDataArchived.ReadOnly = true;
            this.txtNumberOfQuotesWithManufacturingDataArchived.Size = new System.Drawing.Size(80, 20);
            this.txtNumberOfQuotesWithManufacturingDataArchived.TabIndex = 5;
            this.txtNumberOfQuotesWithManufacturingDataArchived.Text = "0";
            this.txtNumberOfQuotesWithManufacturingDataArchived.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtNumQuotesInActiveDatabase
            // 
            this.txtNumQuotesInActiveDatabase.Location = new System.Drawing.Point(251, 16);
            this.txtNumQuotesInActiveDatabase.Name = "txtNumQuotesInActiveDatabase";
            this.txtNumQuotesInActiveDatabase.ReadOnly = true;
            this.txtNumQuotesInActiveDatabase.Size = new System.Drawing.Size(80, 20);
            this.txtNumQuotesInActiveDatabase.TabIndex = 3;
            this.txtNumQuotesInActiveDatabase.Text = "0";
            this.txtNumQuotesInActiveDatabase.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtNumberOfQuotesFullyArchived
            // 
            this.txtNumberOfQuotesFullyArchived.Location = new System.Drawing.Point(251, 42);
            this.txtNumberOfQuotesFullyArchived.Name = "txtNumberOfQuotesFullyArchived";
            this.txtNumberOfQuotesFullyArchived.ReadOnly = true;
            this.txtNumberOfQuotesFullyArchived.Size = new System.Drawing.Size(80, 20);
            this.txtNumberOfQuotesFullyArchived.TabIndex = 5;
            this.txtNumberOfQuotesFullyArchived.Text = "0";
            this.txtNumberOfQuotesFullyArchived.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // labelTotal
            // 
            this.labelTotal.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelTotal.AutoSize = true;
            this.labelTotal.Location = new System.Drawing.Point(267, 531);
            this.labelTotal.Name = "labelTotal";
            this.labelTotal.Size = new System.Drawing.Size(34, 13);
            this.labelTotal.TabIndex = 0;
            this.labelTotal.Text = "Total:";
            // 
            // labelSelected
            // 
            this.labelSelected.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelSelected.AutoSize = true;
            this.labelSelected.Location = new System.Drawing.Point(267, 551);
            this.labelSelected.Name = "labelSelected";
            this.labelSelected.Size = new System.Drawing.Size(52, 13);
            this.labelSelected.TabIndex = 0;
            this.labelSelected.Text = "Selected:";
            // 
            // labelTotalValue
            // 
            this.labelTotalValue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelTotalValue.Location = new System.Drawing.Point(332, 531);
            this.labelTotalValue.Name = "labelTotalValue";
            this.labelTotalValue.Size = new System.Drawing.Size(73, 13);
            this.labelTotalValue.TabIndex = 0;
            this.labelTotalValue.Text = "0";
            this.labelTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelSelectedValue
            // 
            this.labelSelectedValue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelSelectedValue.Location = new System.Drawing.Point(332, 551);
            this.labelSelectedValue.Name = "labelSelectedValue";
            this.labelSelectedValue.Size = new System.Drawing.Size(73, 13);
            this.labelSelectedValue.TabIndex = 0;
            this.labelSelectedValue.Text = "0";
            this.labelSelectedValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // restoreProgressBar
            // 
            this.restoreProgressBar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.restoreProgressBar.Location = new System.Drawing.Point(710, 546);
            this.restoreProgressBar.Name = "restoreProgressBar";
            this.restoreProgressBar.Size = new System.Drawing.Size(100, 23);
            this.restoreProgressBar.TabIndex = 5;
            // 
            // labelPortionComplete
            // 
            this.labelPortionComplete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.labelPortionComplete.BackColor = System.Drawing.Color.Transparent;
            this.labelPortionComplete.Location = new System.Drawing.Point(710, 531);
            this.labelPortionComplete.Name = "labelPortionComplete";
            this.labelPortionComplete.Size = new System.Drawing.Size(100, 13);
            this.labelPortionComplete.TabIndex = 0;
            this.labelPortionComplete.Text = "0 / 0";
            this.labelPortionComplete.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelRestoringQuote
            // 
            this.labelRestoringQuote.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.labelRestoringQuote.BackColor = System.Drawing.Color.Transparent;
            this.labelRestoringQuote.Location = new System.Drawing.Point(534, 551);
            this.labelRestoringQuote.Name = "labelRestoringQuote";
            this.labelRestoringQuote.Size = new System.Drawing.Size(170, 13);
            this.labelRestoringQuote.TabIndex = 0;
            this.labelRestoringQuote.Text = "Restoring Quote ";
            this.labelRestoringQuote.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.DataPropertyName = "SalesOrderNumber";
            this.dataGridViewTextBoxColumn1.HeaderText = "Quote Number";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.Width = 111;
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.DataPropertyName = "QuoteName";
            this.dataGridViewTextBoxColumn2.HeaderText = "Quote Name";
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.Width = 111;
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.DataPropertyName = "ProjectName";
            this.dataGridViewTextBoxColumn3.HeaderText = "Project Name";
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            this.dataGridViewTextBoxColumn3.Width = 111;
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.DataPropertyName = "ClientName";
            this.dataGridViewTextBoxColumn4.HeaderText = "Client Name";
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            this.dataGridViewTextBoxColumn4.Width = 111;
            // 
            // dataGridViewTextBoxColumn5
            // 
            this.dataGridViewTextBoxColumn5.DataPropertyName = "IsInManufacturingDataArchive";
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.dataGridViewTextBoxColumn5.DefaultCellStyle = dataGridViewCellStyle7;
            this.dataGridViewTextBoxColumn5.HeaderText = "Manufacturing Data Archived";
            this.dataGridViewTextBoxColumn5.Name = "dataGridViewTextBoxColumn5";
            this.dataGridViewTextBoxColumn5.ToolTipText = "Only manufacturing data for the quote is archived";
            this.dataGridViewTextBoxColumn5.Width = 111;
            // 
            // dataGridViewTextBoxColumn6
            // 
            this.dataGridViewTextBoxColumn6.DataPropertyName = "IsInQuoteArchive";
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.dataGridViewTextBoxColumn6.DefaultCellStyle = dataGridViewCellStyle8;
            this.dataGridViewTextBoxColumn6.HeaderText = "Quote Archived";
            this.dataGridViewTextBoxColumn6.Name = "dataGridViewTextBoxColumn6";
            this.dataGridViewTextBoxColumn6.ToolTipText = "The quote is fully archived";
            this.dataGridViewTextBoxColumn6.Width = 111;
            // 
            // radioShowManufacturingDataArchived
            // 
            this.radioShowManufacturingDataArchived.AutoSize = true;
            this.radioShowManufacturingDataArchived.Checked = true;
            this.radioShowManufacturingDataArchived.Location = new System.Drawing.Point(7, 167);
            this.radioShowManufacturingDataArchived.Name = "radioShowManufacturingDataArchived";
            this.radioShowManufacturingDataArchived.Size = new System.Drawing.Size(190, 17);
            this.radioShowManufacturingDataArchived.TabIndex = 12;
            this.radioShowManufacturingDataArchived.TabStop = true;
            this.radioShowManufacturingDataArchived.Text = "Show manufacturing data archived";
            this.toolTip1.SetToolTip(this.radioShowManufacturingDataArchived, "Show quotes with manufacturing data archived in search results");
            this.radioShowManufacturingDataArchived.UseVisualStyleBackColor = true;
            // 
            // radioShowFullyArchived
            // 
            this.radioShowFullyArchived.AutoSize = true;
            this.radioShowFullyArchived.Location = new System.Drawing.Point(7, 190);
            this.radioShowFullyArchived.Name = "radioShowFullyArchived";
            this.radioShowFullyArchived.Size = new System.Drawing.Size(117, 17);
            this.radioShowFullyArchived.TabIndex = 12;
            this.radioShowFullyArchived.Text = "Show fully archived";
            this.toolTip1.SetToolTip(this.radioShowFullyArchived, "Show quotes that are fully archived in search results. Note they may not be restored in this form, they can only be restored from BrabeRen.");
            this.radioShowFullyArchived.UseVisualStyleBackColor = true;
            // 
            // radioShowBoth
            // 
            this.radioShowBoth.AutoSize = true;
            this.radioShowBoth.Location = new System.Drawing.Point(7, 213);
            this.radioShowBoth.Name = "radioShowBoth";
            this.radioShowBoth.Size = new System.Drawing.Size(76, 17);
            this.radioShowBoth.TabIndex = 12;
            this.radioShowBoth.Text = "Show both";
            this.radioShowBoth.UseVisualStyleBackColor = true;
            // 
            // FormDataArchive
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(984, 581);
            this.Controls.Add(this.labelPortionComplete);
            this.Controls.Add(this.groupBoxSummary);
            this.Controls.Add(this.btnRestore);
            this.Controls.Add(this.labelSelectedValue);
            this.Controls.Add(this.labelSelected);
            this.Controls.Add(this.labelTotalValue);
            this.Controls.Add(this.labelRestoringQuote);
            this.Controls.Add(this.labelTotal);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.dgvQuotes);
            this.Controls.Add(this.panelSearch);
            this.Controls.Add(this.restoreProgressBar);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(1000, 400);
            this.Name = "FormDataArchive";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Data Archive";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormDataArchive_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormDataArchive_FormClosed);
            this.Shown += new System.EventHandler(this.FormDataArchive_Shown);
            this.panelSearch.ResumeLayout(false);
            this.panelSearch.PerformLayout();
            this.toolStripSearch.ResumeLayout(false);
            this.toolStripSearch.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvQuotes)).EndInit();
            this.groupBoxSummary.ResumeLayout(false);
            this.groupBoxSummary.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Panel panelSearch;
        private System.Windows.Forms.ToolStrip toolStripSearch;
        private System.Windows.Forms.ToolStripButton toolStripButtonSearch;
        private System.Windows.Forms.ToolStripButton toolStripButtonClear;
        private System.Windows.Forms.TextBox txtClientName;
        private System.Windows.Forms.Label labelClientName;
        private System.Windows.Forms.TextBox txtProjectName;
        private System.Windows.Forms.Label labelProjectName;
        private System.Windows.Forms.TextBox txtQuoteName;
        private System.Windows.Forms.Label labelQuoteName;
        private System.Windows.Forms.TextBox txtQuoteNumber;
        private System.Windows.Forms.Label labelQuoteNumber;
        private System.Windows.Forms.DataGridView dgvQuotes;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnRestore;
        private System.Windows.Forms.GroupBox groupBoxSummary;
        private System.Windows.Forms.Label labelNumberOfQuotesFullyArchived;
        private System.Windows.Forms.Label labelNumberOfQuotesInActiveDatabase;
        private System.Windows.Forms.TextBox txtNumQuotesInActiveDatabase;
        private System.Windows.Forms.TextBox txtNumberOfQuotesFullyArchived;
        private System.Windows.Forms.Label labelNumberOfWorkOrdersInArchive;
        private System.Windows.Forms.Label labelNumberOfWorkOrdersInActiveDatabase;
        private System.Windows.Forms.TextBox txtNumberOfWorkOrdersInActiveDatabase;
        private System.Windows.Forms.TextBox txtNumberOfWorkOrdersInArchive;
        private System.Windows.Forms.Label labelNumberOfQuotesWithManufacturingDataArchived;
        private System.Windows.Forms.TextBox txtNumberOfQuotesWithManufacturingDataArchived;
        private System.Windows.Forms.Label labelTotal;
        private System.Windows.Forms.Label labelSelected;
        private System.Windows.Forms.Label labelTotalValue;
        private System.Windows.Forms.Label labelSelectedValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn5;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        private System.Windows.Forms.ProgressBar restoreProgressBar;
        private System.Windows.Forms.Label labelPortionComplete;
        private System.Windows.Forms.Label labelRestoringQuote;
        private System.Windows.Forms.ToolStripButton toolStripButtonStop;
        private System.Windows.Forms.CheckBox checkIncludeIntReqs;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Label labelWildcard;
        private System.Windows.Forms.DataGridViewTextBoxColumn colQuoteNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colQuoteName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colProjectName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colClientName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colManufacturingDataArchive;
        private System.Windows.Forms.DataGridViewTextBoxColumn colQuoteArchive;
        private System.Windows.Forms.RadioButton radioShowBoth;
        private System.Windows.Forms.RadioButton radioShowFullyArchived;
        private System.Windows.Forms.RadioButton radioShowManufacturingDataArchived;
    }
}
