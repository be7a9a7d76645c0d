namespace TrackPointMaintenance
{
    partial class ParadigmPlusPartsControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ToolStripContainer tsContainerParadigmPlusParts;
        private System.Windows.Forms.DataGridView dgvParadigmPlusParts;
        private System.Windows.Forms.ContextMenuStrip cmsParadigmPlusParts;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
        private System.Windows.Forms.ToolStrip tsParadigmPlusParts;
        private System.Windows.Forms.ToolStripButton tsbtnCopyParadigmPlusParts;
        private System.Windows.Forms.ToolStripButton tsbtnPasteParadigmPlusParts;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton tsbtnSelectAllParadigmPlusParts;
        private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
        private System.Windows.Forms.ToolStrip tsFilters;
        private System.Windows.Forms.ToolStripLabel tslblFilters;
        private System.Windows.Forms.ToolStripLabel tslblPartNumber;
        private System.Windows.Forms.ToolStripTextBox tstxtPartNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPartNumber;
        private System.Windows.Forms.DataGridViewComboBoxColumn chPartsTreePartNumber;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chActive;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chAvailableForPartsOnlyDealers;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chAllowsCutLength;
        private System.Windows.Forms.DataGridViewTextBoxColumn chExtendedDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCompany;
        private System.Windows.Forms.DataGridViewComboBoxColumn chBrand;
        private System.Windows.Forms.DataGridViewComboBoxColumn chCatalog;
        private System.Windows.Forms.DataGridViewComboBoxColumn chProduct;
        private System.Windows.Forms.DataGridViewComboBoxColumn chStyleShape;
        private System.Windows.Forms.DataGridViewTextBoxColumn chResellUOM;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCutLengthUOM;
        private System.Windows.Forms.DataGridViewTextBoxColumn chListPrice;
        private System.Windows.Forms.DataGridViewTextBoxColumn chListPriceAdder;
        private System.Windows.Forms.DataGridViewComboBoxColumn chPricingUOMSource;
        private TormeVex.CalendarColumn chAvailableDate;
        private TormeVex.CalendarColumn chEndMfgDate;
        private TormeVex.CalendarColumn chObsoleteDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn chShippingClass;
        private System.Windows.Forms.DataGridViewTextBoxColumn chShippingQuantity;
        private System.Windows.Forms.DataGridViewComboBoxColumn chDiscountName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chNodeString;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDetailedImageFileName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chLineImageFilename;
        private System.Windows.Forms.DataGridViewTextBoxColumn chReplacementPart;
        private System.Windows.Forms.DataGridViewTextBoxColumn chReplacementPartNote;
        private System.Windows.Forms.DataGridViewTextBoxColumn chExplodedDrawingViewName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chExplodedDrawingViewDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDrawingViewGrouping;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBubble;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBubbleItems;
        private System.Windows.Forms.DataGridViewTextBoxColumn chWidth;
        private System.Windows.Forms.DataGridViewTextBoxColumn chHeight;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDepth;
        private System.Windows.Forms.DataGridViewTextBoxColumn chWeight;
        private System.Windows.Forms.DataGridViewTextBoxColumn chStockLength;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDXFFilename;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPPXFilename;
        private System.Windows.Forms.DataGridViewComboBoxColumn cboDiscountCodeName;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (m_oTrackPointData != null)
            {
                m_oTrackPointData.Tables["ParadigmPlusParts_Parts"].TableNewRow -= new System.Data.DataTableNewRowEventHandler(ParadigmPlusPartsControl_TableNewRow);
            }

            if (tstxtPartNumber != null)
            {
                this.tstxtPartNumber.TextChanged -= new System.EventHandler(this.tstxtPartNumber_TextChanged);
                this.tstxtPartNumber.Dispose();
            }

            if (m_bFilterByItemMaster && m_bsParadigmPlusParts != null)
            {
                m_bsParadigmPlusParts.CurrentChanged -= new System.EventHandler(m_bsParadigmPlusParts_CurrentChanged);
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            if (m_oDataAccess != null)
            {
                m_oDataAccess.Dispose();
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
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.tsContainerParadigmPlusParts = new System.Windows.Forms.ToolStripContainer();
            this.dgvParadigmPlusParts = new System.Windows.Forms.DataGridView();
            this.tsParadigmPlusParts = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopyParadigmPlusParts = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPasteParadigmPlusParts = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAllParadigmPlusParts = new System.Windows.Forms.ToolStripButton();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            this.tsFilters = new System.Windows.Forms.ToolStrip();
            this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
            this.tslblPartNumber = new System.Windows.Forms.ToolStripLabel();
            this.tstxtPartNumber = new System.Windows.Forms.ToolStripTextBox();
            this.cmsParadigmPlusParts = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.chPartNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPartsTreePartNumber = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chActive = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chAvailableForPartsOnlyDealers = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chAllowsCutLength = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chExtendedDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chCompany = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBrand = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chCatalog = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chProduct = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chStyleShape = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chResellUOM = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chCutLengthUOM = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chListPrice = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chListPriceAdder = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPricingUOMSource = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chAvailableDate = new TormeVex.CalendarColumn();
            this.chEndMfgDate = new TormeVex.CalendarColumn();
            this.chObsoleteDate = new TormeVex.CalendarColumn();
            this.chShippingClass = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chShippingQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDiscountName = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chNodeString = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDetailedImageFileName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chLineImageFilename = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chReplacementPart = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chReplacementPartNote = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chExplodedDrawingViewName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chExplodedDrawingViewDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDrawingViewGrouping = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBubble = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBubbleItems = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chHeight = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDepth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chWeight = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chStockLength = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDXFFilename = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPPXFilename = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cboDiscountCodeName = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tsContainerParadigmPlusParts.ContentPanel.SuspendLayout();
            this.tsContainerParadigmPlusParts.TopToolStripPanel.SuspendLayout();
            this.tsContainerParadigmPlusParts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParadigmPlusParts)).BeginInit();
            this.tsParadigmPlusParts.SuspendLayout();
            this.tsFilters.SuspendLayout();
            this.cmsParadigmPlusParts.SuspendLayout();
            this.SuspendLayout();
            // 
            // tsContainerParadigmPlusParts
            // 
            // 
            // tsContainerParadigmPlusParts.ContentPanel
            // 
            this.tsContainerParadigmPlusParts.ContentPanel.Controls.Add(this.dgvParadigmPlusParts);
            this.tsContainerParadigmPlusParts.ContentPanel.Size = new System.Drawing.Size(880, 212);
            this.tsContainerParadigmPlusParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerParadigmPlusParts.Location = new System.Drawing.Point(0, 0);
            this.tsContainerParadigmPlusParts.Name = "tsContainerParadigmPlusParts";
            this.tsContainerParadigmPlusParts.Size = new System.Drawing.Size(880, 262);
            this.tsContainerParadigmPlusParts.TabIndex = 7;
            this.tsContainerParadigmPlusParts.Text = "toolStripContainer1";
            // 
            // tsContainerParadigmPlusParts.TopToolStripPanel
            // 
            this.tsContainerParadigmPlusParts.TopToolStripPanel.Controls.Add(this.tsParadigmPlusParts);
            this.tsContainerParadigmPlusParts.TopToolStripPanel.Controls.Add(this.tsFilters);
            // 
            // dgvParadigmPlusParts
            // 
            this.dgvParadigmPlusParts.AllowUserToDeleteRows = false;
            this.dgvParadigmPlusParts.AllowUserToResizeRows = false;
            this.dgvParadigmPlusParts.BackgroundColor = System.Drawing.Color.White;
            this.dgvParadigmPlusParts.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvParadigmPlusParts.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvParadigmPlusParts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvParadigmPlusParts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chPartNumber,
            this.chPartsTreePartNumber,
            this.chActive,
            this.chAvailableForPartsOnlyDealers,
            this.chAllowsCutLength,
            this.chExtendedDescription,
            this.chDescription,
            this.chCompany,
            this.chBrand,
            this.chCatalog,
            this.chProduct,
            this.chStyleShape,
            this.chResellUOM,
            this.chCutLengthUOM,
            this.chListPrice,
            this.chListPriceAdder,
            this.chPricingUOMSource,
            this.chAvailableDate,
            this.chEndMfgDate,
            this.chObsoleteDate,
            this.chShippingClass,
            this.chShippingQuantity,
            this.chDiscountName,
            this.chNodeString,
            this.chDetailedImageFileName,
            this.chLineImageFilename,
            this.chReplacementPart,
            this.chReplacementPartNote,
            this.chExplodedDrawingViewName,
            this.chExplodedDrawingViewDescription,
            this.chDrawingViewGrouping,
            this.chBubble,
            this.chBubbleItems,
            this.chWidth,
            this.chHeight,
            this.chDepth,
            this.chWeight,
            this.chStockLength,
            this.chDXFFilename,
            this.chPPXFilename,
            this.cboDiscountCodeName});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvParadigmPlusParts.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvParadigmPlusParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvParadigmPlusParts.Location = new System.Drawing.Point(0, 0);
            this.dgvParadigmPlusParts.Name = "dgvParadigmPlusParts";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvParadigmPlusParts.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvParadigmPlusParts.Size = new System.Drawing.Size(880, 212);
            this.dgvParadigmPlusParts.TabIndex = 5;
            this.dgvParadigmPlusParts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvParadigmPlusParts_CellValueChanged);
            this.dgvParadigmPlusParts.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvParadigmPlusParts_CellBeginEdit);
            this.dgvParadigmPlusParts.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvParadigmPlusParts_CellFormatting);
            this.dgvParadigmPlusParts.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvParadigmPlusParts_CellValidating);
            this.dgvParadigmPlusParts.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvParadigmPlusParts_CellEndEdit);
            this.dgvParadigmPlusParts.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvParadigmPlusParts_CurrentCellDirtyStateChanged);
            this.dgvParadigmPlusParts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvParadigmPlusParts_DataError);
            // 
            // tsParadigmPlusParts
            // 
            this.tsParadigmPlusParts.Dock = System.Windows.Forms.DockStyle.None;
            this.tsParadigmPlusParts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsParadigmPlusParts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopyParadigmPlusParts,
            this.tsbtnPasteParadigmPlusParts,
            this.toolStripSeparator2,
            this.tsbtnSelectAllParadigmPlusParts,
            this.tsbtnViewDataErrors});
            this.tsParadigmPlusParts.Location = new System.Drawing.Point(3, 0);
            this.tsParadigmPlusParts.Name = "tsParadigmPlusParts";
            this.tsParadigmPlusParts.Size = new System.Drawing.Size(194, 25);
            this.tsParadigmPlusParts.TabIndex = 9;
            // 
            // tsbtnCopyParadigmPlusParts
            // 
            this.tsbtnCopyParadigmPlusParts.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsbtnCopyParadigmPlusParts.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnCopyParadigmPlusParts.Name = "tsbtnCopyParadigmPlusParts";
            this.tsbtnCopyParadigmPlusParts.Size = new System.Drawing.Size(55, 22);
            this.tsbtnCopyParadigmPlusParts.Text = "Copy";
            this.tsbtnCopyParadigmPlusParts.Click += new System.EventHandler(this.tsbtnCopyParadigmPlusParts_Click);
            // 
            // tsbtnPasteParadigmPlusParts
            // 
            this.tsbtnPasteParadigmPlusParts.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsbtnPasteParadigmPlusParts.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPasteParadigmPlusParts.Name = "tsbtnPasteParadigmPlusParts";
            this.tsbtnPasteParadigmPlusParts.Size = new System.Drawing.Size(55, 22);
            this.tsbtnPasteParadigmPlusParts.Text = "Paste";
            this.tsbtnPasteParadigmPlusParts.Click += new System.EventHandler(this.tsbtnPasteParadigmPlusParts_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbtnSelectAllParadigmPlusParts
            // 
            this.tsbtnSelectAllParadigmPlusParts.Image = global::TrackPointMaintenance.Properties.Resources.XPSelect;
            this.tsbtnSelectAllParadigmPlusParts.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSelectAllParadigmPlusParts.Name = "tsbtnSelectAllParadigmPlusParts";
            this.tsbtnSelectAllParadigmPlusParts.Size = new System.Drawing.Size(75, 22);
            this.tsbtnSelectAllParadigmPlusParts.Text = "Select All";
            this.tsbtnSelectAllParadigmPlusParts.Click += new System.EventHandler(this.tsbtnSelectAllParadigmPlusParts_Click);
            // 
            // tsbtnViewDataErrors
            // 
            this.tsbtnViewDataErrors.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tsbtnViewDataErrors.Image = global::TrackPointMaintenance.Properties.Resources.HardError;
            this.tsbtnViewDataErrors.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnViewDataErrors.Name = "tsbtnViewDataErrors";
            this.tsbtnViewDataErrors.Size = new System.Drawing.Size(112, 22);
            this.tsbtnViewDataErrors.Text = "View Data Errors";
            this.tsbtnViewDataErrors.Visible = false;
            // 
            // tsFilters
            // 
            this.tsFilters.Dock = System.Windows.Forms.DockStyle.None;
            this.tsFilters.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsFilters.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslblFilters,
            this.tslblPartNumber,
            this.tstxtPartNumber});
            this.tsFilters.Location = new System.Drawing.Point(3, 25);
            this.tsFilters.Name = "tsFilters";
            this.tsFilters.Size = new System.Drawing.Size(224, 25);
            this.tsFilters.TabIndex = 9;
            // 
            // tslblFilters
            // 
            this.tslblFilters.Name = "tslblFilters";
            this.tslblFilters.Size = new System.Drawing.Size(41, 22);
            this.tslblFilters.Text = "Filters:";
            // 
            // tslblPartNumber
            // 
            this.tslblPartNumber.Name = "tslblPartNumber";
            this.tslblPartNumber.Size = new System.Drawing.Size(78, 22);
            this.tslblPartNumber.Text = "Part Number:";
            // 
            // tstxtPartNumber
            // 
            this.tstxtPartNumber.Name = "tstxtPartNumber";
            this.tstxtPartNumber.Size = new System.Drawing.Size(100, 25);
            this.tstxtPartNumber.TextChanged += new System.EventHandler(this.tstxtPartNumber_TextChanged);
            // 
            // cmsParadigmPlusParts
            // 
            this.cmsParadigmPlusParts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsParadigmPlusParts.Name = "cmsItemMasters";
            this.cmsParadigmPlusParts.Size = new System.Drawing.Size(145, 48);
            // 
            // tsmnuCopy
            // 
            this.tsmnuCopy.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsmnuCopy.Name = "tsmnuCopy";
            this.tsmnuCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.tsmnuCopy.Size = new System.Drawing.Size(144, 22);
            this.tsmnuCopy.Text = "Copy";
            this.tsmnuCopy.Click += new System.EventHandler(this.tsmnuCopy_Click);
            // 
            // tsmnuPaste
            // 
            this.tsmnuPaste.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsmnuPaste.Name = "tsmnuPaste";
            this.tsmnuPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.tsmnuPaste.Size = new System.Drawing.Size(144, 22);
            this.tsmnuPaste.Text = "Paste";
            this.tsmnuPaste.Click += new System.EventHandler(this.tsmnuPaste_Click);
            // 
            // chPartNumber
            // 
            this.chPartNumber.DataPropertyName = "PartNumber";
            this.chPartNumber.Frozen = true;
            this.chPartNumber.HeaderText = "Part Number";
            this.chPartNumber.MaxInputLength = 100;
            this.chPartNumber.Name = "chPartNumber";
            this.chPartNumber.ReadOnly = true;
            this.chPartNumber.Width = 125;
            // 
            // chPartsTreePartNumber
            // 
            this.chPartsTreePartNumber.DataPropertyName = "PartNumber";
            this.chPartsTreePartNumber.Frozen = true;
            this.chPartsTreePartNumber.HeaderText = "Part Number";
            this.chPartsTreePartNumber.Name = "chPartsTreePartNumber";
            this.chPartsTreePartNumber.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chPartsTreePartNumber.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chPartsTreePartNumber.Width = 120;
            // 
            // chActive
            // 
            this.chActive.DataPropertyName = "PartStatus";
            this.chActive.HeaderText = "Active";
            this.chActive.Name = "chActive";
            this.chActive.ReadOnly = true;
            this.chActive.TrueValue = false;
            this.chActive.FalseValue = true;
            this.chActive.Width = 75;
            // 
            // chAvailableForPartsOnlyDealers
            // 
            this.chAvailableForPartsOnlyDealers.DataPropertyName = "AvailableForPartsOnlyDealer";
            this.chAvailableForPartsOnlyDealers.HeaderText = "Parts-Only Dealers";
            this.chAvailableForPartsOnlyDealers.Name = "chAvailableForPartsOnlyDealers";
            this.chAvailableForPartsOnlyDealers.ReadOnly = true;
            // 
            // chAllowsCutLength
            // 
            this.chAllowsCutLength.DataPropertyName = "CutLengthAvailable";
            this.chAllowsCutLength.HeaderText = "Allows Cut Length";
            this.chAllowsCutLength.Name = "chAllowsCutLength";
            // 
            // chExtendedDescription
            // 
            this.chExtendedDescription.DataPropertyName = "PartExtendedDescription";
            this.chExtendedDescription.HeaderText = "Extended Description";
            this.chExtendedDescription.MaxInputLength = 200;
            this.chExtendedDescription.Name = "chExtendedDescription";
            this.chExtendedDescription.ReadOnly = true;
            this.chExtendedDescription.Width = 150;
            // 
            // chDescription
            // 
            this.chDescription.DataPropertyName = "PartDescription";
            this.chDescription.HeaderText = "Description";
            this.chDescription.MaxInputLength = 60;
            this.chDescription.Name = "chDescription";
            this.chDescription.Width = 125;
            // 
            // chCompany
            // 
            this.chCompany.DataPropertyName = "Company";
            this.chCompany.HeaderText = "Company";
            this.chCompany.MaxInputLength = 30;
            this.chCompany.Name = "chCompany";
            this.chCompany.Width = 125;
            // 
            // chBrand
            // 
            this.chBrand.DataPropertyName = "BrandID";
            this.chBrand.HeaderText = "Brand";
            this.chBrand.Name = "chBrand";
            this.chBrand.Width = 125;
            // 
            // chCatalog
            // 
            this.chCatalog.DataPropertyName = "CatalogID";
            this.chCatalog.HeaderText = "Catalog";
            this.chCatalog.Name = "chCatalog";
            this.chCatalog.Width = 125;
            // 
            // chProduct
            // 
            this.chProduct.DataPropertyName = "ProductID";
            this.chProduct.HeaderText = "Product";
            this.chProduct.Name = "chProduct";
            this.chProduct.Width = 125;
            // 
            // chStyleShape
            // 
            this.chStyleShape.DataPropertyName = "StyleShapeID";
            this.chStyleShape.HeaderText = "Style/Shape";
            this.chStyleShape.Name = "chStyleShape";
            this.chStyleShape.Width = 125;
            // 
            // chResellUOM
            // 
            this.chResellUOM.DataPropertyName = "UnitOfMeasure";
            this.chResellUOM.HeaderText = "Resell UOM";
            this.chResellUOM.MaxInputLength = 20;
            this.chResellUOM.Name = "chResellUOM";
            this.chResellUOM.ReadOnly = true;
            // 
            // chCutLengthUOM
            // 
            this.chCutLengthUOM.DataPropertyName = "CutLengthUnitOfMeasure";
            this.chCutLengthUOM.HeaderText = "Cut Length UOM";
            this.chCutLengthUOM.MaxInputLength = 50;
            this.chCutLengthUOM.Name = "chCutLengthUOM";
            this.chCutLengthUOM.ReadOnly = true;
            // 
            // chListPrice
            // 
            this.chListPrice.DataPropertyName = "PartListPrice";
            this.chListPrice.HeaderText = "List Price";
            this.chListPrice.Name = "chListPrice";
            this.chListPrice.ReadOnly = true;
            // 
            // chListPriceAdder
            // 
            this.chListPriceAdder.DataPropertyName = "PartListPriceAdder";
            this.chListPriceAdder.HeaderText = "List Price Adder";
            this.chListPriceAdder.Name = "chListPriceAdder";
            // 
            // chPricingUOMSource
            // 
            this.chPricingUOMSource.DataPropertyName = "PricingUnitOfMeasureSource";
            this.chPricingUOMSource.HeaderText = "Price Per";
            this.chPricingUOMSource.Name = "chPricingUOMSource";
            this.chPricingUOMSource.Width = 115;
            // 
            // chAvailableDate
            // 
            this.chAvailableDate.DataPropertyName = "AvailableDate";
            this.chAvailableDate.HeaderText = "Available Date";
            this.chAvailableDate.MaxDate = new System.DateTime(0L);
            this.chAvailableDate.MinDate = new System.DateTime(0L);
            this.chAvailableDate.Name = "chAvailableDate";
            this.chAvailableDate.ShowCheckbox = true;
            // 
            // chEndMfgDate
            // 
            this.chEndMfgDate.DataPropertyName = "EndMfgDate";
            this.chEndMfgDate.HeaderText = "End Mfg. Date";
            this.chEndMfgDate.MaxDate = new System.DateTime(0L);
            this.chEndMfgDate.MinDate = new System.DateTime(0L);
            this.chEndMfgDate.Name = "chEndMfgDate";
            this.chEndMfgDate.ShowCheckbox = true;
            // 
            // chObsoleteDate
            // 
            this.chObsoleteDate.DataPropertyName = "ObsoleteDate";
            this.chObsoleteDate.HeaderText = "Obsolete Date";
            this.chObsoleteDate.MaxDate = new System.DateTime(0L);
            this.chObsoleteDate.MinDate = new System.DateTime(0L);
            this.chObsoleteDate.Name = "chObsoleteDate";
            this.chObsoleteDate.ReadOnly = true;
            this.chObsoleteDate.ShowCheckbox = true;
            // 
            // chShippingClass
            // 
            this.chShippingClass.DataPropertyName = "ShippingClass";
            this.chShippingClass.HeaderText = "Shipping Class";
            this.chShippingClass.MaxInputLength = 2;
            this.chShippingClass.Name = "chShippingClass";
            // 
            // chShippingQuantity
            // 
            this.chShippingQuantity.DataPropertyName = "ShippingQuantity";
            this.chShippingQuantity.HeaderText = "Shipping Quantity";
            this.chShippingQuantity.Name = "chShippingQuantity";
            // 
            // chDiscountName
            // 
            this.chDiscountName.DataPropertyName = "DiscountName";
            this.chDiscountName.HeaderText = "Discount Name";
            this.chDiscountName.Name = "chDiscountName";
            this.chDiscountName.ReadOnly = true;
            // 
            // chNodeString
            // 
            this.chNodeString.DataPropertyName = "NodeString";
            this.chNodeString.HeaderText = "Node String";
            this.chNodeString.MaxInputLength = 255;
            this.chNodeString.Name = "chNodeString";
            // 
            // chDetailedImageFileName
            // 
            this.chDetailedImageFileName.DataPropertyName = "DrawingImageSVG";
            this.chDetailedImageFileName.HeaderText = "Detailed Image Filename";
            this.chDetailedImageFileName.MaxInputLength = 50;
            this.chDetailedImageFileName.Name = "chDetailedImageFileName";
            this.chDetailedImageFileName.Width = 150;
            // 
            // chLineImageFilename
            // 
            this.chLineImageFilename.DataPropertyName = "DrawingImagePNG";
            this.chLineImageFilename.HeaderText = "Line Image Filename";
            this.chLineImageFilename.MaxInputLength = 50;
            this.chLineImageFilename.Name = "chLineImageFilename";
            this.chLineImageFilename.Width = 150;
            // 
            // chReplacementPart
            // 
            this.chReplacementPart.DataPropertyName = "ReplacementItemMasterCode";
            this.chReplacementPart.HeaderText = "Replacement Part";
            this.chReplacementPart.MaxInputLength = 100;
            this.chReplacementPart.Name = "chReplacementPart";
            this.chReplacementPart.ReadOnly = true;
            // 
            // chReplacementPartNote
            // 
            this.chReplacementPartNote.DataPropertyName = "ReplacementPartNote";
            this.chReplacementPartNote.HeaderText = "Replacement Part Note";
            this.chReplacementPartNote.MaxInputLength = 50;
            this.chReplacementPartNote.Name = "chReplacementPartNote";
            this.chReplacementPartNote.Width = 125;
            // 
            // chExplodedDrawingViewName
            // 
            this.chExplodedDrawingViewName.DataPropertyName = "ExplodedViewDrawingName";
            this.chExplodedDrawingViewName.HeaderText = "Exploded Drawing View Name";
            this.chExplodedDrawingViewName.MaxInputLength = 50;
            this.chExplodedDrawingViewName.Name = "chExplodedDrawingViewName";
            this.chExplodedDrawingViewName.Width = 150;
            // 
            // chExplodedDrawingViewDescription
            // 
            this.chExplodedDrawingViewDescription.DataPropertyName = "ExplodedViewDrawingDescription";
            this.chExplodedDrawingViewDescription.HeaderText = "Exploded Drawing View Description";
            this.chExplodedDrawingViewDescription.MaxInputLength = 60;
            this.chExplodedDrawingViewDescription.Name = "chExplodedDrawingViewDescription";
            this.chExplodedDrawingViewDescription.Width = 150;
            // 
            // chDrawingViewGrouping
            // 
            this.chDrawingViewGrouping.DataPropertyName = "DrawingViewGrouping";
            this.chDrawingViewGrouping.HeaderText = "Drawing View Grouping";
            this.chDrawingViewGrouping.MaxInputLength = 50;
            this.chDrawingViewGrouping.Name = "chDrawingViewGrouping";
            this.chDrawingViewGrouping.Width = 125;
            // 
            // chBubble
            // 
            this.chBubble.DataPropertyName = "Bubble";
            this.chBubble.HeaderText = "Bubble";
            this.chBubble.MaxInputLength = 3;
            this.chBubble.Name = "chBubble";
            // 
            // chBubbleItems
            // 
            this.chBubbleItems.DataPropertyName = "BubbleItems";
            this.chBubbleItems.HeaderText = "Bubble Items";
            this.chBubbleItems.MaxInputLength = 50;
            this.chBubbleItems.Name = "chBubbleItems";
            // 
            // chWidth
            // 
            this.chWidth.DataPropertyName = "PartWidth";
            this.chWidth.HeaderText = "Width";
            this.chWidth.Name = "chWidth";
            // 
            // chHeight
            // 
            this.chHeight.DataPropertyName = "PartHeight";
            this.chHeight.HeaderText = "Height";
            this.chHeight.Name = "chHeight";
            // 
            // chDepth
            // 
            this.chDepth.DataPropertyName = "PartDepth";
            this.chDepth.HeaderText = "Depth";
            this.chDepth.Name = "chDepth";
            // 
            // chWeight
            // 
            this.chWeight.DataPropertyName = "PartWeight";
            this.chWeight.HeaderText = "Weight";
            this.chWeight.Name = "chWeight";
            // 
            // chStockLength
            // 
            this.chStockLength.DataPropertyName = "StockLength";
            this.chStockLength.HeaderText = "Stock Length";
            this.chStockLength.Name = "chStockLength";
            this.chStockLength.ReadOnly = true;
            // 
            // chDXFFilename
            // 
            this.chDXFFilename.DataPropertyName = "DXFFileName";
            this.chDXFFilename.HeaderText = "DXF Filename";
            this.chDXFFilename.MaxInputLength = 50;
            this.chDXFFilename.Name = "chDXFFilename";
            // 
            // chPPXFilename
            // 
            this.chPPXFilename.DataPropertyName = "PPXFileName";
            this.chPPXFilename.HeaderText = "PPX Filename";
            this.chPPXFilename.MaxInputLength = 50;
            this.chPPXFilename.Name = "chPPXFilename";
            // 
            // cboDiscountCodeName
            // 
            this.cboDiscountCodeName.DataPropertyName = "DiscountCodeName";
            this.cboDiscountCodeName.HeaderText = "Discount Code Name";
            this.cboDiscountCodeName.Name = "cboDiscountCodeName";
            // 
            // ParadigmPlusPartsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerParadigmPlusParts);
            this.Name = "ParadigmPlusPartsControl";
            this.Size = new System.Drawing.Size(880, 262);
            this.tsContainerParadigmPlusParts.ContentPanel.ResumeLayout(false);
            this.tsContainerParadigmPlusParts.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerParadigmPlusParts.TopToolStripPanel.PerformLayout();
            this.tsContainerParadigmPlusParts.ResumeLayout(false);
            this.tsContainerParadigmPlusParts.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParadigmPlusParts)).EndInit();
            this.tsParadigmPlusParts.ResumeLayout(false);
            this.tsParadigmPlusParts.PerformLayout();
            this.tsFilters.ResumeLayout(false);
            this.tsFilters.PerformLayout();
            this.cmsParadigmPlusParts.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
