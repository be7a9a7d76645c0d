namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
	partial class DetailDrawingsForm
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DetailDrawingsForm));
			this.splitContainerMain = new System.Windows.Forms.SplitContainer();
			this.dgDetailDrawings = new System.Windows.Forms.DataGridView();
			this.colID = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colSaveToLineItem = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.colPrimaryOnLineItem = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.colTypeEnumValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colTypeDisplayName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colDisplayOrder = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.toolStripRecords = new System.Windows.Forms.ToolStrip();
			this.btnAdd = new System.Windows.Forms.ToolStripButton();
			this.btnEdit = new System.Windows.Forms.ToolStripButton();
			this.btnRemove = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.btnSave = new System.Windows.Forms.ToolStripButton();
			this.btnCancel = new System.Windows.Forms.ToolStripButton();
			this.groupBoxProperties = new System.Windows.Forms.GroupBox();
			this.tableLayoutPanelProperties = new System.Windows.Forms.TableLayoutPanel();
			this.lblID = new System.Windows.Forms.Label();
			this.chkPrimary = new System.Windows.Forms.CheckBox();
			this.txtID = new System.Windows.Forms.TextBox();
			this.chkSaveToLineItem = new System.Windows.Forms.CheckBox();
			this.txtDisplayOrder = new System.Windows.Forms.TextBox();
			this.lblDisplayOrder = new System.Windows.Forms.Label();
			this.lblName = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.cbType = new System.Windows.Forms.ComboBox();
			this.lblType = new System.Windows.Forms.Label();
			this.btnClose = new System.Windows.Forms.Button();
			this.flowLayoutPanelBottomButtons = new System.Windows.Forms.FlowLayoutPanel();
			((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).BeginInit();
			this.splitContainerMain.Panel1.SuspendLayout();
			this.splitContainerMain.Panel2.SuspendLayout();
			this.splitContainerMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgDetailDrawings)).BeginInit();
			this.toolStripRecords.SuspendLayout();
			this.groupBoxProperties.SuspendLayout();
			this.tableLayoutPanelProperties.SuspendLayout();
			this.flowLayoutPanelBottomButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// splitContainerMain
			// 
			resources.ApplyResources(this.splitContainerMain, "splitContainerMain");
			this.splitContainerMain.Name = "splitContainerMain";
			// 
			// splitContainerMain.Panel1
			// 
			this.splitContainerMain.Panel1.Controls.Add(this.dgDetailDrawings);
			this.splitContainerMain.Panel1.Controls.Add(this.toolStripRecords);
			// 
			// splitContainerMain.Panel2
			// 
			this.splitContainerMain.Panel2.Controls.Add(this.groupBoxProperties);
			this.splitContainerMain.TabStop = false;
			// 
			// dgDetailDrawings
			// 
			this.dgDetailDrawings.AllowUserToAddRows = false;
			this.dgDetailDrawings.AllowUserToDeleteRows = false;
			this.dgDetailDrawings.AllowUserToResizeRows = false;
			this.dgDetailDrawings.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
			this.dgDetailDrawings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgDetailDrawings.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colID,
            this.colName,
            this.colSaveToLineItem,
            this.colPrimaryOnLineItem,
            this.colTypeEnumValue,
            this.colTypeDisplayName,
            this.colDisplayOrder});
			resources.ApplyResources(this.dgDetailDrawings, "dgDetailDrawings");
			this.dgDetailDrawings.MultiSelect = false;
			this.dgDetailDrawings.Name = "dgDetailDrawings";
			this.dgDetailDrawings.ReadOnly = true;
			this.dgDetailDrawings.RowHeadersVisible = false;
			this.dgDetailDrawings.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgDetailDrawings.ShowEditingIcon = false;
			this.dgDetailDrawings.ShowRowErrors = false;
			this.dgDetailDrawings.SelectionChanged += new System.EventHandler(this.dgDetailDrawings_SelectionChanged);
			// 
			// colID
			// 
			this.colID.FillWeight = 50F;
			resources.ApplyResources(this.colID, "colID");
			this.colID.Name = "colID";
			this.colID.ReadOnly = true;
			// 
			// colName
			// 
			resources.ApplyResources(this.colName, "colName");
			this.colName.Name = "colName";
			this.colName.ReadOnly = true;
			// 
			// colSaveToLineItem
			// 
			resources.ApplyResources(this.colSaveToLineItem, "colSaveToLineItem");
			this.colSaveToLineItem.Name = "colSaveToLineItem";
			this.colSaveToLineItem.ReadOnly = true;
			this.colSaveToLineItem.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.colSaveToLineItem.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// colPrimaryOnLineItem
			// 
			resources.ApplyResources(this.colPrimaryOnLineItem, "colPrimaryOnLineItem");
			this.colPrimaryOnLineItem.Name = "colPrimaryOnLineItem";
			this.colPrimaryOnLineItem.ReadOnly = true;
			this.colPrimaryOnLineItem.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.colPrimaryOnLineItem.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// colTypeEnumValue
			// 
			resources.ApplyResources(this.colTypeEnumValue, "colTypeEnumValue");
			this.colTypeEnumValue.Name = "colTypeEnumValue";
			this.colTypeEnumValue.ReadOnly = true;
			// 
			// colTypeDisplayName
			// 
			resources.ApplyResources(this.colTypeDisplayName, "colTypeDisplayName");
			this.colTypeDisplayName.Name = "colTypeDisplayName";
			this.colTypeDisplayName.ReadOnly = true;
			// 
			// colDisplayOrder
			// 
			resources.ApplyResources(this.colDisplayOrder, "colDisplayOrder");
			this.colDisplayOrder.Name = "colDisplayOrder";
			this.colDisplayOrder.ReadOnly = true;
			// 
			// toolStripRecords
			// 
			this.toolStripRecords.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAdd,
            this.btnEdit,
            this.btnRemove,
            this.toolStripSeparator1,
            this.btnSave,
            this.btnCancel});
			resources.ApplyResources(this.toolStripRecords, "toolStripRecords");
			this.toolStripRecords.Name = "toolStripRecords";
			// 
			// btnAdd
			// 
			this.btnAdd.Image = global::WeltaRiaEditor.RuleBuilder.UI.Properties.Resources.XPNew;
			resources.ApplyResources(this.btnAdd, "btnAdd");
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnEdit
			// 
			resources.ApplyResources(this.btnEdit, "btnEdit");
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.Image = global::WeltaRiaEditor.RuleBuilder.UI.Properties.Resources.XPDelete;
			resources.ApplyResources(this.btnRemove, "btnRemove");
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
			// 
			// btnSave
			// 
			resources.ApplyResources(this.btnSave, "btnSave");
			this.btnSave.Image = global::WeltaRiaEditor.RuleBuilder.UI.Properties.Resources.XPSave;
			this.btnSave.Name = "btnSave";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.Image = global::WeltaRiaEditor.RuleBuilder.UI.Properties.Resources.Cancel;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// groupBoxProperties
			// 
			this.groupBoxProperties.Controls.Add(this.tableLayoutPanelProperties);
			resources.ApplyResources(this.groupBoxProperties, "groupBoxProperties");
			this.groupBoxProperties.Name = "groupBoxProperties";
			this.groupBoxProperties.TabStop = false;
			// 
			// tableLayoutPanelProperties
			// 
			resources.ApplyResources(this.tableLayoutPanelProperties, "tableLayoutPanelProperties");
			this.tableLayoutPanelProperties.Controls.Add(this.lblID, 0, 0);
			this.tableLayoutPanelProperties.Controls.Add(this.chkPrimary, 0, 5);
			this.tableLayoutPanelProperties.Controls.Add(this.txtID, 1, 0);
			this.tableLayoutPanelProperties.Controls.Add(this.chkSaveToLineItem, 0, 4);
			this.tableLayoutPanelProperties.Controls.Add(this.txtDisplayOrder, 1, 3);
			this.tableLayoutPanelProperties.Controls.Add(this.lblDisplayOrder, 0, 3);
			this.tableLayoutPanelProperties.Controls.Add(this.lblName, 0, 1);
			this.tableLayoutPanelProperties.Controls.Add(this.txtName, 1, 1);
			this.tableLayoutPanelProperties.Controls.Add(this.cbType, 1, 2);
			this.tableLayoutPanelProperties.Controls.Add(this.lblType, 0, 2);
			this.tableLayoutPanelProperties.Name = "tableLayoutPanelProperties";
			// 
			// lblID
			// 
			resources.ApplyResources(this.lblID, "lblID");
			this.lblID.Name = "lblID";
			// 
			// chkPrimary
			// 
			resources.ApplyResources(this.chkPrimary, "chkPrimary");
			this.tableLayoutPanelProperties.SetColumnSpan(this.chkPrimary, 2);
			this.chkPrimary.Name = "chkPrimary";
			this.chkPrimary.UseVisualStyleBackColor = true;
			// 
			// txtID
			// 
			resources.ApplyResources(this.txtID, "txtID");
			this.txtID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtID.Name = "txtID";
			this.txtID.ReadOnly = true;
			// 
			// chkSaveToLineItem
			// 
			resources.ApplyResources(this.chkSaveToLineItem, "chkSaveToLineItem");
			this.tableLayoutPanelProperties.SetColumnSpan(this.chkSaveToLineItem, 2);
			this.chkSaveToLineItem.Name = "chkSaveToLineItem";
			this.chkSaveToLineItem.UseVisualStyleBackColor = true;
			this.chkSaveToLineItem.CheckedChanged += new System.EventHandler(this.chkSaveToLineItem_CheckedChanged);
			// 
			// txtDisplayOrder
			// 
			resources.ApplyResources(this.txtDisplayOrder, "txtDisplayOrder");
			this.txtDisplayOrder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDisplayOrder.Name = "txtDisplayOrder";
			this.txtDisplayOrder.ReadOnly = true;
			this.txtDisplayOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtDisplayOrder_Validating);
			// 
			// lblDisplayOrder
			// 
			resources.ApplyResources(this.lblDisplayOrder, "lblDisplayOrder");
			this.lblDisplayOrder.Name = "lblDisplayOrder";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtName.Name = "txtName";
			this.txtName.ReadOnly = true;
			// 
			// cbType
			// 
			resources.ApplyResources(this.cbType, "cbType");
			this.cbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbType.FormattingEnabled = true;
			this.cbType.Name = "cbType";
			this.cbType.SelectedIndexChanged += new System.EventHandler(this.cbType_SelectedIndexChanged);
			// 
			// lblType
			// 
			resources.ApplyResources(this.lblType, "lblType");
			this.lblType.Name = "lblType";
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// flowLayoutPanelBottomButtons
			// 
			this.flowLayoutPanelBottomButtons.Controls.Add(this.btnClose);
			resources.ApplyResources(this.flowLayoutPanelBottomButtons, "flowLayoutPanelBottomButtons");
			this.flowLayoutPanelBottomButtons.Name = "flowLayoutPanelBottomButtons";
			// 
			// DetailDrawingsForm
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.splitContainerMain);
			this.Controls.Add(this.flowLayoutPanelBottomButtons);
			this.MinimizeBox = false;
			this.Name = "DetailDrawingsForm";
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.DetailDrawingsForm_Load);
			this.splitContainerMain.Panel1.ResumeLayout(false);
			this.splitContainerMain.Panel1.PerformLayout();
			this.splitContainerMain.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).EndInit();
			this.splitContainerMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgDetailDrawings)).EndInit();
			this.toolStripRecords.ResumeLayout(false);
			this.toolStripRecords.PerformLayout();
			this.groupBoxProperties.ResumeLayout(false);
			this.tableLayoutPanelProperties.ResumeLayout(false);
			this.tableLayoutPanelProperties.PerformLayout();
			this.flowLayoutPanelBottomButtons.ResumeLayout(false);
			this.flowLayoutPanelBottomButtons.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion

        private System.Windows.Forms.SplitContainer splitContainerMain;
        private System.Windows.Forms.DataGridView dgDetailDrawings;
        private System.Windows.Forms.GroupBox groupBoxProperties;
        private System.Windows.Forms.Label lblID;
        private System.Windows.Forms.TextBox txtID;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.CheckBox chkSaveToLineItem;
        private System.Windows.Forms.ComboBox cbType;
        private System.Windows.Forms.Label lblType;
        private System.Windows.Forms.Label lblDisplayOrder;
        private System.Windows.Forms.TextBox txtDisplayOrder;
        private System.Windows.Forms.CheckBox chkPrimary;
        private System.Windows.Forms.ToolStrip toolStripRecords;
        private System.Windows.Forms.ToolStripButton btnAdd;
        private System.Windows.Forms.ToolStripButton btnEdit;
        private System.Windows.Forms.ToolStripButton btnRemove;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton btnSave;
        private System.Windows.Forms.ToolStripButton btnCancel;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelBottomButtons;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelProperties;
        private System.Windows.Forms.DataGridViewTextBoxColumn colID;
        private System.Windows.Forms.DataGridViewTextBoxColumn colName;
        private System.Windows.Forms.DataGridViewCheckBoxColumn colSaveToLineItem;
        private System.Windows.Forms.DataGridViewCheckBoxColumn colPrimaryOnLineItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn colTypeEnumValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn colTypeDisplayName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colDisplayOrder;
	}
}
