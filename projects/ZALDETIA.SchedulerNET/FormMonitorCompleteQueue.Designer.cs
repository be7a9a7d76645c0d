namespace ZALDETIA.SchedulerNET
{
    partial class FormMonitorCompleteQueue
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle10 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle11 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle12 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle13 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle14 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle15 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle16 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle17 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle18 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMonitorCompleteQueue));
            this.dgvWorkOrders = new System.Windows.Forms.DataGridView();
            this.colStatus = new System.Windows.Forms.DataGridViewImageColumn();
            this.colWorkOrder = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colChildAssm = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWorkOrderReport = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colDateScanned = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colNumAttempts = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOHasErrors = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tabQueues = new System.Windows.Forms.TabControl();
            this.tpWorkOrders = new System.Windows.Forms.TabPage();
            this.pnlWorkOrdersGrid = new System.Windows.Forms.Panel();
            this.tsWorkOrders = new System.Windows.Forms.ToolStrip();
            this.btnWORefresh = new System.Windows.Forms.ToolStripButton();
            this.btnWOViewError = new System.Windows.Forms.ToolStripButton();
            this.btnWOReprocess = new System.Windows.Forms.ToolStripButton();
            this.btnWORemove = new System.Windows.Forms.ToolStripButton();
            this.tpShipments = new System.Windows.Forms.TabPage();
            this.pnlShipmentsGrid = new System.Windows.Forms.Panel();
            this.dgvShipment = new System.Windows.Forms.DataGridView();
            this.colShipStatus = new System.Windows.Forms.DataGridViewImageColumn();
            this.colShipNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colShipUpdateChildAssm = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colShipDateAdded = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colShipNumAttempts = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colShipHasErrors = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tsShipments = new System.Windows.Forms.ToolStrip();
            this.btnShipRefresh = new System.Windows.Forms.ToolStripButton();
            this.btnShipmentViewError = new System.Windows.Forms.ToolStripButton();
            this.btnShipmentReprocess = new System.Windows.Forms.ToolStripButton();
            this.btnShipmentRemove = new System.Windows.Forms.ToolStripButton();
            this.tpSalesOrders = new System.Windows.Forms.TabPage();
            this.pnlSalesOrdersGrid = new System.Windows.Forms.Panel();
            this.dgvSalesOrders = new System.Windows.Forms.DataGridView();
            this.colSOStatus = new System.Windows.Forms.DataGridViewImageColumn();
            this.colSONumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colSOUpdateChildAssm = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colSODateScanned = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colSONumOfAttempts = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colSOHasErrors = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tsSalesOrders = new System.Windows.Forms.ToolStrip();
            this.tsbtnSalesOrderRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbtnSalesOrderViewError = new System.Windows.Forms.ToolStripButton();
            this.tsbtnSalesOrderReprocess = new System.Windows.Forms.ToolStripButton();
            this.tsbtnSalesOrderRemove = new System.Windows.Forms.ToolStripButton();
            this.tpAssemblies = new System.Windows.Forms.TabPage();
            this.pnlAssembliesMain = new System.Windows.Forms.Panel();
            this.pnlAssembliesGrid = new System.Windows.Forms.Panel();
            this.dgvAssemblies = new System.Windows.Forms.DataGridView();
            this.colAssmStatus = new System.Windows.Forms.DataGridViewImageColumn();
            this.colAssmSalesOrderNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssmWorkOrderNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssmDateScanned = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssmNumberOfAttempts = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssmHasErrors = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tsAssemblies = new System.Windows.Forms.ToolStrip();
            this.tsbtnAssemblyRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAssemblyViewError = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAssemblyReprocess = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAssemblyRemove = new System.Windows.Forms.ToolStripButton();
            this.tpAssemblies2 = new System.Windows.Forms.TabPage();
            this.dgvAssemblies2 = new System.Windows.Forms.DataGridView();
            this.colAssembly2Status = new System.Windows.Forms.DataGridViewImageColumn();
            this.colAssembly2InstanceNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssembly2Report = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssembly2DateScanned = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssembly2NumberOfAttempts = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAssembly2HasErrors = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbtnAssemblies2Refresh = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAssemblies2ViewError = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAssemblies2Reprocess = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAssemblies2Remove = new System.Windows.Forms.ToolStripButton();
            this.tpParts = new System.Windows.Forms.TabPage();
            this.dgvParts = new System.Windows.Forms.DataGridView();
            this.colPartStatus = new System.Windows.Forms.DataGridViewImageColumn();
            this.colPartSequenceNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPartReport = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPartDateScanned = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPartNumberOfAttempts = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPartHasErrors = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tsParts = new System.Windows.Forms.ToolStrip();
            this.tsbtnPartRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPartViewError = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPartReprocess = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPartRemove = new System.Windows.Forms.ToolStripButton();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnClose = new System.Windows.Forms.Button();
            this.pnlMain = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.dgvWorkOrders)).BeginInit();
            this.tabQueues.SuspendLayout();
            this.tpWorkOrders.SuspendLayout();
            this.pnlWorkOrdersGrid.SuspendLayout();
            this.tsWorkOrders.SuspendLayout();
            this.tpShipments.SuspendLayout();
            this.pnlShipmentsGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvShipment)).BeginInit();
            this.tsShipments.SuspendLayout();
            this.tpSalesOrders.SuspendLayout();
            this.pnlSalesOrdersGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvSalesOrders)).BeginInit();
            this.tsSalesOrders.SuspendLayout();
            this.tpAssemblies.SuspendLayout();
            this.pnlAssembliesMain.SuspendLayout();
            this.pnlAssembliesGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblies)).BeginInit();
            this.tsAssemblies.SuspendLayout();
            this.tpAssemblies2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblies2)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.tpParts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParts)).BeginInit();
            this.tsParts.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvWorkOrders
            // 
            this.dgvWorkOrders.AllowUserToAddRows = false;
            this.dgvWorkOrders.AllowUserToDeleteRows = false;
            this.dgvWorkOrders.AllowUserToResizeRows = false;
            this.dgvWorkOrders.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvWorkOrders.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvWorkOrders.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvWorkOrders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvWorkOrders.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colStatus,
            this.colWorkOrder,
            this.colChildAssm,
            this.colWorkOrderReport,
            this.colDateScanned,
            this.colNumAttempts,
            this.colWOHasErrors});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvWorkOrders.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvWorkOrders.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvWorkOrders.Location = new System.Drawing.Point(0, 0);
            this.dgvWorkOrders.Name = "dgvWorkOrders";
            this.dgvWorkOrders.ReadOnly = true;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvWorkOrders.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvWorkOrders.RowHeadersVisible = false;
            this.dgvWorkOrders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvWorkOrders.Size = new System.Drawing.Size(785, 289);
            this.dgvWorkOrders.TabIndex = 0;
            this.dgvWorkOrders.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWorkOrders_CellContentClick);
            // 
            // colStatus
            // 
            this.colStatus.HeaderText = "Status";
            this.colStatus.Name = "colStatus";
            this.colStatus.ReadOnly = true;
            this.colStatus.Width = 52;
            // 
            // colWorkOrder
            // 
            this.colWorkOrder.HeaderText = "WO #";
            this.colWorkOrder.Name = "colWorkOrder";
            this.colWorkOrder.ReadOnly = true;
            this.colWorkOrder.Width = 132;
            // 
            // colChildAssm
            // 
            this.colChildAssm.HeaderText = "Updating Child Assemblies?";
            this.colChildAssm.Name = "colChildAssm";
            this.colChildAssm.ReadOnly = true;
            this.colChildAssm.Width = 176;
            // 
            // colWorkOrderReport
            // 
            this.colWorkOrderReport.HeaderText = "Report";
            this.colWorkOrderReport.Name = "colWorkOrderReport";
            this.colWorkOrderReport.ReadOnly = true;
            // 
            // colDateScanned
            // 
            this.colDateScanned.HeaderText = "Date Scanned";
            this.colDateScanned.Name = "colDateScanned";
            this.colDateScanned.ReadOnly = true;
            this.colDateScanned.Width = 120;
            // 
            // colNumAttempts
            // 
            this.colNumAttempts.HeaderText = "Number of Attempts";
            this.colNumAttempts.Name = "colNumAttempts";
            this.colNumAttempts.ReadOnly = true;
            this.colNumAttempts.Width = 106;
            // 
            // colWOHasErrors
            // 
            this.colWOHasErrors.HeaderText = "Has Errors?";
            this.colWOHasErrors.Name = "colWOHasErrors";
            this.colWOHasErrors.ReadOnly = true;
            this.colWOHasErrors.Width = 90;
            // 
            // tabQueues
            // 
            this.tabQueues.Controls.Add(this.tpWorkOrders);
            this.tabQueues.Controls.Add(this.tpShipments);
            this.tabQueues.Controls.Add(this.tpSalesOrders);
            this.tabQueues.Controls.Add(this.tpAssemblies);
            this.tabQueues.Controls.Add(this.tpAssemblies2);
            this.tabQueues.Controls.Add(this.tpParts);
            this.tabQueues.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabQueues.Location = new System.Drawing.Point(0, 0);
            this.tabQueues.Name = "tabQueues";
            this.tabQueues.SelectedIndex = 0;
            this.tabQueues.Size = new System.Drawing.Size(799, 346);
            this.tabQueues.TabIndex = 1;
            // 
            // tpWorkOrders
            // 
            this.tpWorkOrders.Controls.Add(this.pnlWorkOrdersGrid);
            this.tpWorkOrders.Controls.Add(this.tsWorkOrders);
            this.tpWorkOrders.Location = new System.Drawing.Point(4, 22);
            this.tpWorkOrders.Name = "tpWorkOrders";
            this.tpWorkOrders.Padding = new System.Windows.Forms.Padding(3);
            this.tpWorkOrders.Size = new System.Drawing.Size(791, 320);
            this.tpWorkOrders.TabIndex = 0;
            this.tpWorkOrders.Text = "Work Orders";
            this.tpWorkOrders.UseVisualStyleBackColor = true;
            // 
            // pnlWorkOrdersGrid
            // 
            this.pnlWorkOrdersGrid.Controls.Add(this.dgvWorkOrders);
            this.pnlWorkOrdersGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlWorkOrdersGrid.Location = new System.Drawing.Point(3, 28);
            this.pnlWorkOrdersGrid.Name = "pnlWorkOrdersGrid";
            this.pnlWorkOrdersGrid.Size = new System.Drawing.Size(785, 289);
            this.pnlWorkOrdersGrid.TabIndex = 2;
            // 
            // tsWorkOrders
            // 
            this.tsWorkOrders.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsWorkOrders.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnWORefresh,
            this.btnWOViewError,
            this.btnWOReprocess,
            this.btnWORemove});
            this.tsWorkOrders.Location = new System.Drawing.Point(3, 3);
            this.tsWorkOrders.Name = "tsWorkOrders";
            this.tsWorkOrders.Size = new System.Drawing.Size(785, 25);
            this.tsWorkOrders.TabIndex = 1;
            this.tsWorkOrders.Text = "tsWorkOrders";
            // 
            // btnWORefresh
            // 
            this.btnWORefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.btnWORefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnWORefresh.Name = "btnWORefresh";
            this.btnWORefresh.Size = new System.Drawing.Size(66, 22);
            this.btnWORefresh.Text = "Refresh";
            this.btnWORefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // btnWOViewError
            // 
            this.btnWOViewError.Enabled = false;
            this.btnWOViewError.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPWarning;
            this.btnWOViewError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnWOViewError.Name = "btnWOViewError";
            this.btnWOViewError.Size = new System.Drawing.Size(80, 22);
            this.btnWOViewError.Text = "View Error";
            this.btnWOViewError.Click += new System.EventHandler(this.btnWOViewError_Click);
            // 
            // btnWOReprocess
            // 
            this.btnWOReprocess.Enabled = false;
            this.btnWOReprocess.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRework;
            this.btnWOReprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnWOReprocess.Name = "btnWOReprocess";
            this.btnWOReprocess.Size = new System.Drawing.Size(80, 22);
            this.btnWOReprocess.Text = "Reprocess";
            this.btnWOReprocess.Click += new System.EventHandler(this.btnWOReprocess_Click);
            // 
            // btnWORemove
            // 
            this.btnWORemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.btnWORemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnWORemove.Name = "btnWORemove";
            this.btnWORemove.Size = new System.Drawing.Size(70, 22);
            this.btnWORemove.Text = "Remove";
            this.btnWORemove.Click += new System.EventHandler(this.btnWORemove_Click);
            // 
            // tpShipments
            // 
            this.tpShipments.Controls.Add(this.pnlShipmentsGrid);
            this.tpShipments.Controls.Add(this.tsShipments);
            this.tpShipments.Location = new System.Drawing.Point(4, 22);
            this.tpShipments.Name = "tpShipments";
            this.tpShipments.Padding = new System.Windows.Forms.Padding(3);
            this.tpShipments.Size = new System.Drawing.Size(791, 320);
            this.tpShipments.TabIndex = 1;
            this.tpShipments.Text = "Shipments";
            this.tpShipments.UseVisualStyleBackColor = true;
            // 
            // pnlShipmentsGrid
            // 
            this.pnlShipmentsGrid.Controls.Add(this.dgvShipment);
            this.pnlShipmentsGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlShipmentsGrid.Location = new System.Drawing.Point(3, 28);
            this.pnlShipmentsGrid.Name = "pnlShipmentsGrid";
            this.pnlShipmentsGrid.Size = new System.Drawing.Size(785, 289);
            this.pnlShipmentsGrid.TabIndex = 3;
            // 
            // dgvShipment
            // 
            this.dgvShipment.AllowUserToAddRows = false;
            this.dgvShipment.AllowUserToDeleteRows = false;
            this.dgvShipment.AllowUserToResizeRows = false;
            this.dgvShipment.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvShipment.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvShipment.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvShipment.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colShipStatus,
            this.colShipNumber,
            this.colShipUpdateChildAssm,
            this.colShipDateAdded,
            this.colShipNumAttempts,
            this.colShipHasErrors});
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvShipment.DefaultCellStyle = dataGridViewCellStyle5;
            this.dgvShipment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvShipment.Location = new System.Drawing.Point(0, 0);
            this.dgvShipment.Name = "dgvShipment";
            this.dgvShipment.ReadOnly = true;
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvShipment.RowHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgvShipment.RowHeadersVisible = false;
            this.dgvShipment.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvShipment.Size = new System.Drawing.Size(785, 289);
            this.dgvShipment.TabIndex = 2;
            this.dgvShipment.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvShipment_CellContentClick);
            // 
            // colShipStatus
            // 
            this.colShipStatus.HeaderText = "Status";
            this.colShipStatus.Name = "colShipStatus";
            this.colShipStatus.ReadOnly = true;
            this.colShipStatus.Width = 52;
            // 
            // colShipNumber
            // 
            this.colShipNumber.HeaderText = "Shipment #";
            this.colShipNumber.Name = "colShipNumber";
            this.colShipNumber.ReadOnly = true;
            this.colShipNumber.Width = 132;
            // 
            // colShipUpdateChildAssm
            // 
            this.colShipUpdateChildAssm.HeaderText = "Updating Child Assemblies?";
            this.colShipUpdateChildAssm.Name = "colShipUpdateChildAssm";
            this.colShipUpdateChildAssm.ReadOnly = true;
            this.colShipUpdateChildAssm.Width = 176;
            // 
            // colShipDateAdded
            // 
            this.colShipDateAdded.HeaderText = "Date Added";
            this.colShipDateAdded.Name = "colShipDateAdded";
            this.colShipDateAdded.ReadOnly = true;
            this.colShipDateAdded.Width = 113;
            // 
            // colShipNumAttempts
            // 
            this.colShipNumAttempts.HeaderText = "Number of Attempts";
            this.colShipNumAttempts.Name = "colShipNumAttempts";
            this.colShipNumAttempts.ReadOnly = true;
            this.colShipNumAttempts.Width = 114;
            // 
            // colShipHasErrors
            // 
            this.colShipHasErrors.HeaderText = "Has Errors?";
            this.colShipHasErrors.Name = "colShipHasErrors";
            this.colShipHasErrors.ReadOnly = true;
            this.colShipHasErrors.Width = 90;
            // 
            // tsShipments
            // 
            this.tsShipments.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsShipments.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnShipRefresh,
            this.btnShipmentViewError,
            this.btnShipmentReprocess,
            this.btnShipmentRemove});
            this.tsShipments.Location = new System.Drawing.Point(3, 3);
            this.tsShipments.Name = "tsShipments";
            this.tsShipments.Size = new System.Drawing.Size(785, 25);
            this.tsShipments.TabIndex = 2;
            this.tsShipments.Text = "toolStrip1";
            // 
            // btnShipRefresh
            // 
            this.btnShipRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.btnShipRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShipRefresh.Name = "btnShipRefresh";
            this.btnShipRefresh.Size = new System.Drawing.Size(66, 22);
            this.btnShipRefresh.Text = "Refresh";
            this.btnShipRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // btnShipmentViewError
            // 
            this.btnShipmentViewError.Enabled = false;
            this.btnShipmentViewError.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPWarning;
            this.btnShipmentViewError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShipmentViewError.Name = "btnShipmentViewError";
            this.btnShipmentViewError.Size = new System.Drawing.Size(80, 22);
            this.btnShipmentViewError.Text = "View Error";
            this.btnShipmentViewError.Click += new System.EventHandler(this.btnShipmentViewError_Click);
            // 
            // btnShipmentReprocess
            // 
            this.btnShipmentReprocess.Enabled = false;
            this.btnShipmentReprocess.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRework;
            this.btnShipmentReprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShipmentReprocess.Name = "btnShipmentReprocess";
            this.btnShipmentReprocess.Size = new System.Drawing.Size(80, 22);
            this.btnShipmentReprocess.Text = "Reprocess";
            this.btnShipmentReprocess.Click += new System.EventHandler(this.btnShipmentReprocess_Click);
            // 
            // btnShipmentRemove
            // 
            this.btnShipmentRemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.btnShipmentRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShipmentRemove.Name = "btnShipmentRemove";
            this.btnShipmentRemove.Size = new System.Drawing.Size(70, 22);
            this.btnShipmentRemove.Text = "Remove";
            this.btnShipmentRemove.Click += new System.EventHandler(this.btnShipmentRemove_Click);
            // 
            // tpSalesOrders
            // 
            this.tpSalesOrders.Controls.Add(this.pnlSalesOrdersGrid);
            this.tpSalesOrders.Controls.Add(this.tsSalesOrders);
            this.tpSalesOrders.Location = new System.Drawing.Point(4, 22);
            this.tpSalesOrders.Name = "tpSalesOrders";
            this.tpSalesOrders.Padding = new System.Windows.Forms.Padding(3);
            this.tpSalesOrders.Size = new System.Drawing.Size(791, 320);
            this.tpSalesOrders.TabIndex = 2;
            this.tpSalesOrders.Text = "Sales Orders";
            this.tpSalesOrders.UseVisualStyleBackColor = true;
            // 
            // pnlSalesOrdersGrid
            // 
            this.pnlSalesOrdersGrid.Controls.Add(this.dgvSalesOrders);
            this.pnlSalesOrdersGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSalesOrdersGrid.Location = new System.Drawing.Point(3, 28);
            this.pnlSalesOrdersGrid.Name = "pnlSalesOrdersGrid";
            this.pnlSalesOrdersGrid.Size = new System.Drawing.Size(785, 289);
            this.pnlSalesOrdersGrid.TabIndex = 5;
            // 
            // dgvSalesOrders
            // 
            this.dgvSalesOrders.AllowUserToAddRows = false;
            this.dgvSalesOrders.AllowUserToDeleteRows = false;
            this.dgvSalesOrders.AllowUserToResizeRows = false;
            this.dgvSalesOrders.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvSalesOrders.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle7;
            this.dgvSalesOrders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvSalesOrders.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colSOStatus,
            this.colSONumber,
            this.colSOUpdateChildAssm,
            this.colSODateScanned,
            this.colSONumOfAttempts,
            this.colSOHasErrors});
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvSalesOrders.DefaultCellStyle = dataGridViewCellStyle8;
            this.dgvSalesOrders.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvSalesOrders.Location = new System.Drawing.Point(0, 0);
            this.dgvSalesOrders.Name = "dgvSalesOrders";
            this.dgvSalesOrders.ReadOnly = true;
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvSalesOrders.RowHeadersDefaultCellStyle = dataGridViewCellStyle9;
            this.dgvSalesOrders.RowHeadersVisible = false;
            this.dgvSalesOrders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvSalesOrders.Size = new System.Drawing.Size(785, 289);
            this.dgvSalesOrders.TabIndex = 4;
            this.dgvSalesOrders.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvSalesOrders_CellContentClick);
            // 
            // colSOStatus
            // 
            this.colSOStatus.HeaderText = "Status";
            this.colSOStatus.Name = "colSOStatus";
            this.colSOStatus.ReadOnly = true;
            this.colSOStatus.Width = 52;
            // 
            // colSONumber
            // 
            this.colSONumber.HeaderText = "SO #";
            this.colSONumber.Name = "colSONumber";
            this.colSONumber.ReadOnly = true;
            this.colSONumber.Width = 132;
            // 
            // colSOUpdateChildAssm
            // 
            this.colSOUpdateChildAssm.HeaderText = "Updating Child Assemblies?";
            this.colSOUpdateChildAssm.Name = "colSOUpdateChildAssm";
            this.colSOUpdateChildAssm.ReadOnly = true;
            this.colSOUpdateChildAssm.Width = 176;
            // 
            // colSODateScanned
            // 
            this.colSODateScanned.HeaderText = "Date Scanned";
            this.colSODateScanned.Name = "colSODateScanned";
            this.colSODateScanned.ReadOnly = true;
            this.colSODateScanned.Width = 113;
            // 
            // colSONumOfAttempts
            // 
            this.colSONumOfAttempts.HeaderText = "Number of Attempts";
            this.colSONumOfAttempts.Name = "colSONumOfAttempts";
            this.colSONumOfAttempts.ReadOnly = true;
            this.colSONumOfAttempts.Width = 114;
            // 
            // colSOHasErrors
            // 
            this.colSOHasErrors.HeaderText = "Has Errors?";
            this.colSOHasErrors.Name = "colSOHasErrors";
            this.colSOHasErrors.ReadOnly = true;
            this.colSOHasErrors.Width = 90;
            // 
            // tsSalesOrders
            // 
            this.tsSalesOrders.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsSalesOrders.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnSalesOrderRefresh,
            this.tsbtnSalesOrderViewError,
            this.tsbtnSalesOrderReprocess,
            this.tsbtnSalesOrderRemove});
            this.tsSalesOrders.Location = new System.Drawing.Point(3, 3);
            this.tsSalesOrders.Name = "tsSalesOrders";
            this.tsSalesOrders.Size = new System.Drawing.Size(785, 25);
            this.tsSalesOrders.TabIndex = 4;
            this.tsSalesOrders.Text = "toolStrip1";
            // 
            // tsbtnSalesOrderRefresh
            // 
            this.tsbtnSalesOrderRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbtnSalesOrderRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSalesOrderRefresh.Name = "tsbtnSalesOrderRefresh";
            this.tsbtnSalesOrderRefresh.Size = new System.Drawing.Size(66, 22);
            this.tsbtnSalesOrderRefresh.Text = "Refresh";
            this.tsbtnSalesOrderRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // tsbtnSalesOrderViewError
            // 
            this.tsbtnSalesOrderViewError.Enabled = false;
            this.tsbtnSalesOrderViewError.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPWarning;
            this.tsbtnSalesOrderViewError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSalesOrderViewError.Name = "tsbtnSalesOrderViewError";
            this.tsbtnSalesOrderViewError.Size = new System.Drawing.Size(80, 22);
            this.tsbtnSalesOrderViewError.Text = "View Error";
            this.tsbtnSalesOrderViewError.Click += new System.EventHandler(this.tsbtnSalesOrderViewError_Click);
            // 
            // tsbtnSalesOrderReprocess
            // 
            this.tsbtnSalesOrderReprocess.Enabled = false;
            this.tsbtnSalesOrderReprocess.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRework;
            this.tsbtnSalesOrderReprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSalesOrderReprocess.Name = "tsbtnSalesOrderReprocess";
            this.tsbtnSalesOrderReprocess.Size = new System.Drawing.Size(80, 22);
            this.tsbtnSalesOrderReprocess.Text = "Reprocess";
            this.tsbtnSalesOrderReprocess.Click += new System.EventHandler(this.tsbtnSalesOrderReprocess_Click);
            // 
            // tsbtnSalesOrderRemove
            // 
            this.tsbtnSalesOrderRemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbtnSalesOrderRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSalesOrderRemove.Name = "tsbtnSalesOrderRemove";
            this.tsbtnSalesOrderRemove.Size = new System.Drawing.Size(70, 22);
            this.tsbtnSalesOrderRemove.Text = "Remove";
            this.tsbtnSalesOrderRemove.Click += new System.EventHandler(this.tsbtnSalesOrderRemove_Click);
            // 
            // tpAssemblies
            // 
            this.tpAssemblies.Controls.Add(this.pnlAssembliesMain);
            this.tpAssemblies.Location = new System.Drawing.Point(4, 22);
            this.tpAssemblies.Name = "tpAssemblies";
            this.tpAssemblies.Padding = new System.Windows.Forms.Padding(3);
            this.tpAssemblies.Size = new System.Drawing.Size(791, 320);
            this.tpAssemblies.TabIndex = 3;
            this.tpAssemblies.Text = "Assemblies";
            this.tpAssemblies.UseVisualStyleBackColor = true;
            // 
            // pnlAssembliesMain
            // 
            this.pnlAssembliesMain.Controls.Add(this.pnlAssembliesGrid);
            this.pnlAssembliesMain.Controls.Add(this.tsAssemblies);
            this.pnlAssembliesMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAssembliesMain.Location = new System.Drawing.Point(3, 3);
            this.pnlAssembliesMain.Name = "pnlAssembliesMain";
            this.pnlAssembliesMain.Size = new System.Drawing.Size(785, 314);
            this.pnlAssembliesMain.TabIndex = 6;
            // 
            // pnlAssembliesGrid
            // 
            this.pnlAssembliesGrid.Controls.Add(this.dgvAssemblies);
            this.pnlAssembliesGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAssembliesGrid.Location = new System.Drawing.Point(0, 25);
            this.pnlAssembliesGrid.Name = "pnlAssembliesGrid";
            this.pnlAssembliesGrid.Size = new System.Drawing.Size(785, 289);
            this.pnlAssembliesGrid.TabIndex = 6;
            // 
            // dgvAssemblies
            // 
            this.dgvAssemblies.AllowUserToAddRows = false;
            this.dgvAssemblies.AllowUserToDeleteRows = false;
            this.dgvAssemblies.AllowUserToResizeRows = false;
            this.dgvAssemblies.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvAssemblies.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle10;
            this.dgvAssemblies.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvAssemblies.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colAssmStatus,
            this.colAssmSalesOrderNumber,
            this.colAssmWorkOrderNumber,
            this.colAssmDateScanned,
            this.colAssmNumberOfAttempts,
            this.colAssmHasErrors});
            dataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvAssemblies.DefaultCellStyle = dataGridViewCellStyle11;
            this.dgvAssemblies.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvAssemblies.Location = new System.Drawing.Point(0, 0);
            this.dgvAssemblies.Name = "dgvAssemblies";
            this.dgvAssemblies.ReadOnly = true;
            dataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvAssemblies.RowHeadersDefaultCellStyle = dataGridViewCellStyle12;
            this.dgvAssemblies.RowHeadersVisible = false;
            this.dgvAssemblies.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvAssemblies.Size = new System.Drawing.Size(785, 289);
            this.dgvAssemblies.TabIndex = 5;
            this.dgvAssemblies.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAssemblies_CellContentClick);
            // 
            // colAssmStatus
            // 
            this.colAssmStatus.HeaderText = "Status";
            this.colAssmStatus.Name = "colAssmStatus";
            this.colAssmStatus.ReadOnly = true;
            this.colAssmStatus.Width = 52;
            // 
            // colAssmSalesOrderNumber
            // 
            this.colAssmSalesOrderNumber.HeaderText = "SO #";
            this.colAssmSalesOrderNumber.Name = "colAssmSalesOrderNumber";
            this.colAssmSalesOrderNumber.ReadOnly = true;
            this.colAssmSalesOrderNumber.Width = 132;
            // 
            // colAssmWorkOrderNumber
            // 
            this.colAssmWorkOrderNumber.HeaderText = "WO #";
            this.colAssmWorkOrderNumber.Name = "colAssmWorkOrderNumber";
            this.colAssmWorkOrderNumber.ReadOnly = true;
            this.colAssmWorkOrderNumber.Width = 176;
            // 
            // colAssmDateScanned
            // 
            this.colAssmDateScanned.HeaderText = "Date Scanned";
            this.colAssmDateScanned.Name = "colAssmDateScanned";
            this.colAssmDateScanned.ReadOnly = true;
            this.colAssmDateScanned.Width = 113;
            // 
            // colAssmNumberOfAttempts
            // 
            this.colAssmNumberOfAttempts.HeaderText = "Number of Attempts";
            this.colAssmNumberOfAttempts.Name = "colAssmNumberOfAttempts";
            this.colAssmNumberOfAttempts.ReadOnly = true;
            this.colAssmNumberOfAttempts.Width = 114;
            // 
            // colAssmHasErrors
            // 
            this.colAssmHasErrors.HeaderText = "Has Errors?";
            this.colAssmHasErrors.Name = "colAssmHasErrors";
            this.colAssmHasErrors.ReadOnly = true;
            this.colAssmHasErrors.Width = 90;
            // 
            // tsAssemblies
            // 
            this.tsAssemblies.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsAssemblies.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAssemblyRefresh,
            this.tsbtnAssemblyViewError,
            this.tsbtnAssemblyReprocess,
            this.tsbtnAssemblyRemove});
            this.tsAssemblies.Location = new System.Drawing.Point(0, 0);
            this.tsAssemblies.Name = "tsAssemblies";
            this.tsAssemblies.Size = new System.Drawing.Size(785, 25);
            this.tsAssemblies.TabIndex = 5;
            this.tsAssemblies.Text = "toolStrip2";
            // 
            // tsbtnAssemblyRefresh
            // 
            this.tsbtnAssemblyRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbtnAssemblyRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblyRefresh.Name = "tsbtnAssemblyRefresh";
            this.tsbtnAssemblyRefresh.Size = new System.Drawing.Size(66, 22);
            this.tsbtnAssemblyRefresh.Text = "Refresh";
            this.tsbtnAssemblyRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // tsbtnAssemblyViewError
            // 
            this.tsbtnAssemblyViewError.Enabled = false;
            this.tsbtnAssemblyViewError.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPWarning;
            this.tsbtnAssemblyViewError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblyViewError.Name = "tsbtnAssemblyViewError";
            this.tsbtnAssemblyViewError.Size = new System.Drawing.Size(80, 22);
            this.tsbtnAssemblyViewError.Text = "View Error";
            this.tsbtnAssemblyViewError.Click += new System.EventHandler(this.tsbtnAssemblyViewError_Click);
            // 
            // tsbtnAssemblyReprocess
            // 
            this.tsbtnAssemblyReprocess.Enabled = false;
            this.tsbtnAssemblyReprocess.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRework;
            this.tsbtnAssemblyReprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblyReprocess.Name = "tsbtnAssemblyReprocess";
            this.tsbtnAssemblyReprocess.Size = new System.Drawing.Size(80, 22);
            this.tsbtnAssemblyReprocess.Text = "Reprocess";
            this.tsbtnAssemblyReprocess.Click += new System.EventHandler(this.tsbtnAssemblyReprocess_Click);
            // 
            // tsbtnAssemblyRemove
            // 
            this.tsbtnAssemblyRemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbtnAssemblyRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblyRemove.Name = "tsbtnAssemblyRemove";
            this.tsbtnAssemblyRemove.Size = new System.Drawing.Size(70, 22);
            this.tsbtnAssemblyRemove.Text = "Remove";
            this.tsbtnAssemblyRemove.Click += new System.EventHandler(this.tsbtnAssemblyRemove_Click);
            // 
            // tpAssemblies2
            // 
            this.tpAssemblies2.Controls.Add(this.dgvAssemblies2);
            this.tpAssemblies2.Controls.Add(this.toolStrip1);
            this.tpAssemblies2.Location = new System.Drawing.Point(4, 22);
            this.tpAssemblies2.Name = "tpAssemblies2";
            this.tpAssemblies2.Padding = new System.Windows.Forms.Padding(3);
            this.tpAssemblies2.Size = new System.Drawing.Size(791, 320);
            this.tpAssemblies2.TabIndex = 5;
            this.tpAssemblies2.Text = "Assemblies 2";
            this.tpAssemblies2.UseVisualStyleBackColor = true;
            // 
            // dgvAssemblies2
            // 
            this.dgvAssemblies2.AllowUserToAddRows = false;
            this.dgvAssemblies2.AllowUserToDeleteRows = false;
            this.dgvAssemblies2.AllowUserToResizeRows = false;
            this.dgvAssemblies2.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvAssemblies2.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle13;
            this.dgvAssemblies2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvAssemblies2.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colAssembly2Status,
            this.colAssembly2InstanceNumber,
            this.colAssembly2Report,
            this.colAssembly2DateScanned,
            this.colAssembly2NumberOfAttempts,
            this.colAssembly2HasErrors});
            dataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvAssemblies2.DefaultCellStyle = dataGridViewCellStyle14;
            this.dgvAssemblies2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvAssemblies2.Location = new System.Drawing.Point(3, 28);
            this.dgvAssemblies2.Name = "dgvAssemblies2";
            this.dgvAssemblies2.ReadOnly = true;
            dataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle15.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvAssemblies2.RowHeadersDefaultCellStyle = dataGridViewCellStyle15;
            this.dgvAssemblies2.RowHeadersVisible = false;
            this.dgvAssemblies2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvAssemblies2.Size = new System.Drawing.Size(785, 289);
            this.dgvAssemblies2.TabIndex = 8;
            this.dgvAssemblies2.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAssemblies2_CellContentClick);
            // 
            // colAssembly2Status
            // 
            this.colAssembly2Status.HeaderText = "Status";
            this.colAssembly2Status.Name = "colAssembly2Status";
            this.colAssembly2Status.ReadOnly = true;
            this.colAssembly2Status.Width = 52;
            // 
            // colAssembly2InstanceNumber
            // 
            this.colAssembly2InstanceNumber.HeaderText = "Instance #";
            this.colAssembly2InstanceNumber.Name = "colAssembly2InstanceNumber";
            this.colAssembly2InstanceNumber.ReadOnly = true;
            this.colAssembly2InstanceNumber.Width = 176;
            // 
            // colAssembly2Report
            // 
            this.colAssembly2Report.HeaderText = "Report";
            this.colAssembly2Report.Name = "colAssembly2Report";
            this.colAssembly2Report.ReadOnly = true;
            // 
            // colAssembly2DateScanned
            // 
            this.colAssembly2DateScanned.HeaderText = "Date Scanned";
            this.colAssembly2DateScanned.Name = "colAssembly2DateScanned";
            this.colAssembly2DateScanned.ReadOnly = true;
            this.colAssembly2DateScanned.Width = 113;
            // 
            // colAssembly2NumberOfAttempts
            // 
            this.colAssembly2NumberOfAttempts.HeaderText = "Number of Attempts";
            this.colAssembly2NumberOfAttempts.Name = "colAssembly2NumberOfAttempts";
            this.colAssembly2NumberOfAttempts.ReadOnly = true;
            this.colAssembly2NumberOfAttempts.Width = 114;
            // 
            // colAssembly2HasErrors
            // 
            this.colAssembly2HasErrors.HeaderText = "Has Errors?";
            this.colAssembly2HasErrors.Name = "colAssembly2HasErrors";
            this.colAssembly2HasErrors.ReadOnly = true;
            this.colAssembly2HasErrors.Width = 90;
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAssemblies2Refresh,
            this.tsbtnAssemblies2ViewError,
            this.tsbtnAssemblies2Reprocess,
            this.tsbtnAssemblies2Remove});
            this.toolStrip1.Location = new System.Drawing.Point(3, 3);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(785, 25);
            this.toolStrip1.TabIndex = 7;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tsbtnAssemblies2Refresh
            // 
            this.tsbtnAssemblies2Refresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbtnAssemblies2Refresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblies2Refresh.Name = "tsbtnAssemblies2Refresh";
            this.tsbtnAssemblies2Refresh.Size = new System.Drawing.Size(66, 22);
            this.tsbtnAssemblies2Refresh.Text = "Refresh";
            this.tsbtnAssemblies2Refresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // tsbtnAssemblies2ViewError
            // 
            this.tsbtnAssemblies2ViewError.Enabled = false;
            this.tsbtnAssemblies2ViewError.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPWarning;
            this.tsbtnAssemblies2ViewError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblies2ViewError.Name = "tsbtnAssemblies2ViewError";
            this.tsbtnAssemblies2ViewError.Size = new System.Drawing.Size(80, 22);
            this.tsbtnAssemblies2ViewError.Text = "View Error";
            this.tsbtnAssemblies2ViewError.Click += new System.EventHandler(this.tsbtnAssemblies2ViewErrors_Click);
            // 
            // tsbtnAssemblies2Reprocess
            // 
            this.tsbtnAssemblies2Reprocess.Enabled = false;
            this.tsbtnAssemblies2Reprocess.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRework;
            this.tsbtnAssemblies2Reprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblies2Reprocess.Name = "tsbtnAssemblies2Reprocess";
            this.tsbtnAssemblies2Reprocess.Size = new System.Drawing.Size(80, 22);
            this.tsbtnAssemblies2Reprocess.Text = "Reprocess";
            this.tsbtnAssemblies2Reprocess.Click += new System.EventHandler(this.tsbtnAssemblies2Reprocess_Click);
            // 
            // tsbtnAssemblies2Remove
            // 
            this.tsbtnAssemblies2Remove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbtnAssemblies2Remove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAssemblies2Remove.Name = "tsbtnAssemblies2Remove";
            this.tsbtnAssemblies2Remove.Size = new System.Drawing.Size(70, 22);
            this.tsbtnAssemblies2Remove.Text = "Remove";
            this.tsbtnAssemblies2Remove.Click += new System.EventHandler(this.tsbtnAssemblies2Remove_Click);
            // 
            // tpParts
            // 
            this.tpParts.Controls.Add(this.dgvParts);
            this.tpParts.Controls.Add(this.tsParts);
            this.tpParts.Location = new System.Drawing.Point(4, 22);
            this.tpParts.Name = "tpParts";
            this.tpParts.Padding = new System.Windows.Forms.Padding(3);
            this.tpParts.Size = new System.Drawing.Size(791, 320);
            this.tpParts.TabIndex = 4;
            this.tpParts.Text = "Parts";
            this.tpParts.UseVisualStyleBackColor = true;
            // 
            // dgvParts
            // 
            this.dgvParts.AllowUserToAddRows = false;
            this.dgvParts.AllowUserToDeleteRows = false;
            this.dgvParts.AllowUserToResizeRows = false;
            this.dgvParts.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle16.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvParts.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle16;
            this.dgvParts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvParts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colPartStatus,
            this.colPartSequenceNumber,
            this.colPartReport,
            this.colPartDateScanned,
            this.colPartNumberOfAttempts,
            this.colPartHasErrors});
            dataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle17.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvParts.DefaultCellStyle = dataGridViewCellStyle17;
            this.dgvParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvParts.Location = new System.Drawing.Point(3, 28);
            this.dgvParts.Name = "dgvParts";
            this.dgvParts.ReadOnly = true;
            dataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle18.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvParts.RowHeadersDefaultCellStyle = dataGridViewCellStyle18;
            this.dgvParts.RowHeadersVisible = false;
            this.dgvParts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvParts.Size = new System.Drawing.Size(785, 289);
            this.dgvParts.TabIndex = 6;
            this.dgvParts.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvParts_CellContentClick);
            // 
            // colPartStatus
            // 
            this.colPartStatus.HeaderText = "Status";
            this.colPartStatus.Name = "colPartStatus";
            this.colPartStatus.ReadOnly = true;
            this.colPartStatus.Width = 52;
            // 
            // colPartSequenceNumber
            // 
            this.colPartSequenceNumber.HeaderText = "Sequence #";
            this.colPartSequenceNumber.Name = "colPartSequenceNumber";
            this.colPartSequenceNumber.ReadOnly = true;
            this.colPartSequenceNumber.Width = 176;
            // 
            // colPartReport
            // 
            this.colPartReport.HeaderText = "Report";
            this.colPartReport.Name = "colPartReport";
            this.colPartReport.ReadOnly = true;
            // 
            // colPartDateScanned
            // 
            this.colPartDateScanned.HeaderText = "Date Scanned";
            this.colPartDateScanned.Name = "colPartDateScanned";
            this.colPartDateScanned.ReadOnly = true;
            this.colPartDateScanned.Width = 113;
            // 
            // colPartNumberOfAttempts
            // 
            this.colPartNumberOfAttempts.HeaderText = "Number of Attempts";
            this.colPartNumberOfAttempts.Name = "colPartNumberOfAttempts";
            this.colPartNumberOfAttempts.ReadOnly = true;
            this.colPartNumberOfAttempts.Width = 114;
            // 
            // colPartHasErrors
            // 
            this.colPartHasErrors.HeaderText = "Has Errors?";
            this.colPartHasErrors.Name = "colPartHasErrors";
            this.colPartHasErrors.ReadOnly = true;
            this.colPartHasErrors.Width = 90;
            // 
            // tsParts
            // 
            this.tsParts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsParts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnPartRefresh,
            this.tsbtnPartViewError,
            this.tsbtnPartReprocess,
            this.tsbtnPartRemove});
            this.tsParts.Location = new System.Drawing.Point(3, 3);
            this.tsParts.Name = "tsParts";
            this.tsParts.Size = new System.Drawing.Size(785, 25);
            this.tsParts.TabIndex = 3;
            this.tsParts.Text = "toolStrip1";
            // 
            // tsbtnPartRefresh
            // 
            this.tsbtnPartRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbtnPartRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPartRefresh.Name = "tsbtnPartRefresh";
            this.tsbtnPartRefresh.Size = new System.Drawing.Size(66, 22);
            this.tsbtnPartRefresh.Text = "Refresh";
            this.tsbtnPartRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // tsbtnPartViewError
            // 
            this.tsbtnPartViewError.Enabled = false;
            this.tsbtnPartViewError.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPWarning;
            this.tsbtnPartViewError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPartViewError.Name = "tsbtnPartViewError";
            this.tsbtnPartViewError.Size = new System.Drawing.Size(80, 22);
            this.tsbtnPartViewError.Text = "View Error";
            this.tsbtnPartViewError.Click += new System.EventHandler(this.tsbtnPartViewError_Click);
            // 
            // tsbtnPartReprocess
            // 
            this.tsbtnPartReprocess.Enabled = false;
            this.tsbtnPartReprocess.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRework;
            this.tsbtnPartReprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPartReprocess.Name = "tsbtnPartReprocess";
            this.tsbtnPartReprocess.Size = new System.Drawing.Size(80, 22);
            this.tsbtnPartReprocess.Text = "Reprocess";
            this.tsbtnPartReprocess.Click += new System.EventHandler(this.tsbtnPartReprocess_Click);
            // 
            // tsbtnPartRemove
            // 
            this.tsbtnPartRemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbtnPartRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPartRemove.Name = "tsbtnPartRemove";
            this.tsbtnPartRemove.Size = new System.Drawing.Size(70, 22);
            this.tsbtnPartRemove.Text = "Remove";
            this.tsbtnPartRemove.Click += new System.EventHandler(this.tsbtnPartRemove_Click);
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnClose);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 346);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(799, 30);
            this.pnlBottom.TabIndex = 2;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(720, 3);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = "&Close";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.tabQueues);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(799, 346);
            this.pnlMain.TabIndex = 3;
            // 
            // FormMonitorCompleteQueue
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(799, 376);
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnlBottom);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(712, 412);
            this.Name = "FormMonitorCompleteQueue";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Monitor Completion Queue";
            ((System.ComponentModel.ISupportInitialize)(this.dgvWorkOrders)).EndInit();
            this.tabQueues.ResumeLayout(false);
            this.tpWorkOrders.ResumeLayout(false);
            this.tpWorkOrders.PerformLayout();
            this.pnlWorkOrdersGrid.ResumeLayout(false);
            this.tsWorkOrders.ResumeLayout(false);
            this.tsWorkOrders.PerformLayout();
            this.tpShipments.ResumeLayout(false);
            this.tpShipments.PerformLayout();
            this.pnlShipmentsGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvShipment)).EndInit();
            this.tsShipments.ResumeLayout(false);
            this.tsShipments.PerformLayout();
            this.tpSalesOrders.ResumeLayout(false);
            this.tpSalesOrders.PerformLayout();
            this.pnlSalesOrdersGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvSalesOrders)).EndInit();
            this.tsSalesOrders.ResumeLayout(false);
            this.tsSalesOrders.PerformLayout();
            this.tpAssemblies.ResumeLayout(false);
            this.pnlAssembliesMain.ResumeLayout(false);
            this.pnlAssembliesMain.PerformLayout();
            this.pnlAssembliesGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblies)).EndInit();
            this.tsAssemblies.ResumeLayout(false);
            this.tsAssemblies.PerformLayout();
            this.tpAssemblies2.ResumeLayout(false);
            this.tpAssemblies2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblies2)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.tpParts.ResumeLayout(false);
            this.tpParts.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParts)).EndInit();
            this.tsParts.ResumeLayout(false);
            this.tsParts.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dgvWorkOrders;
        private System.Windows.Forms.TabControl tabQueues;
        private System.Windows.Forms.TabPage tpWorkOrders;
        private System.Windows.Forms.TabPage tpShipments;
        private System.Windows.Forms.ToolStrip tsWorkOrders;
        private System.Windows.Forms.ToolStripButton btnWOViewError;
        private System.Windows.Forms.ToolStripButton btnWOReprocess;
        private System.Windows.Forms.ToolStripButton btnWORemove;
        private System.Windows.Forms.ToolStrip tsShipments;
        private System.Windows.Forms.ToolStripButton btnShipmentViewError;
        private System.Windows.Forms.ToolStripButton btnShipmentReprocess;
        private System.Windows.Forms.ToolStripButton btnShipmentRemove;
        private System.Windows.Forms.ToolStripButton btnWORefresh;
        private System.Windows.Forms.ToolStripButton btnShipRefresh;
        private System.Windows.Forms.TabPage tpSalesOrders;
        private System.Windows.Forms.Panel pnlSalesOrdersGrid;
        private System.Windows.Forms.DataGridView dgvSalesOrders;
        private System.Windows.Forms.ToolStrip tsSalesOrders;
        private System.Windows.Forms.ToolStripButton tsbtnSalesOrderRefresh;
        private System.Windows.Forms.ToolStripButton tsbtnSalesOrderViewError;
        private System.Windows.Forms.ToolStripButton tsbtnSalesOrderReprocess;
        private System.Windows.Forms.ToolStripButton tsbtnSalesOrderRemove;
        private System.Windows.Forms.Panel pnlShipmentsGrid;
        private System.Windows.Forms.DataGridView dgvShipment;
        private System.Windows.Forms.DataGridViewImageColumn colShipStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn colShipNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colShipUpdateChildAssm;
        private System.Windows.Forms.DataGridViewTextBoxColumn colShipDateAdded;
        private System.Windows.Forms.DataGridViewTextBoxColumn colShipNumAttempts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colShipHasErrors;
        private System.Windows.Forms.DataGridViewImageColumn colSOStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn colSONumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colSOUpdateChildAssm;
        private System.Windows.Forms.DataGridViewTextBoxColumn colSODateScanned;
        private System.Windows.Forms.DataGridViewTextBoxColumn colSONumOfAttempts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colSOHasErrors;
        private System.Windows.Forms.Panel pnlWorkOrdersGrid;
        private System.Windows.Forms.TabPage tpAssemblies;
        private System.Windows.Forms.Panel pnlAssembliesMain;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.ToolStrip tsAssemblies;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblyRefresh;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblyViewError;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblyReprocess;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblyRemove;
        private System.Windows.Forms.Panel pnlAssembliesGrid;
        private System.Windows.Forms.DataGridView dgvAssemblies;
        private System.Windows.Forms.DataGridViewImageColumn colAssmStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssmSalesOrderNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssmWorkOrderNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssmDateScanned;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssmNumberOfAttempts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssmHasErrors;
        private System.Windows.Forms.TabPage tpParts;
        private System.Windows.Forms.DataGridView dgvParts;
        private System.Windows.Forms.ToolStrip tsParts;
        private System.Windows.Forms.ToolStripButton tsbtnPartRefresh;
        private System.Windows.Forms.ToolStripButton tsbtnPartViewError;
        private System.Windows.Forms.ToolStripButton tsbtnPartReprocess;
        private System.Windows.Forms.ToolStripButton tsbtnPartRemove;
        private System.Windows.Forms.DataGridViewImageColumn colPartStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPartSequenceNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPartReport;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPartDateScanned;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPartNumberOfAttempts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPartHasErrors;
        private System.Windows.Forms.DataGridViewImageColumn colStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWorkOrder;
        private System.Windows.Forms.DataGridViewTextBoxColumn colChildAssm;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWorkOrderReport;
        private System.Windows.Forms.DataGridViewTextBoxColumn colDateScanned;
        private System.Windows.Forms.DataGridViewTextBoxColumn colNumAttempts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOHasErrors;
        private System.Windows.Forms.TabPage tpAssemblies2;
        private System.Windows.Forms.DataGridView dgvAssemblies2;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblies2Refresh;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblies2ViewError;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblies2Reprocess;
        private System.Windows.Forms.ToolStripButton tsbtnAssemblies2Remove;
        private System.Windows.Forms.DataGridViewImageColumn colAssembly2Status;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssembly2InstanceNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssembly2Report;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssembly2DateScanned;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssembly2NumberOfAttempts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAssembly2HasErrors;
    }
}
