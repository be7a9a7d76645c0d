namespace WeltaRiaEditor
{
    partial class PricingCodes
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PricingCodes));
            this.toolStripContainerAttributes = new System.Windows.Forms.ToolStripContainer();
            this.dataGridAttributeRecords = new System.Windows.Forms.DataGridView();
            this.colPricecode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAttr1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAttr2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAttr3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colHeight = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colAttrValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPrice = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colEffectiveDate = new TormeVex.CalendarColumn();
            this.colPricebook = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colBizSegmentName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colProductGroupName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colBizSegment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colProductGroupID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolStripAttributes = new System.Windows.Forms.ToolStrip();
            this.toolStripButtonInsertRow = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonDeleteRow = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonCopy = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonPaste = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonInsertCopiedRows = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.buttonTableNotes = new System.Windows.Forms.ToolStripButton();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.comboBoxAttributeType = new System.Windows.Forms.ComboBox();
            this.labelName = new System.Windows.Forms.Label();
            this.labelAttributeType = new System.Windows.Forms.Label();
            this.textBoxName = new System.Windows.Forms.TextBox();
            this.textBoxId = new System.Windows.Forms.TextBox();
            this.labelType = new System.Windows.Forms.Label();
            this.labelID = new System.Windows.Forms.Label();
            this.textBoxType = new System.Windows.Forms.TextBox();
            this.butClose = new System.Windows.Forms.Button();
            this.butOK = new System.Windows.Forms.Button();
            this.pnlButtons = new System.Windows.Forms.Panel();
            this.miniToolStrip = new System.Windows.Forms.ToolStrip();
            this.splitContainerAttributes = new System.Windows.Forms.SplitContainer();
            this.flowLayoutPanelBottomButtons = new System.Windows.Forms.FlowLayoutPanel();
            this.toolStripContainerAttributes.ContentPanel.SuspendLayout();
            this.toolStripContainerAttributes.TopToolStripPanel.SuspendLayout();
            this.toolStripContainerAttributes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridAttributeRecords)).BeginInit();
            this.toolStripAttributes.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerAttributes)).BeginInit();
            this.splitContainerAttributes.Panel1.SuspendLayout();
            this.splitContainerAttributes.Panel2.SuspendLayout();
            this.splitContainerAttributes.SuspendLayout();
            this.flowLayoutPanelBottomButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStripContainerAttributes
            // 
            // 
            // toolStripContainerAttributes.ContentPanel
            // 
            this.toolStripContainerAttributes.ContentPanel.Controls.Add(this.dataGridAttributeRecords);
            resources.ApplyResources(this.toolStripContainerAttributes.ContentPanel, "toolStripContainerAttributes.ContentPanel");
            resources.ApplyResources(this.toolStripContainerAttributes, "toolStripContainerAttributes");
            this.toolStripContainerAttributes.Name = "toolStripContainerAttributes";
            // 
            // toolStripContainerAttributes.TopToolStripPanel
            // 
            this.toolStripContainerAttributes.TopToolStripPanel.Controls.Add(this.toolStripAttributes);
            // 
            // dataGridAttributeRecords
            // 
            this.dataGridAttributeRecords.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridAttributeRecords.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridAttributeRecords.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colPricecode,
            this.colCode,
            this.colAttr1,
            this.colAttr2,
            this.colAttr3,
            this.colWidth,
            this.colHeight,
            this.colAttrValue,
            this.colPrice,
            this.colDescription,
            this.colEffectiveDate,
            this.colPricebook,
            this.colBizSegmentName,
            this.colProductGroupName,
            this.colBizSegment,
            this.colProductGroupID});
            resources.ApplyResources(this.dataGridAttributeRecords, "dataGridAttributeRecords");
            this.dataGridAttributeRecords.Name = "dataGridAttributeRecords";
            this.dataGridAttributeRecords.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dataGrid1_CellBeginEdit);
            this.dataGridAttributeRecords.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGrid1_CellEndEdit);
            this.dataGridAttributeRecords.CurrentCellChanged += new System.EventHandler(this.dataGridAttributeRecords_CurrentCellChanged);
            this.dataGridAttributeRecords.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dataGrid1_DataError);
            this.dataGridAttributeRecords.RowPostPaint += new System.Windows.Forms.DataGridViewRowPostPaintEventHandler(this.dataGrid1_RowPostPaint);
            this.dataGridAttributeRecords.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dataGrid1_KeyDown_1);
            this.dataGridAttributeRecords.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dataGridAttributeRecords_MouseDown);
            // 
            // colPricecode
            // 
            this.colPricecode.DataPropertyName = "pricecode";
            resources.ApplyResources(this.colPricecode, "colPricecode");
            this.colPricecode.MaxInputLength = 50;
            this.colPricecode.Name = "colPricecode";
            // 
            // colCode
            // 
            this.colCode.DataPropertyName = "code";
            resources.ApplyResources(this.colCode, "colCode");
            this.colCode.MaxInputLength = 254;
            this.colCode.Name = "colCode";
            // 
            // colAttr1
            // 
            this.colAttr1.DataPropertyName = "attr1";
            resources.ApplyResources(this.colAttr1, "colAttr1");
            this.colAttr1.MaxInputLength = 254;
            this.colAttr1.Name = "colAttr1";
            // 
            // colAttr2
            // 
            this.colAttr2.DataPropertyName = "attr2";
            resources.ApplyResources(this.colAttr2, "colAttr2");
            this.colAttr2.MaxInputLength = 254;
            this.colAttr2.Name = "colAttr2";
            // 
            // colAttr3
            // 
            this.colAttr3.DataPropertyName = "attr3";
            resources.ApplyResources(this.colAttr3, "colAttr3");
            this.colAttr3.MaxInputLength = 254;
            this.colAttr3.Name = "colAttr3";
            // 
            // colWidth
            // 
            this.colWidth.DataPropertyName = "width";
            resources.ApplyResources(this.colWidth, "colWidth");
            this.colWidth.Name = "colWidth";
            // 
            // colHeight
            // 
            this.colHeight.DataPropertyName = "height";
            resources.ApplyResources(this.colHeight, "colHeight");
            this.colHeight.Name = "colHeight";
            // 
            // colAttrValue
            // 
            this.colAttrValue.DataPropertyName = "attrvalue";
            resources.ApplyResources(this.colAttrValue, "colAttrValue");
            this.colAttrValue.MaxInputLength = 254;
            this.colAttrValue.Name = "colAttrValue";
            // 
            // colPrice
            // 
            this.colPrice.DataPropertyName = "price";
            resources.ApplyResources(this.colPrice, "colPrice");
            this.colPrice.Name = "colPrice";
            // 
            // colDescription
            // 
            this.colDescription.DataPropertyName = "flddesc";
            resources.ApplyResources(this.colDescription, "colDescription");
            this.colDescription.MaxInputLength = 254;
            this.colDescription.Name = "colDescription";
            // 
            // colEffectiveDate
            // 
            this.colEffectiveDate.DataPropertyName = "EffectiveDate";
            resources.ApplyResources(this.colEffectiveDate, "colEffectiveDate");
            this.colEffectiveDate.MaxDate = new System.DateTime(0L);
            this.colEffectiveDate.MinDate = new System.DateTime(0L);
            this.colEffectiveDate.Name = "colEffectiveDate";
            this.colEffectiveDate.ShowCheckbox = false;
            this.colEffectiveDate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colPricebook
            // 
            this.colPricebook.DataPropertyName = "PriceBook";
            resources.ApplyResources(this.colPricebook, "colPricebook");
            this.colPricebook.Name = "colPricebook";
            // 
            // colBizSegmentName
            // 
            resources.ApplyResources(this.colBizSegmentName, "colBizSegmentName");
            this.colBizSegmentName.Name = "colBizSegmentName";
            // 
            // colProductGroupName
            // 
            resources.ApplyResources(this.colProductGroupName, "colProductGroupName");
            this.colProductGroupName.Name = "colProductGroupName";
            // 
            // colBizSegment
            // 
            this.colBizSegment.DataPropertyName = "BizSegment";
            resources.ApplyResources(this.colBizSegment, "colBizSegment");
            this.colBizSegment.Name = "colBizSegment";
            // 
            // colProductGroupID
            // 
            this.colProductGroupID.DataPropertyName = "ProdGroupID";
            resources.ApplyResources(this.colProductGroupID, "colProductGroupID");
            this.colProductGroupID.Name = "colProductGroupID";
            // 
            // toolStripAttributes
            // 
            resources.ApplyResources(this.toolStripAttributes, "toolStripAttributes");
            this.toolStripAttributes.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripAttributes.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.toolStripAttributes.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonInsertRow,
            this.toolStripButtonDeleteRow,
            this.toolStripSeparator1,
            this.toolStripButtonCopy,
            this.toolStripButtonPaste,
            this.toolStripButtonInsertCopiedRows,
            this.toolStripSeparator2,
            this.buttonTableNotes});
            this.toolStripAttributes.Name = "toolStripAttributes";
            this.toolStripAttributes.Stretch = true;
            // 
            // toolStripButtonInsertRow
            // 
            this.toolStripButtonInsertRow.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.toolStripButtonInsertRow, "toolStripButtonInsertRow");
            this.toolStripButtonInsertRow.Name = "toolStripButtonInsertRow";
            this.toolStripButtonInsertRow.Click += new System.EventHandler(this.btnIsert_Click);
            // 
            // toolStripButtonDeleteRow
            // 
            this.toolStripButtonDeleteRow.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.toolStripButtonDeleteRow, "toolStripButtonDeleteRow");
            this.toolStripButtonDeleteRow.Name = "toolStripButtonDeleteRow";
            this.toolStripButtonDeleteRow.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // toolStripButtonCopy
            // 
            this.toolStripButtonCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonCopy.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.toolStripButtonCopy, "toolStripButtonCopy");
            this.toolStripButtonCopy.Name = "toolStripButtonCopy";
            this.toolStripButtonCopy.Click += new System.EventHandler(this.toolStripButtonCopy_Click);
            // 
            // toolStripButtonPaste
            // 
            this.toolStripButtonPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonPaste.Image = global::WeltaRiaEditor.Properties.Resources.XPPaste;
            resources.ApplyResources(this.toolStripButtonPaste, "toolStripButtonPaste");
            this.toolStripButtonPaste.Name = "toolStripButtonPaste";
            this.toolStripButtonPaste.Click += new System.EventHandler(this.toolStripButtonPaste_Click);
            // 
            // toolStripButtonInsertCopiedRows
            // 
            this.toolStripButtonInsertCopiedRows.Image = global::WeltaRiaEditor.Properties.Resources.XPInsert;
            resources.ApplyResources(this.toolStripButtonInsertCopiedRows, "toolStripButtonInsertCopiedRows");
            this.toolStripButtonInsertCopiedRows.Name = "toolStripButtonInsertCopiedRows";
            this.toolStripButtonInsertCopiedRows.Click += new System.EventHandler(this.toolStripButtonInsertCopiedRows_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // buttonTableNotes
            // 
            this.buttonTableNotes.Image = global::WeltaRiaEditor.Properties.Resources.XPNoNotes;
            resources.ApplyResources(this.buttonTableNotes, "buttonTableNotes");
            this.buttonTableNotes.Name = "buttonTableNotes";
            this.buttonTableNotes.Click += new System.EventHandler(this.buttonTableNotes_Click);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.comboBoxAttributeType, 3, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelName, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelAttributeType, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxName, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.textBoxId, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelType, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelID, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxType, 3, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // comboBoxAttributeType
            // 
            resources.ApplyResources(this.comboBoxAttributeType, "comboBoxAttributeType");
            this.comboBoxAttributeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxAttributeType.FormattingEnabled = true;
            this.comboBoxAttributeType.Name = "comboBoxAttributeType";
            this.comboBoxAttributeType.SelectedIndexChanged += new System.EventHandler(this.comboBoxAttributeType_SelectedIndexChanged);
            // 
            // labelName
            // 
            resources.ApplyResources(this.labelName, "labelName");
            this.labelName.Name = "labelName";
            // 
            // labelAttributeType
            // 
            resources.ApplyResources(this.labelAttributeType, "labelAttributeType");
            this.labelAttributeType.Name = "labelAttributeType";
            // 
            // textBoxName
            // 
            resources.ApplyResources(this.textBoxName, "textBoxName");
            this.textBoxName.Name = "textBoxName";
            // 
            // textBoxId
            // 
            resources.ApplyResources(this.textBoxId, "textBoxId");
            this.textBoxId.Name = "textBoxId";
            this.textBoxId.ReadOnly = true;
            // 
            // labelType
            // 
            resources.ApplyResources(this.labelType, "labelType");
            this.labelType.Name = "labelType";
            // 
            // labelID
            // 
            resources.ApplyResources(this.labelID, "labelID");
            this.labelID.Name = "labelID";
            // 
            // textBoxType
            // 
            resources.ApplyResources(this.textBoxType, "textBoxType");
            this.textBoxType.Name = "textBoxType";
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // butOK
            // 
            resources.ApplyResources(this.butOK, "butOK");
            this.butOK.Name = "butOK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // pnlButtons
            // 
            resources.ApplyResources(this.pnlButtons, "pnlButtons");
            this.pnlButtons.Name = "pnlButtons";
            // 
            // miniToolStrip
            // 
            this.miniToolStrip.AccessibleRole = System.Windows.Forms.AccessibleRole.ButtonDropDown;
            this.miniToolStrip.CanOverflow = false;
            resources.ApplyResources(this.miniToolStrip, "miniToolStrip");
            this.miniToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.miniToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.miniToolStrip.Name = "miniToolStrip";
            this.miniToolStrip.Stretch = true;
            // 
            // splitContainerAttributes
            // 
            resources.ApplyResources(this.splitContainerAttributes, "splitContainerAttributes");
            this.splitContainerAttributes.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitContainerAttributes.Name = "splitContainerAttributes";
            // 
            // splitContainerAttributes.Panel1
            // 
            this.splitContainerAttributes.Panel1.Controls.Add(this.tableLayoutPanel1);
            // 
            // splitContainerAttributes.Panel2
            // 
            this.splitContainerAttributes.Panel2.Controls.Add(this.toolStripContainerAttributes);
            // 
            // flowLayoutPanelBottomButtons
            // 
            this.flowLayoutPanelBottomButtons.Controls.Add(this.butClose);
            this.flowLayoutPanelBottomButtons.Controls.Add(this.butOK);
            resources.ApplyResources(this.flowLayoutPanelBottomButtons, "flowLayoutPanelBottomButtons");
            this.flowLayoutPanelBottomButtons.Name = "flowLayoutPanelBottomButtons";
            // 
            // PricingCodes
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainerAttributes);
            this.Controls.Add(this.pnlButtons);
            this.Controls.Add(this.flowLayoutPanelBottomButtons);
            this.Name = "PricingCodes";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.PricingCodes_Load);
            this.toolStripContainerAttributes.ContentPanel.ResumeLayout(false);
            this.toolStripContainerAttributes.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainerAttributes.TopToolStripPanel.PerformLayout();
            this.toolStripContainerAttributes.ResumeLayout(false);
            this.toolStripContainerAttributes.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridAttributeRecords)).EndInit();
            this.toolStripAttributes.ResumeLayout(false);
            this.toolStripAttributes.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.splitContainerAttributes.Panel1.ResumeLayout(false);
            this.splitContainerAttributes.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerAttributes)).EndInit();
            this.splitContainerAttributes.ResumeLayout(false);
            this.flowLayoutPanelBottomButtons.ResumeLayout(false);
            this.flowLayoutPanelBottomButtons.PerformLayout();
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.Panel pnlButtons;
        private System.Windows.Forms.ToolStripContainer toolStripContainerAttributes;
        private System.Windows.Forms.DataGridView dataGridAttributeRecords;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPricecode;
        private System.Windows.Forms.DataGridViewTextBoxColumn colCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAttr1;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAttr2;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAttr3;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWidth;
        private System.Windows.Forms.DataGridViewTextBoxColumn colHeight;
        private System.Windows.Forms.DataGridViewTextBoxColumn colAttrValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPrice;
        private System.Windows.Forms.DataGridViewTextBoxColumn colDescription;
        private TormeVex.CalendarColumn colEffectiveDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPricebook;
        private System.Windows.Forms.DataGridViewTextBoxColumn colBizSegmentName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colProductGroupName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colBizSegment;
        private System.Windows.Forms.DataGridViewTextBoxColumn colProductGroupID;
        private System.Windows.Forms.ToolStrip toolStripAttributes;
        private System.Windows.Forms.ToolStripButton toolStripButtonInsertRow;
        private System.Windows.Forms.ToolStripButton toolStripButtonDeleteRow;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton toolStripButtonCopy;
        private System.Windows.Forms.ToolStripButton toolStripButtonPaste;
        private System.Windows.Forms.ToolStripButton toolStripButtonInsertCopiedRows;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton buttonTableNotes;
        private System.Windows.Forms.ToolStrip miniToolStrip;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.ComboBox comboBoxAttributeType;
        private System.Windows.Forms.Label labelName;
        private System.Windows.Forms.Label labelAttributeType;
        private System.Windows.Forms.TextBox textBoxName;
        private System.Windows.Forms.TextBox textBoxId;
        private System.Windows.Forms.Label labelType;
        private System.Windows.Forms.Label labelID;
        private System.Windows.Forms.TextBox textBoxType;
        private System.Windows.Forms.SplitContainer splitContainerAttributes;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelBottomButtons;
    }
}
