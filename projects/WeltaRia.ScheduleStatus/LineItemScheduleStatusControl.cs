/*
 * A user control holding one read-only DataGrid that shows a quote's line items with, beneath
 * them, work orders, schedules and parts. The constructor only builds the layout, so the grid
 * stays empty until Initialize creates a DataAccess from two connection strings, fetches the
 * quote's data and binds it. Four table styles, each matched by name to one table, give every
 * level its columns, with header text and widths loaded from resources.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia.ScheduleStatus
{
	/// <summary>
	/// Read-only drill-down grid of line items, their work orders, and each work order's schedules
	/// and special-order parts.
	/// </summary>
	public class LineItemScheduleStatusControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Null until Initialize runs; each later call replaces it and rebinds the grid.
		/// </summary>
		DataAccess oDataAccess;

		private System.Windows.Forms.DataGrid dataGridLines;
		/// <summary>
		/// The four styles map in order to LineItems, WorkOrders, Schedules and Parts; columns 1–2
		/// belong to the first, 3 to the second, 4–5 to the third, 6–7 to the fourth.
		/// </summary>
		private System.Windows.Forms.DataGridTableStyle dataGridTableStyle1;
		private System.Windows.Forms.DataGridTableStyle dataGridTableStyle2;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn1;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn2;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn3;
		private System.Windows.Forms.DataGridTableStyle dataGridTableStyle3;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn4;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn5;
		private System.Windows.Forms.DataGridTableStyle dataGridTableStyle4;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn6;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn7;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public LineItemScheduleStatusControl()
		{
            InitializeComponent();
		}

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // InitializeComponent never assigns components, so this check keeps Dispose from
                // failing on null.
                if (components != null)
                {
                	components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Call this before use; it queries the database synchronously on the calling thread.
		/// </summary>
		public void Initialize(Guid QuoteID, string BrabeRenConnection, string SchedulerConnection)
		{
			oDataAccess = new DataAccess(BrabeRenConnection, SchedulerConnection);
			// Row headers are turned off here on every call, whatever the designer resources set.
			dataGridLines.RowHeadersVisible = false;
			// Binding to the "LineItems" member makes line items the top level. Each table style
			// is matched to a table by its MappingName, so renaming a table in DataAccess leaves
			// that level with default columns.
			dataGridLines.SetDataBinding(oDataAccess.GetData(QuoteID), "LineItems");
		}

		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LineItemScheduleStatusControl));
			this.dataGridLines = new System.Windows.Forms.DataGrid();
			this.dataGridTableStyle1 = new System.Windows.Forms.DataGridTableStyle();
			this.dataGridTextBoxColumn1 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridTextBoxColumn2 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridTableStyle2 = new System.Windows.Forms.DataGridTableStyle();
			this.dataGridTextBoxColumn3 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridTableStyle3 = new System.Windows.Forms.DataGridTableStyle();
			this.dataGridTextBoxColumn4 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridTextBoxColumn5 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridTableStyle4 = new System.Windows.Forms.DataGridTableStyle();
			this.dataGridTextBoxColumn6 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridTextBoxColumn7 = new System.Windows.Forms.DataGridTextBoxColumn();
			((System.ComponentModel.ISupportInitialize)(this.dataGridLines)).BeginInit();
			this.SuspendLayout();
			// 
			// dataGridLines
			// 
			this.dataGridLines.DataMember = "";
			resources.ApplyResources(this.dataGridLines, "dataGridLines");
			this.dataGridLines.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridLines.Name = "dataGridLines";
			this.dataGridLines.ReadOnly = true;
			this.dataGridTableStyle1.MappingName = "LineItems";
			this.dataGridTableStyle2.MappingName = "WorkOrders";
			this.dataGridTableStyle3.MappingName = "Schedules";
			this.dataGridTableStyle4.MappingName = "Parts";
			this.dataGridLines.TableStyles.AddRange(new System.Windows.Forms.DataGridTableStyle[] {
																									   this.dataGridTableStyle1,
																									   this.dataGridTableStyle2,
																									   this.dataGridTableStyle3,
																									   this.dataGridTableStyle4});
			// 
			// dataGridTableStyle1
			// 
			this.dataGridTableStyle1.DataGrid = this.dataGridLines;
			this.dataGridTableStyle1.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
																												  this.dataGridTextBoxColumn1,
																												  this.dataGridTextBoxColumn2});
			this.dataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridTableStyle1.ReadOnly = true;
			// 
			// dataGridTextBoxColumn1
			// 
			this.dataGridTextBoxColumn1.Format = "";
			this.dataGridTextBoxColumn1.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn1, "dataGridTextBoxColumn1");
			this.dataGridTextBoxColumn1.ReadOnly = true;
			// 
			// dataGridTextBoxColumn2
			// 
			this.dataGridTextBoxColumn2.Format = "";
			this.dataGridTextBoxColumn2.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn2, "dataGridTextBoxColumn2");
			this.dataGridTextBoxColumn2.ReadOnly = true;
			// 
			// dataGridTableStyle2
			// 
			this.dataGridTableStyle2.DataGrid = this.dataGridLines;
			this.dataGridTableStyle2.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
																												  this.dataGridTextBoxColumn3});
			this.dataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridTableStyle2.ReadOnly = true;
			// 
			// dataGridTextBoxColumn3
			// 
			this.dataGridTextBoxColumn3.Format = "";
			this.dataGridTextBoxColumn3.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn3, "dataGridTextBoxColumn3");
			this.dataGridTextBoxColumn3.ReadOnly = true;
			// 
			// dataGridTableStyle3
			// 
			this.dataGridTableStyle3.DataGrid = this.dataGridLines;
			this.dataGridTableStyle3.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
																												  this.dataGridTextBoxColumn4,
																												  this.dataGridTextBoxColumn5});
			this.dataGridTableStyle3.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridTableStyle3.ReadOnly = true;
			// 
			// dataGridTextBoxColumn4
			// 
			this.dataGridTextBoxColumn4.Format = "";
			this.dataGridTextBoxColumn4.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn4, "dataGridTextBoxColumn4");
			this.dataGridTextBoxColumn4.ReadOnly = true;
			// 
			// dataGridTextBoxColumn5
			// 
			this.dataGridTextBoxColumn5.Format = "";
			this.dataGridTextBoxColumn5.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn5, "dataGridTextBoxColumn5");
			this.dataGridTextBoxColumn5.ReadOnly = true;
			// 
			// dataGridTableStyle4
			// 
			this.dataGridTableStyle4.DataGrid = this.dataGridLines;
			this.dataGridTableStyle4.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
																												  this.dataGridTextBoxColumn6,
																												  this.dataGridTextBoxColumn7});
			this.dataGridTableStyle4.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridTableStyle4.ReadOnly = true;
			// 
			// dataGridTextBoxColumn6
			// 
			this.dataGridTextBoxColumn6.Format = "";
			this.dataGridTextBoxColumn6.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn6, "dataGridTextBoxColumn6");
			this.dataGridTextBoxColumn6.ReadOnly = true;
			// 
			// dataGridTextBoxColumn7
			// 
			this.dataGridTextBoxColumn7.Format = "";
			this.dataGridTextBoxColumn7.FormatInfo = null;
			resources.ApplyResources(this.dataGridTextBoxColumn7, "dataGridTextBoxColumn7");
			// 
			// LineItemScheduleStatusControl
			// 
			this.Controls.Add(this.dataGridLines);
			this.Name = "LineItemScheduleStatusControl";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.dataGridLines)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
