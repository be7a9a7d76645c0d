using System.Windows.Forms;
using System;

namespace WeltaRiaEditor
{
    partial class FormCallSizeGroups : Form
    {
        #region Private Enumeration
        private enum CellDataTypes
        {
            Checkbox = 0,
            Combobox,
            Float,
            ReadOnly,
            Text
        }
        #endregion

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormCallSizeGroups));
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
            this.spcCallSizes = new System.Windows.Forms.SplitContainer();
            this.dgvCSGroups = new System.Windows.Forms.DataGridView();
            this.clmnCSGroups = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tspCallSizeMain = new System.Windows.Forms.ToolStrip();
            this.tsbCSAdd = new System.Windows.Forms.ToolStripButton();
            this.tsbCSEdit = new System.Windows.Forms.ToolStripButton();
            this.tsbCSDelete = new System.Windows.Forms.ToolStripButton();
            this.tsbCSCopy = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCSSave = new System.Windows.Forms.ToolStripButton();
            this.tsbCSCancel = new System.Windows.Forms.ToolStripButton();
            this.splitContainerCasesAndSizes = new System.Windows.Forms.SplitContainer();
            this.groupBoxCases = new System.Windows.Forms.GroupBox();
            this.dgvCases = new System.Windows.Forms.DataGridView();
            this.colCaseSeries = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colCaseProductType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colCaseShape = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colCaseBaseProductType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colCaseProductConfiguration = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.toolStripCases = new System.Windows.Forms.ToolStrip();
            this.tsbCSAddCase = new System.Windows.Forms.ToolStripButton();
            this.tsbCSCopyCase = new System.Windows.Forms.ToolStripButton();
            this.tsbCSDeleteCase = new System.Windows.Forms.ToolStripButton();
            this.groupBoxSizes = new System.Windows.Forms.GroupBox();
            this.dgvCallSizes = new System.Windows.Forms.DataGridView();
            this.toolStripSizes = new System.Windows.Forms.ToolStrip();
            this.tsbCSAddHeight = new System.Windows.Forms.ToolStripButton();
            this.tsbCSDeleteHeight = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCSAddWidth = new System.Windows.Forms.ToolStripButton();
            this.tsbCSDeleteWidth = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCSCopyCallSizes = new System.Windows.Forms.ToolStripButton();
            this.tsbCSPasteCallSizes = new System.Windows.Forms.ToolStripButton();
            this.groupBoxGroup = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelGroupDetails = new System.Windows.Forms.TableLayoutPanel();
            this.lblCSGroupName = new System.Windows.Forms.Label();
            this.labelLevel = new System.Windows.Forms.Label();
            this.tbxCSGroupName = new System.Windows.Forms.TextBox();
            this.cboLevel = new System.Windows.Forms.ComboBox();
            this.chkStandardRadius = new System.Windows.Forms.CheckBox();
            this.chkStandardGrid = new System.Windows.Forms.CheckBox();
            this.cboCallHeight = new System.Windows.Forms.ComboBox();
            this.labelCallHeightDropdown = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.flowLayoutPanelBottomButtons = new System.Windows.Forms.FlowLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.spcCallSizes)).BeginInit();
            this.spcCallSizes.Panel1.SuspendLayout();
            this.spcCallSizes.Panel2.SuspendLayout();
            this.spcCallSizes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSGroups)).BeginInit();
            this.tspCallSizeMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerCasesAndSizes)).BeginInit();
            this.splitContainerCasesAndSizes.Panel1.SuspendLayout();
            this.splitContainerCasesAndSizes.Panel2.SuspendLayout();
            this.splitContainerCasesAndSizes.SuspendLayout();
            this.groupBoxCases.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCases)).BeginInit();
            this.toolStripCases.SuspendLayout();
            this.groupBoxSizes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCallSizes)).BeginInit();
            this.toolStripSizes.SuspendLayout();
            this.groupBoxGroup.SuspendLayout();
            this.tableLayoutPanelGroupDetails.SuspendLayout();
            this.flowLayoutPanelBottomButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // spcCallSizes
            // 
            this.spcCallSizes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.spcCallSizes, "spcCallSizes");
            this.spcCallSizes.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.spcCallSizes.Name = "spcCallSizes";
            // 
            // spcCallSizes.Panel1
            // 
            this.spcCallSizes.Panel1.Controls.Add(this.dgvCSGroups);
            this.spcCallSizes.Panel1.Controls.Add(this.tspCallSizeMain);
            // 
            // spcCallSizes.Panel2
            // 
            this.spcCallSizes.Panel2.Controls.Add(this.splitContainerCasesAndSizes);
            this.spcCallSizes.Panel2.Controls.Add(this.groupBoxGroup);
            // 
            // dgvCSGroups
            // 
            this.dgvCSGroups.AllowUserToAddRows = false;
            this.dgvCSGroups.AllowUserToDeleteRows = false;
            this.dgvCSGroups.AllowUserToResizeRows = false;
            this.dgvCSGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSGroups.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvCSGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCSGroups.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmnCSGroups});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCSGroups.DefaultCellStyle = dataGridViewCellStyle2;
            resources.ApplyResources(this.dgvCSGroups, "dgvCSGroups");
            this.dgvCSGroups.MultiSelect = false;
            this.dgvCSGroups.Name = "dgvCSGroups";
            this.dgvCSGroups.ReadOnly = true;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSGroups.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvCSGroups.RowHeadersVisible = false;
            this.dgvCSGroups.SelectionChanged += new System.EventHandler(this.dgvCSGroups_SelectionChanged);
            this.dgvCSGroups.Sorted += new System.EventHandler(this.dgvCSGroups_Sorted);
            // 
            // clmnCSGroups
            // 
            resources.ApplyResources(this.clmnCSGroups, "clmnCSGroups");
            this.clmnCSGroups.Name = "clmnCSGroups";
            this.clmnCSGroups.ReadOnly = true;
            // 
            // tspCallSizeMain
            // 
            this.tspCallSizeMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tspCallSizeMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbCSAdd,
            this.tsbCSEdit,
            this.tsbCSDelete,
            this.tsbCSCopy,
            this.toolStripSeparator1,
            this.tsbCSSave,
            this.tsbCSCancel});
            resources.ApplyResources(this.tspCallSizeMain, "tspCallSizeMain");
            this.tspCallSizeMain.Name = "tspCallSizeMain";
            // 
            // tsbCSAdd
            // 
            this.tsbCSAdd.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbCSAdd, "tsbCSAdd");
            this.tsbCSAdd.Name = "tsbCSAdd";
            this.tsbCSAdd.Click += new System.EventHandler(this.tsbCSAdd_Click);
            // 
            // tsbCSEdit
            // 
            this.tsbCSEdit.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbCSEdit, "tsbCSEdit");
            this.tsbCSEdit.Name = "tsbCSEdit";
            this.tsbCSEdit.Click += new System.EventHandler(this.tsbCSEdit_Click);
            // 
            // tsbCSDelete
            // 
            this.tsbCSDelete.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbCSDelete, "tsbCSDelete");
            this.tsbCSDelete.Name = "tsbCSDelete";
            this.tsbCSDelete.Click += new System.EventHandler(this.tsbCSDelete_Click);
            // 
            // tsbCSCopy
            // 
            this.tsbCSCopy.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.tsbCSCopy, "tsbCSCopy");
            this.tsbCSCopy.Name = "tsbCSCopy";
            this.tsbCSCopy.Click += new System.EventHandler(this.tsbCSCopy_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // tsbCSSave
            // 
            this.tsbCSSave.Image = global::WeltaRiaEditor.Properties.Resources.XPSave;
            resources.ApplyResources(this.tsbCSSave, "tsbCSSave");
            this.tsbCSSave.Name = "tsbCSSave";
            this.tsbCSSave.Click += new System.EventHandler(this.tsbCSSave_Click);
            // 
            // tsbCSCancel
            // 
            this.tsbCSCancel.Image = global::WeltaRiaEditor.Properties.Resources.Cancel;
            resources.ApplyResources(this.tsbCSCancel, "tsbCSCancel");
            this.tsbCSCancel.Name = "tsbCSCancel";
            this.tsbCSCancel.Click += new System.EventHandler(this.tsbCSCancel_Click);
            // 
            // splitContainerCasesAndSizes
            // 
            resources.ApplyResources(this.splitContainerCasesAndSizes, "splitContainerCasesAndSizes");
            this.splitContainerCasesAndSizes.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitContainerCasesAndSizes.Name = "splitContainerCasesAndSizes";
            // 
            // splitContainerCasesAndSizes.Panel1
            // 
            this.splitContainerCasesAndSizes.Panel1.Controls.Add(this.groupBoxCases);
            // 
            // splitContainerCasesAndSizes.Panel2
            // 
            this.splitContainerCasesAndSizes.Panel2.Controls.Add(this.groupBoxSizes);
            // 
            // groupBoxCases
            // 
            this.groupBoxCases.Controls.Add(this.dgvCases);
            this.groupBoxCases.Controls.Add(this.toolStripCases);
            resources.ApplyResources(this.groupBoxCases, "groupBoxCases");
            this.groupBoxCases.Name = "groupBoxCases";
            this.groupBoxCases.TabStop = false;
            // 
            // dgvCases
            // 
            this.dgvCases.AllowUserToAddRows = false;
            this.dgvCases.AllowUserToDeleteRows = false;
            this.dgvCases.AllowUserToResizeRows = false;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.Color.DarkBlue;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.Color.White;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.DarkBlue;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.White;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCases.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvCases.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCases.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colCaseSeries,
            this.colCaseProductType,
            this.colCaseShape,
            this.colCaseBaseProductType,
            this.colCaseProductConfiguration});
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCases.DefaultCellStyle = dataGridViewCellStyle5;
            resources.ApplyResources(this.dgvCases, "dgvCases");
            this.dgvCases.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvCases.Name = "dgvCases";
            this.dgvCases.ReadOnly = true;
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle6.BackColor = System.Drawing.Color.DarkBlue;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = System.Drawing.Color.White;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.DarkBlue;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.White;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCases.RowHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgvCases.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders;
            dataGridViewCellStyle7.BackColor = System.Drawing.Color.White;
            dataGridViewCellStyle7.ForeColor = System.Drawing.Color.Black;
            this.dgvCases.RowsDefaultCellStyle = dataGridViewCellStyle7;
            this.dgvCases.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvCases.Sorted += new System.EventHandler(this.dgvCases_Sorted);
            // 
            // colCaseSeries
            // 
            this.colCaseSeries.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.colCaseSeries.DisplayStyleForCurrentCellOnly = true;
            resources.ApplyResources(this.colCaseSeries, "colCaseSeries");
            this.colCaseSeries.Name = "colCaseSeries";
            this.colCaseSeries.ReadOnly = true;
            this.colCaseSeries.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colCaseProductType
            // 
            this.colCaseProductType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.colCaseProductType.DisplayStyleForCurrentCellOnly = true;
            resources.ApplyResources(this.colCaseProductType, "colCaseProductType");
            this.colCaseProductType.Name = "colCaseProductType";
            this.colCaseProductType.ReadOnly = true;
            this.colCaseProductType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colCaseShape
            // 
            this.colCaseShape.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.colCaseShape.DisplayStyleForCurrentCellOnly = true;
            resources.ApplyResources(this.colCaseShape, "colCaseShape");
            this.colCaseShape.Name = "colCaseShape";
            this.colCaseShape.ReadOnly = true;
            this.colCaseShape.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colCaseBaseProductType
            // 
            this.colCaseBaseProductType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.colCaseBaseProductType.DisplayStyleForCurrentCellOnly = true;
            resources.ApplyResources(this.colCaseBaseProductType, "colCaseBaseProductType");
            this.colCaseBaseProductType.Name = "colCaseBaseProductType";
            this.colCaseBaseProductType.ReadOnly = true;
            this.colCaseBaseProductType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colCaseProductConfiguration
            // 
            this.colCaseProductConfiguration.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.colCaseProductConfiguration.DisplayStyleForCurrentCellOnly = true;
            resources.ApplyResources(this.colCaseProductConfiguration, "colCaseProductConfiguration");
            this.colCaseProductConfiguration.Name = "colCaseProductConfiguration";
            this.colCaseProductConfiguration.ReadOnly = true;
            this.colCaseProductConfiguration.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // toolStripCases
            // 
            this.toolStripCases.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripCases.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbCSAddCase,
            this.tsbCSCopyCase,
            this.tsbCSDeleteCase});
            resources.ApplyResources(this.toolStripCases, "toolStripCases");
            this.toolStripCases.Name = "toolStripCases";
            // 
            // tsbCSAddCase
            // 
            this.tsbCSAddCase.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbCSAddCase, "tsbCSAddCase");
            this.tsbCSAddCase.Name = "tsbCSAddCase";
            this.tsbCSAddCase.Click += new System.EventHandler(this.tsbCSAddCase_Click);
            // 
            // tsbCSCopyCase
            // 
            this.tsbCSCopyCase.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.tsbCSCopyCase, "tsbCSCopyCase");
            this.tsbCSCopyCase.Name = "tsbCSCopyCase";
            this.tsbCSCopyCase.Click += new System.EventHandler(this.tsbCSCopyCase_Click);
            // 
            // tsbCSDeleteCase
            // 
            this.tsbCSDeleteCase.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbCSDeleteCase, "tsbCSDeleteCase");
            this.tsbCSDeleteCase.Name = "tsbCSDeleteCase";
            this.tsbCSDeleteCase.Click += new System.EventHandler(this.tsbCSDeleteCase_Click);
            // 
            // groupBoxSizes
            // 
            this.groupBoxSizes.Controls.Add(this.dgvCallSizes);
            this.groupBoxSizes.Controls.Add(this.toolStripSizes);
            resources.ApplyResources(this.groupBoxSizes, "groupBoxSizes");
            this.groupBoxSizes.Name = "groupBoxSizes";
            this.groupBoxSizes.TabStop = false;
            // 
            // dgvCallSizes
            // 
            this.dgvCallSizes.AllowUserToAddRows = false;
            this.dgvCallSizes.AllowUserToDeleteRows = false;
            this.dgvCallSizes.AllowUserToResizeRows = false;
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCallSizes.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle8;
            this.dgvCallSizes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCallSizes.ColumnHeadersVisible = false;
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCallSizes.DefaultCellStyle = dataGridViewCellStyle9;
            resources.ApplyResources(this.dgvCallSizes, "dgvCallSizes");
            this.dgvCallSizes.Name = "dgvCallSizes";
            this.dgvCallSizes.ReadOnly = true;
            dataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCallSizes.RowHeadersDefaultCellStyle = dataGridViewCellStyle10;
            this.dgvCallSizes.RowHeadersVisible = false;
            this.dgvCallSizes.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvCallSizes_CellEnter);
            this.dgvCallSizes.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvCallSizes_CellMouseDown);
            this.dgvCallSizes.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvCallSizes_DataError);
            this.dgvCallSizes.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgv_EditingControlShowing);
            this.dgvCallSizes.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvCallSizes_KeyDown);
            this.dgvCallSizes.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dgvCallSizes_MouseUp);
            // 
            // toolStripSizes
            // 
            resources.ApplyResources(this.toolStripSizes, "toolStripSizes");
            this.toolStripSizes.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripSizes.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbCSAddHeight,
            this.tsbCSDeleteHeight,
            this.toolStripSeparator7,
            this.tsbCSAddWidth,
            this.tsbCSDeleteWidth,
            this.toolStripSeparator10,
            this.tsbCSCopyCallSizes,
            this.tsbCSPasteCallSizes});
            this.toolStripSizes.Name = "toolStripSizes";
            // 
            // tsbCSAddHeight
            // 
            this.tsbCSAddHeight.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbCSAddHeight, "tsbCSAddHeight");
            this.tsbCSAddHeight.Name = "tsbCSAddHeight";
            this.tsbCSAddHeight.Click += new System.EventHandler(this.tsbCSAddHeight_Click);
            // 
            // tsbCSDeleteHeight
            // 
            this.tsbCSDeleteHeight.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbCSDeleteHeight, "tsbCSDeleteHeight");
            this.tsbCSDeleteHeight.Name = "tsbCSDeleteHeight";
            this.tsbCSDeleteHeight.Click += new System.EventHandler(this.tsbCSDeleteHeight_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            resources.ApplyResources(this.toolStripSeparator7, "toolStripSeparator7");
            // 
            // tsbCSAddWidth
            // 
            this.tsbCSAddWidth.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbCSAddWidth, "tsbCSAddWidth");
            this.tsbCSAddWidth.Name = "tsbCSAddWidth";
            this.tsbCSAddWidth.Click += new System.EventHandler(this.tsbCSAddWidth_Click);
            // 
            // tsbCSDeleteWidth
            // 
            this.tsbCSDeleteWidth.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbCSDeleteWidth, "tsbCSDeleteWidth");
            this.tsbCSDeleteWidth.Name = "tsbCSDeleteWidth";
            this.tsbCSDeleteWidth.Click += new System.EventHandler(this.tsbCSDeleteWidth_Click);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            resources.ApplyResources(this.toolStripSeparator10, "toolStripSeparator10");
            // 
            // tsbCSCopyCallSizes
            // 
            this.tsbCSCopyCallSizes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCSCopyCallSizes.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.tsbCSCopyCallSizes, "tsbCSCopyCallSizes");
            this.tsbCSCopyCallSizes.Name = "tsbCSCopyCallSizes";
            this.tsbCSCopyCallSizes.Click += new System.EventHandler(this.tsbCSCopyCallSizes_Click);
            // 
            // tsbCSPasteCallSizes
            // 
            this.tsbCSPasteCallSizes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCSPasteCallSizes.Image = global::WeltaRiaEditor.Properties.Resources.XPPaste;
            resources.ApplyResources(this.tsbCSPasteCallSizes, "tsbCSPasteCallSizes");
            this.tsbCSPasteCallSizes.Name = "tsbCSPasteCallSizes";
            this.tsbCSPasteCallSizes.Click += new System.EventHandler(this.tsbCSPasteCallSizes_Click);
            // 
            // groupBoxGroup
            // 
            resources.ApplyResources(this.groupBoxGroup, "groupBoxGroup");
            this.groupBoxGroup.Controls.Add(this.tableLayoutPanelGroupDetails);
            this.groupBoxGroup.Name = "groupBoxGroup";
            this.groupBoxGroup.TabStop = false;
            // 
            // tableLayoutPanelGroupDetails
            // 
            resources.ApplyResources(this.tableLayoutPanelGroupDetails, "tableLayoutPanelGroupDetails");
            this.tableLayoutPanelGroupDetails.Controls.Add(this.lblCSGroupName, 0, 0);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.labelLevel, 0, 1);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.tbxCSGroupName, 1, 0);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.cboLevel, 1, 1);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.chkStandardRadius, 2, 2);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.chkStandardGrid, 2, 1);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.cboCallHeight, 1, 2);
            this.tableLayoutPanelGroupDetails.Controls.Add(this.labelCallHeightDropdown, 0, 2);
            this.tableLayoutPanelGroupDetails.Name = "tableLayoutPanelGroupDetails";
            // 
            // lblCSGroupName
            // 
            resources.ApplyResources(this.lblCSGroupName, "lblCSGroupName");
            this.lblCSGroupName.Name = "lblCSGroupName";
            // 
            // labelLevel
            // 
            resources.ApplyResources(this.labelLevel, "labelLevel");
            this.labelLevel.Name = "labelLevel";
            // 
            // tbxCSGroupName
            // 
            resources.ApplyResources(this.tbxCSGroupName, "tbxCSGroupName");
            this.tableLayoutPanelGroupDetails.SetColumnSpan(this.tbxCSGroupName, 2);
            this.tbxCSGroupName.Name = "tbxCSGroupName";
            // 
            // cboLevel
            // 
            resources.ApplyResources(this.cboLevel, "cboLevel");
            this.cboLevel.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboLevel.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLevel.FormattingEnabled = true;
            this.cboLevel.Name = "cboLevel";
            this.cboLevel.SelectionChangeCommitted += new System.EventHandler(this.cboLevel_SelectionChangeCommitted);
            // 
            // chkStandardRadius
            // 
            resources.ApplyResources(this.chkStandardRadius, "chkStandardRadius");
            this.chkStandardRadius.Name = "chkStandardRadius";
            this.chkStandardRadius.UseVisualStyleBackColor = true;
            this.chkStandardRadius.CheckedChanged += new System.EventHandler(this.chkStandardRadius_CheckedChanged);
            // 
            // chkStandardGrid
            // 
            resources.ApplyResources(this.chkStandardGrid, "chkStandardGrid");
            this.chkStandardGrid.Name = "chkStandardGrid";
            this.chkStandardGrid.UseVisualStyleBackColor = true;
            // 
            // cboCallHeight
            // 
            resources.ApplyResources(this.cboCallHeight, "cboCallHeight");
            this.cboCallHeight.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboCallHeight.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboCallHeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCallHeight.FormattingEnabled = true;
            this.cboCallHeight.Name = "cboCallHeight";
            this.cboCallHeight.SelectedIndexChanged += new System.EventHandler(this.cboCallHeight_SelectedIndexChanged);
            // 
            // labelCallHeightDropdown
            // 
            resources.ApplyResources(this.labelCallHeightDropdown, "labelCallHeightDropdown");
            this.labelCallHeightDropdown.Name = "labelCallHeightDropdown";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // dataGridViewTextBoxColumn1
            // 
            resources.ApplyResources(this.dataGridViewTextBoxColumn1, "dataGridViewTextBoxColumn1");
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            // 
            // flowLayoutPanelBottomButtons
            // 
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnClose);
            resources.ApplyResources(this.flowLayoutPanelBottomButtons, "flowLayoutPanelBottomButtons");
            this.flowLayoutPanelBottomButtons.Name = "flowLayoutPanelBottomButtons";
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.Controls.Add(this.spcCallSizes);
            this.Controls.Add(this.flowLayoutPanelBottomButtons);
            this.Name = "FormCallSizeGroups";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormCallSizeGroups_FormClosing);
            this.spcCallSizes.Panel1.ResumeLayout(false);
            this.spcCallSizes.Panel1.PerformLayout();
            this.spcCallSizes.Panel2.ResumeLayout(false);
            this.spcCallSizes.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.spcCallSizes)).EndInit();
            this.spcCallSizes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSGroups)).EndInit();
            this.tspCallSizeMain.ResumeLayout(false);
            this.tspCallSizeMain.PerformLayout();
            this.splitContainerCasesAndSizes.Panel1.ResumeLayout(false);
            this.splitContainerCasesAndSizes.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerCasesAndSizes)).EndInit();
            this.splitContainerCasesAndSizes.ResumeLayout(false);
            this.groupBoxCases.ResumeLayout(false);
            this.groupBoxCases.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCases)).EndInit();
            this.toolStripCases.ResumeLayout(false);
            this.toolStripCases.PerformLayout();
            this.groupBoxSizes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCallSizes)).EndInit();
            this.toolStripSizes.ResumeLayout(false);
            this.toolStripSizes.PerformLayout();
            this.groupBoxGroup.ResumeLayout(false);
            this.groupBoxGroup.PerformLayout();
            this.tableLayoutPanelGroupDetails.ResumeLayout(false);
            this.tableLayoutPanelGroupDetails.PerformLayout();
            this.flowLayoutPanelBottomButtons.ResumeLayout(false);
            this.flowLayoutPanelBottomButtons.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        #region Page Layout Management Objects
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.SplitContainer spcCallSizes;
        private System.Windows.Forms.ToolStrip tspCallSizeMain;
        private System.Windows.Forms.ToolStrip toolStripCases;
        private System.Windows.Forms.TextBox tbxCSGroupName;
        private System.Windows.Forms.Label lblCSGroupName;
        private System.Windows.Forms.DataGridView dgvCases;
        private System.Windows.Forms.DataGridView dgvCallSizes;
        private System.Windows.Forms.DataGridView dgvCSGroups;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmnCSGroups;
        private System.Windows.Forms.ToolStripButton tsbCSAdd;
        private System.Windows.Forms.ToolStripButton tsbCSEdit;
        private System.Windows.Forms.ToolStripButton tsbCSDelete;
        private System.Windows.Forms.ToolStripButton tsbCSAddCase;
        private System.Windows.Forms.ToolStripButton tsbCSDeleteCase;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.ToolStripButton tsbCSCopyCase;
        private System.Windows.Forms.ToolStripButton tsbCSCopy;
        private System.Windows.Forms.ToolStrip toolStripSizes;
        private System.Windows.Forms.ToolStripButton tsbCSAddHeight;
        private System.Windows.Forms.ToolStripButton tsbCSDeleteHeight;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        private System.Windows.Forms.ToolStripButton tsbCSAddWidth;
        private System.Windows.Forms.ToolStripButton tsbCSDeleteWidth;
        private System.Windows.Forms.ToolStripButton tsbCSCopyCallSizes;
        private System.Windows.Forms.ToolStripButton tsbCSPasteCallSizes;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
        private System.Windows.Forms.ToolTip toolTip1;
        #endregion

        #region Clean UI Objects
        private System.Windows.Forms.Label labelCallHeightDropdown;
        private System.Windows.Forms.ComboBox cboCallHeight;
        private System.Windows.Forms.ComboBox cboLevel;
        private System.Windows.Forms.GroupBox groupBoxCases;
        private System.Windows.Forms.GroupBox groupBoxSizes;
        private System.Windows.Forms.GroupBox groupBoxGroup;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelGroupDetails;
        private System.Windows.Forms.Label labelLevel;
        private System.Windows.Forms.SplitContainer splitContainerCasesAndSizes;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton tsbCSSave;
        private System.Windows.Forms.ToolStripButton tsbCSCancel;
        private System.Windows.Forms.CheckBox chkStandardRadius;
        private System.Windows.Forms.CheckBox chkStandardGrid;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelBottomButtons;
        private System.Windows.Forms.DataGridViewComboBoxColumn colCaseSeries;
        private System.Windows.Forms.DataGridViewComboBoxColumn colCaseProductType;
        private System.Windows.Forms.DataGridViewComboBoxColumn colCaseShape;
        private System.Windows.Forms.DataGridViewComboBoxColumn colCaseBaseProductType;
        private System.Windows.Forms.DataGridViewComboBoxColumn colCaseProductConfiguration;
        #endregion
    }
}
