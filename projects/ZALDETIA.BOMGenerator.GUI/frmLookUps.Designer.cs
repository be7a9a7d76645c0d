namespace ZALDETIA.BOMGenerator.GUI
{
    partial class frmLookUps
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLookUps));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.dgLookUps = new System.Windows.Forms.DataGridView();
            this.colID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.chbxValidateFullPartNumbers = new System.Windows.Forms.CheckBox();
            this.tsLookUp = new System.Windows.Forms.ToolStrip();
            this.tsbNewRow = new System.Windows.Forms.ToolStripButton();
            this.tsbInsertRow = new System.Windows.Forms.ToolStripButton();
            this.tsbRemoveRow = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCopy = new System.Windows.Forms.ToolStripButton();
            this.tsbPaste = new System.Windows.Forms.ToolStripButton();
            this.tsbInsertRows = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbGenerateAll = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnTableNotes = new System.Windows.Forms.ToolStripButton();
            this.btnRemoveValue = new System.Windows.Forms.Button();
            this.btnAddValue = new System.Windows.Forms.Button();
            this.lblCurrentLookup = new System.Windows.Forms.Label();
            this.dgLookUp = new System.Windows.Forms.DataGridView();
            this.tvFields = new System.Windows.Forms.TreeView();
            this.lblAvailable = new System.Windows.Forms.Label();
            this.ldlID = new System.Windows.Forms.Label();
            this.txtID = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.lblName = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnCopy = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUps)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.tsLookUp.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUp)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.Location = new System.Drawing.Point(7, 8);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.dgLookUps);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.groupBox1);
            this.splitContainer1.Size = new System.Drawing.Size(934, 487);
            this.splitContainer1.SplitterDistance = 232;
            this.splitContainer1.SplitterWidth = 10;
            this.splitContainer1.TabIndex = 19;
            this.splitContainer1.TabStop = false;
            // 
            // dgLookUps
            // 
            this.dgLookUps.AllowUserToAddRows = false;
            this.dgLookUps.AllowUserToDeleteRows = false;
            this.dgLookUps.AllowUserToResizeRows = false;
            this.dgLookUps.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgLookUps.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgLookUps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colID,
            this.colName});
            this.dgLookUps.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgLookUps.Location = new System.Drawing.Point(0, 0);
            this.dgLookUps.MultiSelect = false;
            this.dgLookUps.Name = "dgLookUps";
            this.dgLookUps.ReadOnly = true;
            this.dgLookUps.RowHeadersVisible = false;
            this.dgLookUps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgLookUps.ShowEditingIcon = false;
            this.dgLookUps.ShowRowErrors = false;
            this.dgLookUps.Size = new System.Drawing.Size(232, 487);
            this.dgLookUps.TabIndex = 0;
            this.dgLookUps.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUps_ColumnHeaderMouseClick);
            this.dgLookUps.SelectionChanged += new System.EventHandler(this.dgLookUps_SelectionChanged);
            // 
            // colID
            // 
            this.colID.FillWeight = 50F;
            this.colID.HeaderText = "ID";
            this.colID.Name = "colID";
            this.colID.ReadOnly = true;
            // 
            // colName
            // 
            this.colName.HeaderText = "Name";
            this.colName.Name = "colName";
            this.colName.ReadOnly = true;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.chbxValidateFullPartNumbers);
            this.groupBox1.Controls.Add(this.tsLookUp);
            this.groupBox1.Controls.Add(this.btnRemoveValue);
            this.groupBox1.Controls.Add(this.btnAddValue);
            this.groupBox1.Controls.Add(this.lblCurrentLookup);
            this.groupBox1.Controls.Add(this.dgLookUp);
            this.groupBox1.Controls.Add(this.tvFields);
            this.groupBox1.Controls.Add(this.lblAvailable);
            this.groupBox1.Controls.Add(this.ldlID);
            this.groupBox1.Controls.Add(this.txtID);
            this.groupBox1.Controls.Add(this.btnCancel);
            this.groupBox1.Controls.Add(this.btnSave);
            this.groupBox1.Controls.Add(this.lblName);
            this.groupBox1.Controls.Add(this.txtName);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(692, 487);
            this.groupBox1.TabIndex = 8;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Lookup Properties";
            // 
            // chbxValidateFullPartNumbers
            // 
            this.chbxValidateFullPartNumbers.AutoSize = true;
            this.chbxValidateFullPartNumbers.Location = new System.Drawing.Point(342, 71);
            this.chbxValidateFullPartNumbers.Name = "chbxValidateFullPartNumbers";
            this.chbxValidateFullPartNumbers.Size = new System.Drawing.Size(144, 17);
            this.chbxValidateFullPartNumbers.TabIndex = 24;
            this.chbxValidateFullPartNumbers.Text = "Validate full part numbers";
            this.chbxValidateFullPartNumbers.UseVisualStyleBackColor = true;
            this.chbxValidateFullPartNumbers.CheckedChanged += new System.EventHandler(this.chbxValidateFullPartNumbers_CheckedChanged);
            // 
            // tsLookUp
            // 
            this.tsLookUp.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tsLookUp.AutoSize = false;
            this.tsLookUp.Dock = System.Windows.Forms.DockStyle.None;
            this.tsLookUp.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsLookUp.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbNewRow,
            this.tsbInsertRow,
            this.tsbRemoveRow,
            this.toolStripSeparator2,
            this.tsbCopy,
            this.tsbPaste,
            this.tsbInsertRows,
            this.toolStripSeparator1,
            this.tsbGenerateAll,
            this.toolStripSeparator3,
            this.btnTableNotes});
            this.tsLookUp.Location = new System.Drawing.Point(232, 96);
            this.tsLookUp.Name = "tsLookUp";
            this.tsLookUp.Size = new System.Drawing.Size(450, 25);
            this.tsLookUp.TabIndex = 23;
            this.tsLookUp.Text = "toolStrip1";
            // 
            // tsbNewRow
            // 
            this.tsbNewRow.Image = ((System.Drawing.Image)(resources.GetObject("tsbNewRow.Image")));
            this.tsbNewRow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbNewRow.Name = "tsbNewRow";
            this.tsbNewRow.Size = new System.Drawing.Size(51, 22);
            this.tsbNewRow.Text = "&New";
            this.tsbNewRow.ToolTipText = "Create a new row";
            this.tsbNewRow.Click += new System.EventHandler(this.tsbNewRow_Click);
            // 
            // tsbInsertRow
            // 
            this.tsbInsertRow.Image = ((System.Drawing.Image)(resources.GetObject("tsbInsertRow.Image")));
            this.tsbInsertRow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbInsertRow.Name = "tsbInsertRow";
            this.tsbInsertRow.Size = new System.Drawing.Size(56, 22);
            this.tsbInsertRow.Text = "&Insert";
            this.tsbInsertRow.ToolTipText = "Insert a row";
            this.tsbInsertRow.Click += new System.EventHandler(this.tsbInsertRow_Click);
            // 
            // tsbRemoveRow
            // 
            this.tsbRemoveRow.Enabled = false;
            this.tsbRemoveRow.Image = ((System.Drawing.Image)(resources.GetObject("tsbRemoveRow.Image")));
            this.tsbRemoveRow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRemoveRow.Name = "tsbRemoveRow";
            this.tsbRemoveRow.Size = new System.Drawing.Size(70, 22);
            this.tsbRemoveRow.Text = "&Remove";
            this.tsbRemoveRow.ToolTipText = "Remove a row";
            this.tsbRemoveRow.Click += new System.EventHandler(this.tsbRemoveRow_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbCopy
            // 
            this.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCopy.Image = ((System.Drawing.Image)(resources.GetObject("tsbCopy.Image")));
            this.tsbCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCopy.Name = "tsbCopy";
            this.tsbCopy.Size = new System.Drawing.Size(23, 22);
            this.tsbCopy.Text = "&Copy";
            this.tsbCopy.ToolTipText = "Copy selected data";
            this.tsbCopy.Click += new System.EventHandler(this.tsbCopy_Click);
            // 
            // tsbPaste
            // 
            this.tsbPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbPaste.Image = ((System.Drawing.Image)(resources.GetObject("tsbPaste.Image")));
            this.tsbPaste.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbPaste.Name = "tsbPaste";
            this.tsbPaste.Size = new System.Drawing.Size(23, 22);
            this.tsbPaste.Text = "Paste";
            this.tsbPaste.ToolTipText = "Paste data from clipboard";
            this.tsbPaste.Click += new System.EventHandler(this.tsbPaste_Click);
            // 
            // tsbInsertRows
            // 
            this.tsbInsertRows.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbInsertRows.Image = ((System.Drawing.Image)(resources.GetObject("tsbInsertRows.Image")));
            this.tsbInsertRows.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbInsertRows.Name = "tsbInsertRows";
            this.tsbInsertRows.Size = new System.Drawing.Size(23, 22);
            this.tsbInsertRows.Text = "Insert Copied Rows";
            this.tsbInsertRows.ToolTipText = "Insert copied rows";
            this.tsbInsertRows.Click += new System.EventHandler(this.tsbInsertRows_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbGenerateAll
            // 
            this.tsbGenerateAll.Enabled = false;
            this.tsbGenerateAll.Image = ((System.Drawing.Image)(resources.GetObject("tsbGenerateAll.Image")));
            this.tsbGenerateAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbGenerateAll.Name = "tsbGenerateAll";
            this.tsbGenerateAll.Size = new System.Drawing.Size(74, 22);
            this.tsbGenerateAll.Text = "&Generate";
            this.tsbGenerateAll.ToolTipText = "Generate all combinations";
            this.tsbGenerateAll.Click += new System.EventHandler(this.tsbGenerateAll_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // btnTableNotes
            // 
            this.btnTableNotes.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnTableNotes.Name = "btnTableNotes";
            this.btnTableNotes.Size = new System.Drawing.Size(42, 22);
            this.btnTableNotes.Text = "N&otes";
            this.btnTableNotes.ToolTipText = "View table notes";
            this.btnTableNotes.Click += new System.EventHandler(this.btnTableNotes_Click);
            // 
            // btnRemoveValue
            // 
            this.btnRemoveValue.Enabled = false;
            this.btnRemoveValue.Location = new System.Drawing.Point(204, 208);
            this.btnRemoveValue.Name = "btnRemoveValue";
            this.btnRemoveValue.Size = new System.Drawing.Size(24, 23);
            this.btnRemoveValue.TabIndex = 22;
            this.btnRemoveValue.Text = "<";
            this.btnRemoveValue.UseVisualStyleBackColor = true;
            this.btnRemoveValue.Click += new System.EventHandler(this.btnRemoveValue_Click);
            // 
            // btnAddValue
            // 
            this.btnAddValue.Enabled = false;
            this.btnAddValue.Location = new System.Drawing.Point(204, 184);
            this.btnAddValue.Name = "btnAddValue";
            this.btnAddValue.Size = new System.Drawing.Size(24, 23);
            this.btnAddValue.TabIndex = 21;
            this.btnAddValue.Text = ">";
            this.btnAddValue.UseVisualStyleBackColor = true;
            this.btnAddValue.Click += new System.EventHandler(this.btnAddValue_Click);
            // 
            // lblCurrentLookup
            // 
            this.lblCurrentLookup.AutoSize = true;
            this.lblCurrentLookup.Location = new System.Drawing.Point(232, 72);
            this.lblCurrentLookup.Name = "lblCurrentLookup";
            this.lblCurrentLookup.Size = new System.Drawing.Size(83, 13);
            this.lblCurrentLookup.TabIndex = 20;
            this.lblCurrentLookup.Text = "Current Lookup:";
            // 
            // dgLookUp
            // 
            this.dgLookUp.AllowUserToAddRows = false;
            this.dgLookUp.AllowUserToDeleteRows = false;
            this.dgLookUp.AllowUserToResizeRows = false;
            this.dgLookUp.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgLookUp.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgLookUp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgLookUp.Location = new System.Drawing.Point(232, 124);
            this.dgLookUp.Name = "dgLookUp";
            this.dgLookUp.ReadOnly = true;
            this.dgLookUp.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.dgLookUp.ShowCellErrors = false;
            this.dgLookUp.ShowEditingIcon = false;
            this.dgLookUp.ShowRowErrors = false;
            this.dgLookUp.Size = new System.Drawing.Size(450, 327);
            this.dgLookUp.TabIndex = 19;
            this.dgLookUp.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUp_CellMouseDown);
            this.dgLookUp.CellPainting += new System.Windows.Forms.DataGridViewCellPaintingEventHandler(this.dgLookUp_CellPainting);
            this.dgLookUp.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgLookUp_CellValidating);
            this.dgLookUp.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgLookUp_CellValueChanged);
            this.dgLookUp.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUp_ColumnHeaderMouseClick);
            this.dgLookUp.CurrentCellChanged += new System.EventHandler(this.dgLookUp_CurrentCellChanged);
            this.dgLookUp.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgLookUp_DataError);
            this.dgLookUp.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgLookUp_EditingControlShowing);
            this.dgLookUp.SortCompare += new System.Windows.Forms.DataGridViewSortCompareEventHandler(this.dgLookUp_SortCompare);
            this.dgLookUp.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgLookUp_KeyDown);
            this.dgLookUp.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dgLookUp_MouseDown);
            this.dgLookUp.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dgLookUp_MouseUp);
            // 
            // tvFields
            // 
            this.tvFields.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.tvFields.Enabled = false;
            this.tvFields.HideSelection = false;
            this.tvFields.Location = new System.Drawing.Point(8, 92);
            this.tvFields.Name = "tvFields";
            this.tvFields.Size = new System.Drawing.Size(192, 359);
            this.tvFields.TabIndex = 18;
            this.tvFields.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvFields_AfterSelect);
            this.tvFields.DoubleClick += new System.EventHandler(this.tvFields_DoubleClick);
            this.tvFields.KeyUp += new System.Windows.Forms.KeyEventHandler(this.tvFields_KeyUp);
            // 
            // lblAvailable
            // 
            this.lblAvailable.AutoSize = true;
            this.lblAvailable.Location = new System.Drawing.Point(8, 72);
            this.lblAvailable.Name = "lblAvailable";
            this.lblAvailable.Size = new System.Drawing.Size(83, 13);
            this.lblAvailable.TabIndex = 17;
            this.lblAvailable.Text = "Available Fields:";
            // 
            // ldlID
            // 
            this.ldlID.AutoSize = true;
            this.ldlID.Location = new System.Drawing.Point(8, 24);
            this.ldlID.Name = "ldlID";
            this.ldlID.Size = new System.Drawing.Size(21, 13);
            this.ldlID.TabIndex = 13;
            this.ldlID.Text = "ID:";
            // 
            // txtID
            // 
            this.txtID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtID.Enabled = false;
            this.txtID.Location = new System.Drawing.Point(52, 20);
            this.txtID.Name = "txtID";
            this.txtID.Size = new System.Drawing.Size(176, 20);
            this.txtID.TabIndex = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Enabled = false;
            this.btnCancel.Location = new System.Drawing.Point(610, 456);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Enabled = false;
            this.btnSave.Location = new System.Drawing.Point(533, 456);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 4;
            this.btnSave.Text = "Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(8, 48);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(38, 13);
            this.lblName.TabIndex = 1;
            this.lblName.Text = "Name:";
            // 
            // txtName
            // 
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtName.Enabled = false;
            this.txtName.Location = new System.Drawing.Point(52, 44);
            this.txtName.MaxLength = 50;
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(176, 20);
            this.txtName.TabIndex = 1;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.Location = new System.Drawing.Point(865, 503);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 18;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnEdit.Location = new System.Drawing.Point(88, 503);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(75, 23);
            this.btnEdit.TabIndex = 16;
            this.btnEdit.Text = "Edit";
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnRemove.Location = new System.Drawing.Point(169, 503);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(75, 23);
            this.btnRemove.TabIndex = 17;
            this.btnRemove.Text = "Remove";
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnAdd.Location = new System.Drawing.Point(7, 503);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 15;
            this.btnAdd.Text = "Add";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCopy.Location = new System.Drawing.Point(250, 503);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(75, 23);
            this.btnCopy.TabIndex = 20;
            this.btnCopy.Text = "Copy";
            this.btnCopy.UseVisualStyleBackColor = true;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // frmLookUps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(949, 534);
            this.Controls.Add(this.btnCopy);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.btnAdd);
            this.MinimizeBox = false;
            this.Name = "frmLookUps";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Add/Edit Lookups";
            this.Load += new System.EventHandler(this.frmLookUps_Load);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUps)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.tsLookUp.ResumeLayout(false);
            this.tsLookUp.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUp)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.DataGridView dgLookUps;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label lblAvailable;
        private System.Windows.Forms.Label ldlID;
        private System.Windows.Forms.TextBox txtID;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnRemove;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.TreeView tvFields;
        private System.Windows.Forms.Button btnRemoveValue;
        private System.Windows.Forms.Button btnAddValue;
        private System.Windows.Forms.Label lblCurrentLookup;
        private System.Windows.Forms.DataGridView dgLookUp;
        private System.Windows.Forms.ToolStrip tsLookUp;
        private System.Windows.Forms.ToolStripButton tsbRemoveRow;
        private System.Windows.Forms.ToolStripButton tsbNewRow;
        private System.Windows.Forms.ToolStripButton tsbCopy;
        private System.Windows.Forms.ToolStripButton tsbInsertRow;
        private System.Windows.Forms.ToolStripButton tsbGenerateAll;
        private System.Windows.Forms.Button btnCopy;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton tsbPaste;
        private System.Windows.Forms.ToolStripButton tsbInsertRows;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.CheckBox chbxValidateFullPartNumbers;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripButton btnTableNotes;
        private System.Windows.Forms.DataGridViewTextBoxColumn colID;
        private System.Windows.Forms.DataGridViewTextBoxColumn colName;
    }
}
