using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace InventoryCountUI
{
	partial class ctrlInventoryCounts
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing && ( components != null ) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.tsContainerCount = new System.Windows.Forms.ToolStripContainer();
			this.dgvCount = new System.Windows.Forms.DataGridView();
			this.tsCount = new System.Windows.Forms.ToolStrip();
			this.tsbtnAdd = new System.Windows.Forms.ToolStripButton();
			this.tsbtnEdit = new System.Windows.Forms.ToolStripButton();
			this.tsbtnCopy = new System.Windows.Forms.ToolStripButton();
			this.tsbtnDelete = new System.Windows.Forms.ToolStripButton();
			this.tsbtnInventoryTags = new System.Windows.Forms.ToolStripButton();
			this.tsbtnPrint = new System.Windows.Forms.ToolStripSplitButton();
			this.tsmnuStandardReport = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmnuProblemPartReport = new System.Windows.Forms.ToolStripMenuItem();
			this.tssepFilters = new System.Windows.Forms.ToolStripSeparator();
			this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
			this.tsbtnShowInactive = new System.Windows.Forms.ToolStripButton();
			this.tsbtnOnlyProblem = new System.Windows.Forms.ToolStripButton();
			this.tsbtnShowClosed = new System.Windows.Forms.ToolStripButton();
			this.colInventoryCountID = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colStartDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colEndDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colExceedsTolerance = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.colHasUncountedParts = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.tsContainerCount.ContentPanel.SuspendLayout();
			this.tsContainerCount.TopToolStripPanel.SuspendLayout();
			this.tsContainerCount.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvCount)).BeginInit();
			this.tsCount.SuspendLayout();
			this.SuspendLayout();
			// 
			// tsContainerCount
			// 
			// 
			// tsContainerCount.ContentPanel
			// 
			this.tsContainerCount.ContentPanel.Controls.Add( this.dgvCount );
			this.tsContainerCount.ContentPanel.Size = new System.Drawing.Size( 761, 470 );
			this.tsContainerCount.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tsContainerCount.Location = new System.Drawing.Point( 0, 0 );
			this.tsContainerCount.Name = "tsContainerCount";
			this.tsContainerCount.Size = new System.Drawing.Size( 761, 495 );
			this.tsContainerCount.TabIndex = 0;
			this.tsContainerCount.Text = "toolStripContainer1";
			// 
			// tsContainerCount.TopToolStripPanel
			// 
			this.tsContainerCount.TopToolStripPanel.Controls.Add( this.tsCount );
			// 
			// dgvCount
			// 
			this.dgvCount.AllowUserToAddRows = false;
			this.dgvCount.AllowUserToDeleteRows = false;
			this.dgvCount.AllowUserToResizeRows = false;
			this.dgvCount.BackgroundColor = System.Drawing.Color.White;
			this.dgvCount.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvCount.Columns.AddRange( new System.Windows.Forms.DataGridViewColumn[] {
            this.colInventoryCountID,
            this.colName,
            this.colStartDate,
            this.colEndDate,
            this.colStatus,
            this.colExceedsTolerance,
            this.colHasUncountedParts} );
			this.dgvCount.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvCount.Location = new System.Drawing.Point( 0, 0 );
			this.dgvCount.MultiSelect = false;
			this.dgvCount.Name = "dgvCount";
			this.dgvCount.ReadOnly = true;
			this.dgvCount.RowHeadersVisible = false;
			this.dgvCount.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvCount.Size = new System.Drawing.Size( 761, 470 );
			this.dgvCount.TabIndex = 0;
			this.dgvCount.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler( this.dgvCount_CellDoubleClick );
			this.dgvCount.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler( this.dgvCount_CellFormatting );
			// 
			// tsCount
			// 
			this.tsCount.Dock = System.Windows.Forms.DockStyle.None;
			this.tsCount.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.tsCount.Items.AddRange( new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAdd,
            this.tsbtnEdit,
            this.tsbtnCopy,
            this.tsbtnDelete,
            this.tsbtnInventoryTags,
            this.tsbtnPrint,
            this.tssepFilters,
            this.tslblFilters,
            this.tsbtnShowInactive,
            this.tsbtnOnlyProblem,
            this.tsbtnShowClosed} );
			this.tsCount.Location = new System.Drawing.Point( 0, 0 );
			this.tsCount.Name = "tsCount";
			this.tsCount.Size = new System.Drawing.Size( 761, 25 );
			this.tsCount.Stretch = true;
			this.tsCount.TabIndex = 0;
			// 
			// tsbtnAdd
			// 
			this.tsbtnAdd.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPNew;
			this.tsbtnAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnAdd.Name = "tsbtnAdd";
			this.tsbtnAdd.Size = new System.Drawing.Size( 49, 22 );
			this.tsbtnAdd.Text = "Add";
			this.tsbtnAdd.Click += new System.EventHandler( this.tsbtnAdd_Click );
			// 
			// tsbtnEdit
			// 
			this.tsbtnEdit.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPEdit;
			this.tsbtnEdit.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnEdit.Name = "tsbtnEdit";
			this.tsbtnEdit.Size = new System.Drawing.Size( 47, 22 );
			this.tsbtnEdit.Text = "Edit";
			this.tsbtnEdit.Click += new System.EventHandler( this.tsbtnEdit_Click );
			// 
			// tsbtnInventoryTags
			// 
			this.tsbtnInventoryTags.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPEdit;
			this.tsbtnInventoryTags.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnInventoryTags.Name = "tsbtnInventoryTags";
			this.tsbtnInventoryTags.Size = new System.Drawing.Size( 90, 22 );
			this.tsbtnInventoryTags.Text = "Inventory Tags";
			this.tsbtnInventoryTags.Click += new System.EventHandler( this.tsbtnInventoryTags_Click );
			// 
			// tsbtnCopy
			// 
			this.tsbtnCopy.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPCopy;
			this.tsbtnCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnCopy.Name = "tsbtnCopy";
			this.tsbtnCopy.Size = new System.Drawing.Size( 55, 22 );
			this.tsbtnCopy.Text = "Copy";
			this.tsbtnCopy.Click += new System.EventHandler( this.tsbtnCopy_Click );
			// 
			// tsbtnDelete
			// 
			this.tsbtnDelete.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPDelete;
			this.tsbtnDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnDelete.Name = "tsbtnDelete";
			this.tsbtnDelete.Size = new System.Drawing.Size( 60, 22 );
			this.tsbtnDelete.Text = "Delete";
			this.tsbtnDelete.Click += new System.EventHandler( this.tsbtnDelete_Click );
			// 
			// tsbtnPrint
			// 
			this.tsbtnPrint.DropDownItems.AddRange( new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuStandardReport,
            this.tsmnuProblemPartReport} );
			this.tsbtnPrint.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPPaperwork;
			this.tsbtnPrint.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnPrint.Name = "tsbtnPrint";
			this.tsbtnPrint.Size = new System.Drawing.Size( 79, 22 );
			this.tsbtnPrint.Text = "Reports";
			this.tsbtnPrint.ButtonClick += new System.EventHandler( this.tsbtnPrint_Click );
			// 
			// tsmnuStandardReport
			// 
			this.tsmnuStandardReport.Name = "tsmnuStandardReport";
			this.tsmnuStandardReport.Size = new System.Drawing.Size( 176, 22 );
			this.tsmnuStandardReport.Text = "Include All Parts";
			this.tsmnuStandardReport.Click += new System.EventHandler( this.tsbtnPrint_Click );
			// 
			// tsmnuProblemPartReport
			// 
			this.tsmnuProblemPartReport.Name = "tsmnuProblemPartReport";
			this.tsmnuProblemPartReport.Size = new System.Drawing.Size( 176, 22 );
			this.tsmnuProblemPartReport.Text = "Problem Parts Only";
			this.tsmnuProblemPartReport.Click += new System.EventHandler( this.tsmnuProblemPartReport_Click );
			// 
			// tssepFilters
			// 
			this.tssepFilters.Name = "tssepFilters";
			this.tssepFilters.Size = new System.Drawing.Size( 6, 25 );
			// 
			// tslblFilters
			// 
			this.tslblFilters.Name = "tslblFilters";
			this.tslblFilters.Size = new System.Drawing.Size( 41, 22 );
			this.tslblFilters.Text = "Filters:";
			// 
			// tsbtnShowInactive
			// 
			this.tsbtnShowInactive.CheckOnClick = true;
			this.tsbtnShowInactive.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.tsbtnShowInactive.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnShowInactive.Name = "tsbtnShowInactive";
			this.tsbtnShowInactive.Size = new System.Drawing.Size( 84, 22 );
			this.tsbtnShowInactive.Text = "Show Inactive";
			this.tsbtnShowInactive.Click += new System.EventHandler( this.tsbtnShowHideInactive_Click );
			// 
			// tsbtnOnlyProblem
			// 
			this.tsbtnOnlyProblem.CheckOnClick = true;
			this.tsbtnOnlyProblem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.tsbtnOnlyProblem.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnOnlyProblem.Name = "tsbtnOnlyProblem";
			this.tsbtnOnlyProblem.Size = new System.Drawing.Size( 157, 22 );
			this.tsbtnOnlyProblem.Text = "Only Show Problem Counts";
			this.tsbtnOnlyProblem.Click += new System.EventHandler( this.tsbtnOnlyProblem_Click );
			// 
			// tsbtnShowClosed
			// 
			this.tsbtnShowClosed.CheckOnClick = true;
			this.tsbtnShowClosed.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.tsbtnShowClosed.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnShowClosed.Name = "tsbtnShowClosed";
			this.tsbtnShowClosed.Size = new System.Drawing.Size( 79, 22 );
			this.tsbtnShowClosed.Text = "Show Closed";
			this.tsbtnShowClosed.Click += new System.EventHandler( this.tsbtnShowClosed_Click );
			// 
			// colInventoryCountID
			// 
			this.colInventoryCountID.DataPropertyName = "InventoryCountID";
			this.colInventoryCountID.HeaderText = "ID";
			this.colInventoryCountID.Name = "colInventoryCountID";
			this.colInventoryCountID.ReadOnly = true;
			// 
			// colName
			// 
			this.colName.DataPropertyName = "Name";
			this.colName.HeaderText = "Count Name";
			this.colName.Name = "colName";
			this.colName.ReadOnly = true;
			// 
			// colStartDate
			// 
			this.colStartDate.DataPropertyName = "StartDate";
			this.colStartDate.HeaderText = "Start Date";
			this.colStartDate.Name = "colStartDate";
			this.colStartDate.ReadOnly = true;
			// 
			// colEndDate
			// 
			this.colEndDate.DataPropertyName = "EndDate";
			this.colEndDate.HeaderText = "End Date";
			this.colEndDate.Name = "colEndDate";
			this.colEndDate.ReadOnly = true;
			// 
			// colStatus
			// 
			this.colStatus.HeaderText = "Status";
			this.colStatus.Name = "colStatus";
			this.colStatus.ReadOnly = true;
			// 
			// colExceedsTolerance
			// 
			this.colExceedsTolerance.DataPropertyName = "ExceedsTolerance";
			this.colExceedsTolerance.HeaderText = "Exceeds Tolerance";
			this.colExceedsTolerance.Name = "colExceedsTolerance";
			this.colExceedsTolerance.ReadOnly = true;
			// 
			// colHasUncountedParts
			// 
			this.colHasUncountedParts.DataPropertyName = "HasUncountedParts";
			this.colHasUncountedParts.HeaderText = "Has Uncounted Parts";
			this.colHasUncountedParts.Name = "colHasUncountedParts";
			this.colHasUncountedParts.ReadOnly = true;
			// 
			// ctrlInventoryCounts
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add( this.tsContainerCount );
			this.Name = "ctrlInventoryCounts";
			this.Size = new System.Drawing.Size( 761, 495 );
			this.tsContainerCount.ContentPanel.ResumeLayout( false );
			this.tsContainerCount.TopToolStripPanel.ResumeLayout( false );
			this.tsContainerCount.TopToolStripPanel.PerformLayout();
			this.tsContainerCount.ResumeLayout( false );
			this.tsContainerCount.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvCount)).EndInit();
			this.tsCount.ResumeLayout( false );
			this.tsCount.PerformLayout();
			this.ResumeLayout( false );

		}

		#endregion

		private ToolStripContainer tsContainerCount;
		private DataGridView dgvCount;
		private ToolStrip tsCount;
		private ToolStripButton tsbtnAdd;
		private ToolStripButton tsbtnEdit;
		private ToolStripButton tsbtnCopy;
		private ToolStripButton tsbtnDelete;
		private ToolStripButton tsbtnInventoryTags;
		private ToolStripButton tsbtnShowInactive;
		private ToolStripSeparator tssepFilters;
		private ToolStripLabel tslblFilters;
		private ToolStripButton tsbtnOnlyProblem;
		private ToolStripButton tsbtnShowClosed;
		private ToolStripSplitButton tsbtnPrint;
		private ToolStripMenuItem tsmnuStandardReport;
		private ToolStripMenuItem tsmnuProblemPartReport;
		private DataGridViewTextBoxColumn colInventoryCountID;
		private DataGridViewTextBoxColumn colName;
		private DataGridViewTextBoxColumn colStartDate;
		private DataGridViewTextBoxColumn colEndDate;
		private DataGridViewTextBoxColumn colStatus;
		private DataGridViewCheckBoxColumn colExceedsTolerance;
		private DataGridViewCheckBoxColumn colHasUncountedParts;
	}
}
