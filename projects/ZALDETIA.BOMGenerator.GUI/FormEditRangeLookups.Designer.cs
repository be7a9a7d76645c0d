namespace ZALDETIA.BOMGenerator.GUI
{
    partial class FormEditRangeLookups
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEditRangeLookups));
            this.splitContainer = new System.Windows.Forms.SplitContainer();
            this.pnlDgvRange = new System.Windows.Forms.Panel();
            this.dgvRange = new System.Windows.Forms.DataGridView();
            this.clmnRanges = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pnlToolstrip1 = new System.Windows.Forms.Panel();
            this.tsRangeMain = new System.Windows.Forms.ToolStrip();
            this.btnRangeAdd = new System.Windows.Forms.ToolStripButton();
            this.btnRangeEdit = new System.Windows.Forms.ToolStripButton();
            this.btnRangeDelete = new System.Windows.Forms.ToolStripButton();
            this.btnRangeCopy = new System.Windows.Forms.ToolStripButton();
            this.pnlDgvRecords = new System.Windows.Forms.Panel();
            this.dgvRangeRecords = new System.Windows.Forms.DataGridView();
            this.clmnMin = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmnMax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmnValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pnlParams = new System.Windows.Forms.Panel();
            this.cboRangeVariables = new System.Windows.Forms.ComboBox();
            this.tbxRangeName = new System.Windows.Forms.TextBox();
            this.lblRangeVariable = new System.Windows.Forms.Label();
            this.lblRangeTableName = new System.Windows.Forms.Label();
            this.pnlToolstrip2 = new System.Windows.Forms.Panel();
            this.tsRangeEdit = new System.Windows.Forms.ToolStrip();
            this.btnRangeUp = new System.Windows.Forms.ToolStripButton();
            this.btnRangeDown = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnRangeAddRow = new System.Windows.Forms.ToolStripButton();
            this.btnRangeDeleteRow = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCopy = new System.Windows.Forms.ToolStripButton();
            this.tsbPaste = new System.Windows.Forms.ToolStripButton();
            this.tsbInsert = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnRangeSave = new System.Windows.Forms.ToolStripButton();
            this.btnRangeCancel = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.btnTableNotes = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).BeginInit();
            this.splitContainer.Panel1.SuspendLayout();
            this.splitContainer.Panel2.SuspendLayout();
            this.splitContainer.SuspendLayout();
            this.pnlDgvRange.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvRange)).BeginInit();
            this.pnlToolstrip1.SuspendLayout();
            this.tsRangeMain.SuspendLayout();
            this.pnlDgvRecords.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvRangeRecords)).BeginInit();
            this.pnlParams.SuspendLayout();
            this.pnlToolstrip2.SuspendLayout();
            this.tsRangeEdit.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer
            // 
            this.splitContainer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitContainer.IsSplitterFixed = true;
            this.splitContainer.Location = new System.Drawing.Point(4, 4);
            this.splitContainer.Name = "splitContainer";
            // 
            // splitContainer.Panel1
            // 
            this.splitContainer.Panel1.Controls.Add(this.pnlDgvRange);
            this.splitContainer.Panel1.Controls.Add(this.pnlToolstrip1);
            // 
            // splitContainer.Panel2
            // 
            this.splitContainer.Panel2.Controls.Add(this.pnlDgvRecords);
            this.splitContainer.Panel2.Controls.Add(this.pnlParams);
            this.splitContainer.Panel2.Controls.Add(this.pnlToolstrip2);
            this.splitContainer.Size = new System.Drawing.Size(824, 312);
            this.splitContainer.SplitterDistance = 220;
            this.splitContainer.SplitterWidth = 5;
            this.splitContainer.TabIndex = 1;
            // 
            // pnlDgvRange
            // 
            this.pnlDgvRange.Controls.Add(this.dgvRange);
            this.pnlDgvRange.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDgvRange.Location = new System.Drawing.Point(0, 25);
            this.pnlDgvRange.Name = "pnlDgvRange";
            this.pnlDgvRange.Size = new System.Drawing.Size(216, 283);
            this.pnlDgvRange.TabIndex = 5;
            // 
            // dgvRange
            // 
            this.dgvRange.AllowUserToAddRows = false;
            this.dgvRange.AllowUserToDeleteRows = false;
            this.dgvRange.AllowUserToResizeRows = false;
            this.dgvRange.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvRange.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvRange.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmnRanges});
            this.dgvRange.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvRange.Location = new System.Drawing.Point(0, 0);
            this.dgvRange.MultiSelect = false;
            this.dgvRange.Name = "dgvRange";
            this.dgvRange.ReadOnly = true;
            this.dgvRange.RowHeadersVisible = false;
            this.dgvRange.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvRange.Size = new System.Drawing.Size(216, 283);
            this.dgvRange.TabIndex = 3;
            this.dgvRange.SelectionChanged += new System.EventHandler(this.dgvRange_SelectionChanged);
            // 
            // clmnRanges
            // 
            dataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black;
            this.clmnRanges.DefaultCellStyle = dataGridViewCellStyle1;
            this.clmnRanges.HeaderText = "Name";
            this.clmnRanges.Name = "clmnRanges";
            this.clmnRanges.ReadOnly = true;
            // 
            // pnlToolstrip1
            // 
            this.pnlToolstrip1.Controls.Add(this.tsRangeMain);
            this.pnlToolstrip1.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlToolstrip1.Location = new System.Drawing.Point(0, 0);
            this.pnlToolstrip1.Name = "pnlToolstrip1";
            this.pnlToolstrip1.Size = new System.Drawing.Size(216, 25);
            this.pnlToolstrip1.TabIndex = 4;
            // 
            // tsRangeMain
            // 
            this.tsRangeMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsRangeMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsRangeMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnRangeAdd,
            this.btnRangeEdit,
            this.btnRangeDelete,
            this.btnRangeCopy});
            this.tsRangeMain.Location = new System.Drawing.Point(0, 0);
            this.tsRangeMain.Name = "tsRangeMain";
            this.tsRangeMain.Size = new System.Drawing.Size(216, 25);
            this.tsRangeMain.TabIndex = 2;
            this.tsRangeMain.Text = "toolStrip1";
            // 
            // btnRangeAdd
            // 
            this.btnRangeAdd.ForeColor = System.Drawing.SystemColors.WindowText;
            this.btnRangeAdd.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeAdd.Image")));
            this.btnRangeAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeAdd.Name = "btnRangeAdd";
            this.btnRangeAdd.Size = new System.Drawing.Size(49, 22);
            this.btnRangeAdd.Text = "Add";
            this.btnRangeAdd.ToolTipText = "Add new range lookup";
            this.btnRangeAdd.Click += new System.EventHandler(this.btnRangeAdd_Click);
            // 
            // btnRangeEdit
            // 
            this.btnRangeEdit.ForeColor = System.Drawing.SystemColors.WindowText;
            this.btnRangeEdit.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeEdit.Image")));
            this.btnRangeEdit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeEdit.Name = "btnRangeEdit";
            this.btnRangeEdit.Size = new System.Drawing.Size(47, 22);
            this.btnRangeEdit.Text = "Edit";
            this.btnRangeEdit.ToolTipText = "Edit current range lookup";
            this.btnRangeEdit.Click += new System.EventHandler(this.btnRangeEdit_Click);
            // 
            // btnRangeDelete
            // 
            this.btnRangeDelete.ForeColor = System.Drawing.SystemColors.WindowText;
            this.btnRangeDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeDelete.Image")));
            this.btnRangeDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeDelete.Name = "btnRangeDelete";
            this.btnRangeDelete.Size = new System.Drawing.Size(60, 22);
            this.btnRangeDelete.Text = "Delete";
            this.btnRangeDelete.ToolTipText = "Delete current range lookup";
            this.btnRangeDelete.Click += new System.EventHandler(this.btnRangeDelete_Click);
            // 
            // btnRangeCopy
            // 
            this.btnRangeCopy.ForeColor = System.Drawing.SystemColors.WindowText;
            this.btnRangeCopy.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeCopy.Image")));
            this.btnRangeCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeCopy.Name = "btnRangeCopy";
            this.btnRangeCopy.Size = new System.Drawing.Size(55, 22);
            this.btnRangeCopy.Text = "Copy";
            this.btnRangeCopy.ToolTipText = "Copy current range lookup";
            this.btnRangeCopy.Click += new System.EventHandler(this.btnRangeCopy_Click);
            // 
            // pnlDgvRecords
            // 
            this.pnlDgvRecords.Controls.Add(this.dgvRangeRecords);
            this.pnlDgvRecords.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDgvRecords.Location = new System.Drawing.Point(0, 85);
            this.pnlDgvRecords.Name = "pnlDgvRecords";
            this.pnlDgvRecords.Size = new System.Drawing.Size(595, 223);
            this.pnlDgvRecords.TabIndex = 14;
            // 
            // dgvRangeRecords
            // 
            this.dgvRangeRecords.AllowUserToAddRows = false;
            this.dgvRangeRecords.AllowUserToDeleteRows = false;
            this.dgvRangeRecords.AllowUserToResizeColumns = false;
            this.dgvRangeRecords.AllowUserToResizeRows = false;
            this.dgvRangeRecords.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvRangeRecords.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgvRangeRecords.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvRangeRecords.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmnMin,
            this.clmnMax,
            this.clmnValue});
            this.dgvRangeRecords.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvRangeRecords.Location = new System.Drawing.Point(0, 0);
            this.dgvRangeRecords.Name = "dgvRangeRecords";
            this.dgvRangeRecords.ReadOnly = true;
            this.dgvRangeRecords.Size = new System.Drawing.Size(595, 223);
            this.dgvRangeRecords.TabIndex = 11;
            this.dgvRangeRecords.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvRangeRecords_CellMouseDown);
            this.dgvRangeRecords.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvRangeRecords_CellValidated);
            this.dgvRangeRecords.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvRangeRecords_CellValidating);
            this.dgvRangeRecords.CurrentCellChanged += new System.EventHandler(this.dgvRangeRecords_CurrentCellChanged);
            this.dgvRangeRecords.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvRangeRecords_EditingControlShowing);
            this.dgvRangeRecords.RowHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvRangeRecords_RowHeaderMouseClick);
            this.dgvRangeRecords.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvRangeRecords_KeyDown);
            this.dgvRangeRecords.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dgvRangeRecords_MouseDown);
            this.dgvRangeRecords.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dgvRangeRecords_MouseUp);
            // 
            // clmnMin
            // 
            this.clmnMin.HeaderText = "Min";
            this.clmnMin.Name = "clmnMin";
            this.clmnMin.ReadOnly = true;
            // 
            // clmnMax
            // 
            this.clmnMax.HeaderText = "Max";
            this.clmnMax.Name = "clmnMax";
            this.clmnMax.ReadOnly = true;
            // 
            // clmnValue
            // 
            this.clmnValue.HeaderText = "Value";
            this.clmnValue.Name = "clmnValue";
            this.clmnValue.ReadOnly = true;
            // 
            // pnlParams
            // 
            this.pnlParams.Controls.Add(this.cboRangeVariables);
            this.pnlParams.Controls.Add(this.tbxRangeName);
            this.pnlParams.Controls.Add(this.lblRangeVariable);
            this.pnlParams.Controls.Add(this.lblRangeTableName);
            this.pnlParams.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlParams.Location = new System.Drawing.Point(0, 25);
            this.pnlParams.Name = "pnlParams";
            this.pnlParams.Size = new System.Drawing.Size(595, 60);
            this.pnlParams.TabIndex = 13;
            // 
            // cboRangeVariables
            // 
            this.cboRangeVariables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboRangeVariables.Location = new System.Drawing.Point(109, 31);
            this.cboRangeVariables.Name = "cboRangeVariables";
            this.cboRangeVariables.Size = new System.Drawing.Size(228, 21);
            this.cboRangeVariables.TabIndex = 10;
            // 
            // tbxRangeName
            // 
            this.tbxRangeName.Location = new System.Drawing.Point(109, 7);
            this.tbxRangeName.Name = "tbxRangeName";
            this.tbxRangeName.Size = new System.Drawing.Size(228, 20);
            this.tbxRangeName.TabIndex = 8;
            // 
            // lblRangeVariable
            // 
            this.lblRangeVariable.AutoSize = true;
            this.lblRangeVariable.ForeColor = System.Drawing.Color.Black;
            this.lblRangeVariable.Location = new System.Drawing.Point(3, 34);
            this.lblRangeVariable.Name = "lblRangeVariable";
            this.lblRangeVariable.Size = new System.Drawing.Size(48, 13);
            this.lblRangeVariable.TabIndex = 9;
            this.lblRangeVariable.Text = "Variable:";
            // 
            // lblRangeTableName
            // 
            this.lblRangeTableName.AutoSize = true;
            this.lblRangeTableName.ForeColor = System.Drawing.Color.Black;
            this.lblRangeTableName.Location = new System.Drawing.Point(3, 10);
            this.lblRangeTableName.Name = "lblRangeTableName";
            this.lblRangeTableName.Size = new System.Drawing.Size(66, 13);
            this.lblRangeTableName.TabIndex = 7;
            this.lblRangeTableName.Text = "Table name:";
            // 
            // pnlToolstrip2
            // 
            this.pnlToolstrip2.Controls.Add(this.tsRangeEdit);
            this.pnlToolstrip2.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlToolstrip2.Location = new System.Drawing.Point(0, 0);
            this.pnlToolstrip2.Name = "pnlToolstrip2";
            this.pnlToolstrip2.Size = new System.Drawing.Size(595, 25);
            this.pnlToolstrip2.TabIndex = 12;
            // 
            // tsRangeEdit
            // 
            this.tsRangeEdit.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsRangeEdit.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsRangeEdit.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnRangeUp,
            this.btnRangeDown,
            this.toolStripSeparator1,
            this.btnRangeAddRow,
            this.btnRangeDeleteRow,
            this.toolStripSeparator2,
            this.tsbCopy,
            this.tsbPaste,
            this.tsbInsert,
            this.toolStripSeparator3,
            this.btnRangeSave,
            this.btnRangeCancel,
            this.toolStripSeparator4,
            this.btnTableNotes});
            this.tsRangeEdit.Location = new System.Drawing.Point(0, 0);
            this.tsRangeEdit.Name = "tsRangeEdit";
            this.tsRangeEdit.Size = new System.Drawing.Size(595, 25);
            this.tsRangeEdit.TabIndex = 6;
            this.tsRangeEdit.Text = "toolStrip1";
            // 
            // btnRangeUp
            // 
            this.btnRangeUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnRangeUp.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeUp.Image")));
            this.btnRangeUp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeUp.Name = "btnRangeUp";
            this.btnRangeUp.Size = new System.Drawing.Size(23, 22);
            this.btnRangeUp.Text = "toolStripButton1";
            this.btnRangeUp.ToolTipText = "Move row up";
            this.btnRangeUp.Click += new System.EventHandler(this.btnRangeUp_Click);
            // 
            // btnRangeDown
            // 
            this.btnRangeDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnRangeDown.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeDown.Image")));
            this.btnRangeDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeDown.Name = "btnRangeDown";
            this.btnRangeDown.Size = new System.Drawing.Size(23, 22);
            this.btnRangeDown.Text = "toolStripButton2";
            this.btnRangeDown.ToolTipText = "Move row down";
            this.btnRangeDown.Click += new System.EventHandler(this.btnRangeDown_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // btnRangeAddRow
            // 
            this.btnRangeAddRow.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeAddRow.Image")));
            this.btnRangeAddRow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeAddRow.Name = "btnRangeAddRow";
            this.btnRangeAddRow.Size = new System.Drawing.Size(75, 22);
            this.btnRangeAddRow.Text = "Add Row";
            this.btnRangeAddRow.ToolTipText = "Creates a new row";
            this.btnRangeAddRow.Click += new System.EventHandler(this.btnRangeAddRow_Click);
            // 
            // btnRangeDeleteRow
            // 
            this.btnRangeDeleteRow.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeDeleteRow.Image")));
            this.btnRangeDeleteRow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeDeleteRow.Name = "btnRangeDeleteRow";
            this.btnRangeDeleteRow.Size = new System.Drawing.Size(86, 22);
            this.btnRangeDeleteRow.Text = "Delete Row";
            this.btnRangeDeleteRow.ToolTipText = "Deletes the current row";
            this.btnRangeDeleteRow.Click += new System.EventHandler(this.btnRangeDeleteRow_Click);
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
            this.tsbCopy.Text = "Copy";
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
            // tsbInsert
            // 
            this.tsbInsert.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbInsert.Image = ((System.Drawing.Image)(resources.GetObject("tsbInsert.Image")));
            this.tsbInsert.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbInsert.Name = "tsbInsert";
            this.tsbInsert.Size = new System.Drawing.Size(23, 22);
            this.tsbInsert.Text = "Insert Copied Rows";
            this.tsbInsert.ToolTipText = "Insert copied rows";
            this.tsbInsert.Click += new System.EventHandler(this.tsbInsert_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // btnRangeSave
            // 
            this.btnRangeSave.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeSave.Image")));
            this.btnRangeSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeSave.Name = "btnRangeSave";
            this.btnRangeSave.Size = new System.Drawing.Size(51, 22);
            this.btnRangeSave.Text = "Save";
            this.btnRangeSave.ToolTipText = "Save changes";
            this.btnRangeSave.Click += new System.EventHandler(this.btnRangeSave_Click);
            // 
            // btnRangeCancel
            // 
            this.btnRangeCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnRangeCancel.Image")));
            this.btnRangeCancel.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRangeCancel.Name = "btnRangeCancel";
            this.btnRangeCancel.Size = new System.Drawing.Size(63, 22);
            this.btnRangeCancel.Text = "Cancel";
            this.btnRangeCancel.Click += new System.EventHandler(this.btnRangeCancel_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(6, 25);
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
            // FormEditRangeLookups
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(840, 328);
            this.Controls.Add(this.splitContainer);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormEditRangeLookups";
            this.Text = "Range Lookups";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormEditRangeLookups_FormClosing);
            this.Load += new System.EventHandler(this.FormEditRangeLookups_Load);
            this.splitContainer.Panel1.ResumeLayout(false);
            this.splitContainer.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).EndInit();
            this.splitContainer.ResumeLayout(false);
            this.pnlDgvRange.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvRange)).EndInit();
            this.pnlToolstrip1.ResumeLayout(false);
            this.pnlToolstrip1.PerformLayout();
            this.tsRangeMain.ResumeLayout(false);
            this.tsRangeMain.PerformLayout();
            this.pnlDgvRecords.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvRangeRecords)).EndInit();
            this.pnlParams.ResumeLayout(false);
            this.pnlParams.PerformLayout();
            this.pnlToolstrip2.ResumeLayout(false);
            this.pnlToolstrip2.PerformLayout();
            this.tsRangeEdit.ResumeLayout(false);
            this.tsRangeEdit.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer;
        private System.Windows.Forms.ToolStrip tsRangeMain;
        private System.Windows.Forms.ToolStripButton btnRangeAdd;
        private System.Windows.Forms.ToolStripButton btnRangeEdit;
        private System.Windows.Forms.ToolStripButton btnRangeDelete;
        private System.Windows.Forms.DataGridView dgvRange;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmnRanges;
        private System.Windows.Forms.DataGridView dgvRangeRecords;
        private System.Windows.Forms.ComboBox cboRangeVariables;
        private System.Windows.Forms.TextBox tbxRangeName;
        private System.Windows.Forms.Label lblRangeVariable;
        private System.Windows.Forms.Label lblRangeTableName;
        private System.Windows.Forms.ToolStrip tsRangeEdit;
        private System.Windows.Forms.ToolStripButton btnRangeUp;
        private System.Windows.Forms.ToolStripButton btnRangeDown;
        private System.Windows.Forms.ToolStripButton btnRangeAddRow;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton btnRangeDeleteRow;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton btnRangeSave;
        private System.Windows.Forms.ToolStripButton btnRangeCancel;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmnMin;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmnMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmnValue;
        private System.Windows.Forms.ToolStripButton btnRangeCopy;
        private System.Windows.Forms.ToolStripButton tsbCopy;
        private System.Windows.Forms.ToolStripButton tsbPaste;
        private System.Windows.Forms.ToolStripButton tsbInsert;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripButton btnTableNotes;
        private System.Windows.Forms.Panel pnlToolstrip1;
        private System.Windows.Forms.Panel pnlDgvRange;
        private System.Windows.Forms.Panel pnlToolstrip2;
        private System.Windows.Forms.Panel pnlParams;
        private System.Windows.Forms.Panel pnlDgvRecords;
    }
}
