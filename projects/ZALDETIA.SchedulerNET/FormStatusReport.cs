/*
 * Lets the user choose statuses on a Basic or Advanced tab, check clients, and set a creation date
 * range plus an optional order date range, then runs a status search through the data access
 * object and lists the rows. Printing turns the held results and the checked clients' addresses
 * into report XML and writes it to a GUID-named file beside the assembly. That file goes to a
 * report viewer or printer and is deleted after each use. Search must run before Print, because
 * the results data set it fills feeds LoadResults, CreateXML and the print check. The XML builder,
 * the data file path and the report list are set in btnOK_Click, and ViewReport and PrintReports
 * then share them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
	public class FormStatusReport : Form
	{
		private HelpProvider hpHelpProvider;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.ListView listViewResults;
		private System.Windows.Forms.DateTimePicker dateCreationStart;
		private System.Windows.Forms.DateTimePicker dateCreationEnd;
		private System.Windows.Forms.DateTimePicker dateOrderDateStart;
		private System.Windows.Forms.DateTimePicker dateOrderDateEnd;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.ColumnHeader columnHeader8;
		private System.Windows.Forms.ColumnHeader columnHeader9;
		private StatusReportAdvancedControl statusReportAdvancedControl1;
        private StatusReportBasicControl statusReportBasicControl1;
		private System.Windows.Forms.ColumnHeader columnHeader10;
		private System.Windows.Forms.ColumnHeader columnHeader11;
		private System.Windows.Forms.ListView listViewClients;
		private System.Windows.Forms.GroupBox gbStatus;
		private System.Windows.Forms.TabControl tabMenu;
		private System.Windows.Forms.TabPage tabBasic;
		private System.Windows.Forms.TabPage tabAdvanced;
		private System.Windows.Forms.GroupBox gbClients;
		private System.Windows.Forms.CheckBox cbxSelectAll;
		private System.Windows.Forms.Label lblCreationDate;
		private System.Windows.Forms.CheckBox cbxOrderDate;
		private System.Windows.Forms.Label lblTo2;
		private System.Windows.Forms.Label lblTo1;
		private System.Windows.Forms.Button btnSearch;

		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Reports/Status_Report.htm";
		/// <summary>
		/// Sort column, direction and per-column comparer types for the results list, set in the
		/// Load handler and updated by its column-click handler.
		/// </summary>
		private int m_iColumn;
		private SortOrder m_eSortOrder;
		private Type [] m_oTypes;

		/// <summary>
		/// The same sort state for the clients list, kept apart so each list sorts on its own.
		/// </summary>
		private int m_iCustColumn;
		private SortOrder m_eCustSortOrder;
		private Type [] m_oCustTypes;

		/// <summary>
		/// The last search result, null until a search runs and again after ClearResults;
		/// LoadResults, CreateXML and the print check read its first table.
		/// </summary>
		private DataSet results;

		private BaseDataAccess oDA;

		/// <summary>
		/// Starts as an empty builder and is replaced by the one GetXML returns in CreateXML; its
		/// text is what ViewReport and PrintReports write to the data file.
		/// </summary>
		private System.Text.StringBuilder m_xmlString;
		private string sAppPath;

		/// <summary>
		/// Passed to AddDataSourceInfo when a report is saved as a data source instead of printed.
		/// </summary>
		private ZALDETIA.User.clsUser m_oCurrentUser;
				
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// InitializeComponent must run first, since the help setup and the ClearResults
		/// subscriptions below use controls it creates.
		/// </summary>
		public FormStatusReport(BaseDataAccess DA, ZALDETIA.User.clsUser oCurrentUser)
		{
			InitializeComponent();

			hpHelpProvider = new HelpProvider();
			this.HelpButton = true;

			//-- set up the help file for this form;
			//-- HELP_FILE_NAME is a const declared in class
			hpHelpProvider.HelpNamespace = FormStatusReport.HELP_FILE_NAME; 
			hpHelpProvider.SetHelpKeyword((Control) this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator((Control) this, System.Windows.Forms.HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp((Control) this, true);

			// This is the folder holding the assembly. Report data files are written here.
			this.sAppPath = System.IO.Path.GetDirectoryName(typeof(FormStatusReport).Assembly.Location);

			oDA = DA;
			// Both stay null until Print is clicked, which is why ViewReport and PrintReports test
			// m_oAllReports before using it.
			m_oAllReports = null;
			m_sDataFile = null;

			// Changing status selections on either tab discards the current results.
			statusReportBasicControl1.ClearResults += new OnClearResultsHandler(ClearResults);
			statusReportAdvancedControl1.ClearResults += new OnClearResultsHandler(ClearResults);

			m_xmlString = new System.Text.StringBuilder();
			m_oCurrentUser = oCurrentUser;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormStatusReport));
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.listViewResults = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.dateOrderDateEnd = new System.Windows.Forms.DateTimePicker();
			this.dateOrderDateStart = new System.Windows.Forms.DateTimePicker();
			this.dateCreationEnd = new System.Windows.Forms.DateTimePicker();
			this.dateCreationStart = new System.Windows.Forms.DateTimePicker();
			this.listViewClients = new System.Windows.Forms.ListView();
			this.columnHeader10 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader11 = new System.Windows.Forms.ColumnHeader();
			this.gbStatus = new System.Windows.Forms.GroupBox();
			this.tabMenu = new System.Windows.Forms.TabControl();
			this.tabBasic = new System.Windows.Forms.TabPage();
			this.statusReportBasicControl1 = new ZALDETIA.SchedulerNET.StatusReportBasicControl();
			this.tabAdvanced = new System.Windows.Forms.TabPage();
			this.statusReportAdvancedControl1 = new ZALDETIA.SchedulerNET.StatusReportAdvancedControl();
			this.gbClients = new System.Windows.Forms.GroupBox();
			this.cbxSelectAll = new System.Windows.Forms.CheckBox();
			this.lblCreationDate = new System.Windows.Forms.Label();
			this.cbxOrderDate = new System.Windows.Forms.CheckBox();
			this.lblTo2 = new System.Windows.Forms.Label();
			this.lblTo1 = new System.Windows.Forms.Label();
			this.btnSearch = new System.Windows.Forms.Button();
			this.gbStatus.SuspendLayout();
			this.tabMenu.SuspendLayout();
			this.tabBasic.SuspendLayout();
			this.tabAdvanced.SuspendLayout();
			this.gbClients.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(824, 588);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 8;
			this.btnCancel.Text = "Close";
			// 
			// btnOK
			// 
			this.btnOK.Enabled = false;
			this.btnOK.Location = new System.Drawing.Point(748, 588);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 7;
			this.btnOK.Text = "Print...";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// listViewResults
			// 
			this.listViewResults.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader9,
            this.columnHeader8});
			this.listViewResults.FullRowSelect = true;
			this.listViewResults.Location = new System.Drawing.Point(8, 436);
			this.listViewResults.Name = "listViewResults";
			this.listViewResults.Size = new System.Drawing.Size(892, 148);
			this.listViewResults.TabIndex = 0;
			this.listViewResults.UseCompatibleStateImageBehavior = false;
			this.listViewResults.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Work Order #";
			this.columnHeader1.Width = 100;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "Sales Order #";
			this.columnHeader2.Width = 85;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Line Item #";
			this.columnHeader3.Width = 75;
			// 
			// columnHeader4
			// 
			this.columnHeader4.Text = "Ship Date";
			this.columnHeader4.Width = 80;
			// 
			// columnHeader5
			// 
			this.columnHeader5.Text = "Project Name";
			this.columnHeader5.Width = 100;
			// 
			// columnHeader6
			// 
			this.columnHeader6.Text = "Quote Name";
			this.columnHeader6.Width = 100;
			// 
			// columnHeader7
			// 
			this.columnHeader7.Text = "Order Qty";
			this.columnHeader7.Width = 75;
			// 
			// columnHeader9
			// 
			this.columnHeader9.Text = "Qty Shipped";
			this.columnHeader9.Width = 75;
			// 
			// columnHeader8
			// 
			this.columnHeader8.Text = "Description";
			this.columnHeader8.Width = 175;
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splitter1.Location = new System.Drawing.Point(0, 611);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(906, 4);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// dateOrderDateEnd
			// 
			this.dateOrderDateEnd.Enabled = false;
			this.dateOrderDateEnd.Location = new System.Drawing.Point(680, 384);
			this.dateOrderDateEnd.Name = "dateOrderDateEnd";
			this.dateOrderDateEnd.Size = new System.Drawing.Size(220, 20);
			this.dateOrderDateEnd.TabIndex = 5;
			this.dateOrderDateEnd.ValueChanged += new System.EventHandler(this.dateOrderDateEnd_ValueChanged);
			// 
			// dateOrderDateStart
			// 
			this.dateOrderDateStart.Enabled = false;
			this.dateOrderDateStart.Location = new System.Drawing.Point(436, 384);
			this.dateOrderDateStart.Name = "dateOrderDateStart";
			this.dateOrderDateStart.Size = new System.Drawing.Size(220, 20);
			this.dateOrderDateStart.TabIndex = 4;
			this.dateOrderDateStart.ValueChanged += new System.EventHandler(this.dateOrderDateStart_ValueChanged);
			// 
			// dateCreationEnd
			// 
			this.dateCreationEnd.Location = new System.Drawing.Point(680, 360);
			this.dateCreationEnd.Name = "dateCreationEnd";
			this.dateCreationEnd.Size = new System.Drawing.Size(220, 20);
			this.dateCreationEnd.TabIndex = 2;
			this.dateCreationEnd.ValueChanged += new System.EventHandler(this.dateCreationEnd_ValueChanged);
			// 
			// dateCreationStart
			// 
			this.dateCreationStart.Location = new System.Drawing.Point(436, 360);
			this.dateCreationStart.Name = "dateCreationStart";
			this.dateCreationStart.Size = new System.Drawing.Size(220, 20);
			this.dateCreationStart.TabIndex = 1;
			this.dateCreationStart.ValueChanged += new System.EventHandler(this.dateCreationStart_ValueChanged);
			// 
			// listViewClients
			// 
			this.listViewClients.CheckBoxes = true;
			this.listViewClients.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader10,
            this.columnHeader11});
			this.listViewClients.FullRowSelect = true;
			this.listViewClients.Location = new System.Drawing.Point(3, 16);
			this.listViewClients.Name = "listViewClients";
			this.listViewClients.Size = new System.Drawing.Size(545, 308);
			this.listViewClients.TabIndex = 13;
			this.listViewClients.UseCompatibleStateImageBehavior = false;
			this.listViewClients.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader10
			// 
			this.columnHeader10.Text = "Integration ID";
			this.columnHeader10.Width = 125;
			// 
			// columnHeader11
			// 
			this.columnHeader11.Text = "Customer Name";
			this.columnHeader11.Width = 350;
			// 
			// gbStatus
			// 
			this.gbStatus.Controls.Add(this.tabMenu);
			this.gbStatus.Location = new System.Drawing.Point(8, 8);
			this.gbStatus.Name = "gbStatus";
			this.gbStatus.Size = new System.Drawing.Size(340, 424);
			this.gbStatus.TabIndex = 0;
			this.gbStatus.TabStop = false;
			this.gbStatus.Text = "Status";
			// 
			// tabMenu
			// 
			this.tabMenu.Controls.Add(this.tabBasic);
			this.tabMenu.Controls.Add(this.tabAdvanced);
			this.tabMenu.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabMenu.Location = new System.Drawing.Point(3, 16);
			this.tabMenu.Name = "tabMenu";
			this.tabMenu.SelectedIndex = 0;
			this.tabMenu.Size = new System.Drawing.Size(334, 405);
			this.tabMenu.TabIndex = 0;
			// 
			// tabBasic
			// 
			this.tabBasic.Controls.Add(this.statusReportBasicControl1);
			this.tabBasic.Location = new System.Drawing.Point(4, 22);
			this.tabBasic.Name = "tabBasic";
			this.tabBasic.Padding = new System.Windows.Forms.Padding(3);
			this.tabBasic.Size = new System.Drawing.Size(326, 379);
			this.tabBasic.TabIndex = 0;
			this.tabBasic.Text = "Basic";
			this.tabBasic.UseVisualStyleBackColor = true;
			// 
			// statusReportBasicControl1
			// 
			this.statusReportBasicControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.statusReportBasicControl1.Location = new System.Drawing.Point(3, 3);
			this.statusReportBasicControl1.Name = "statusReportBasicControl1";
			this.statusReportBasicControl1.Size = new System.Drawing.Size(320, 373);
			this.statusReportBasicControl1.TabIndex = 0;
			// 
			// tabAdvanced
			// 
			this.tabAdvanced.Controls.Add(this.statusReportAdvancedControl1);
			this.tabAdvanced.Location = new System.Drawing.Point(4, 22);
			this.tabAdvanced.Name = "tabAdvanced";
			this.tabAdvanced.Padding = new System.Windows.Forms.Padding(3);
			this.tabAdvanced.Size = new System.Drawing.Size(326, 379);
			this.tabAdvanced.TabIndex = 1;
			this.tabAdvanced.Text = "Advanced";
			this.tabAdvanced.UseVisualStyleBackColor = true;
			// 
			// statusReportAdvancedControl1
			// 
			this.statusReportAdvancedControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.statusReportAdvancedControl1.Location = new System.Drawing.Point(3, 3);
			this.statusReportAdvancedControl1.Name = "statusReportAdvancedControl1";
			this.statusReportAdvancedControl1.Size = new System.Drawing.Size(320, 373);
			this.statusReportAdvancedControl1.TabIndex = 1;
			// 
			// gbClients
			// 
			this.gbClients.Controls.Add(this.cbxSelectAll);
			this.gbClients.Controls.Add(this.listViewClients);
			this.gbClients.Location = new System.Drawing.Point(352, 8);
			this.gbClients.Name = "gbClients";
			this.gbClients.Size = new System.Drawing.Size(548, 348);
			this.gbClients.TabIndex = 9;
			this.gbClients.TabStop = false;
			this.gbClients.Text = "Clients";
			// 
			// cbxSelectAll
			// 
			this.cbxSelectAll.AutoSize = true;
			this.cbxSelectAll.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.cbxSelectAll.Location = new System.Drawing.Point(3, 328);
			this.cbxSelectAll.Name = "cbxSelectAll";
			this.cbxSelectAll.Size = new System.Drawing.Size(542, 17);
			this.cbxSelectAll.TabIndex = 15;
			this.cbxSelectAll.Text = "Select all";
			this.cbxSelectAll.UseVisualStyleBackColor = true;
			this.cbxSelectAll.CheckedChanged += new System.EventHandler(this.cbxSelectAll_CheckedChanged);
			// 
			// lblCreationDate
			// 
			this.lblCreationDate.AutoSize = true;
			this.lblCreationDate.Location = new System.Drawing.Point(356, 364);
			this.lblCreationDate.Name = "lblCreationDate";
			this.lblCreationDate.Size = new System.Drawing.Size(73, 13);
			this.lblCreationDate.TabIndex = 6;
			this.lblCreationDate.Text = "Creation date:";
			// 
			// cbxOrderDate
			// 
			this.cbxOrderDate.AutoSize = true;
			this.cbxOrderDate.Location = new System.Drawing.Point(352, 386);
			this.cbxOrderDate.Name = "cbxOrderDate";
			this.cbxOrderDate.Size = new System.Drawing.Size(79, 17);
			this.cbxOrderDate.TabIndex = 3;
			this.cbxOrderDate.Text = "Order date:";
			this.cbxOrderDate.UseVisualStyleBackColor = true;
			this.cbxOrderDate.CheckedChanged += new System.EventHandler(this.cbxOrderDate_CheckedChanged);
			// 
			// lblTo2
			// 
			this.lblTo2.AutoSize = true;
			this.lblTo2.Location = new System.Drawing.Point(660, 388);
			this.lblTo2.Name = "lblTo2";
			this.lblTo2.Size = new System.Drawing.Size(16, 13);
			this.lblTo2.TabIndex = 8;
			this.lblTo2.Text = "to";
			// 
			// lblTo1
			// 
			this.lblTo1.AutoSize = true;
			this.lblTo1.Location = new System.Drawing.Point(660, 364);
			this.lblTo1.Name = "lblTo1";
			this.lblTo1.Size = new System.Drawing.Size(16, 13);
			this.lblTo1.TabIndex = 8;
			this.lblTo1.Text = "to";
			// 
			// btnSearch
			// 
			this.btnSearch.Location = new System.Drawing.Point(824, 408);
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.Size = new System.Drawing.Size(75, 23);
			this.btnSearch.TabIndex = 6;
			this.btnSearch.Text = "Search";
			this.btnSearch.UseVisualStyleBackColor = true;
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			// 
			// FormStatusReport
			// 
			this.AcceptButton = this.btnSearch;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(906, 615);
			this.Controls.Add(this.listViewResults);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnSearch);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.dateOrderDateEnd);
			this.Controls.Add(this.lblTo1);
			this.Controls.Add(this.lblTo2);
			this.Controls.Add(this.dateOrderDateStart);
			this.Controls.Add(this.cbxOrderDate);
			this.Controls.Add(this.dateCreationEnd);
			this.Controls.Add(this.lblCreationDate);
			this.Controls.Add(this.gbClients);
			this.Controls.Add(this.dateCreationStart);
			this.Controls.Add(this.gbStatus);
			this.Controls.Add(this.splitter1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormStatusReport";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Status Report";
			this.Load += new System.EventHandler(this.FormStatusReport_Load);
			this.gbStatus.ResumeLayout(false);
			this.tabMenu.ResumeLayout(false);
			this.tabBasic.ResumeLayout(false);
			this.tabAdvanced.ResumeLayout(false);
			this.gbClients.ResumeLayout(false);
			this.gbClients.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Sorting starts on column 0 ascending for both lists; the column-click handlers are
		/// attached only here, after the type arrays they index are built.
		/// </summary>
		private void FormStatusReport_Load(object sender, System.EventArgs e)
		{
			m_iColumn = 0;
			m_eSortOrder = SortOrder.Ascending;
			
			// One comparer type per results column, in display order. Column headers 9 and 8 are
			// added in swapped order, so index 7 is Qty Shipped and index 8 is Description.
			// Reordering the columns means reordering this array too.
			m_oTypes = new Type[9];
			m_oTypes[0] = typeof(int);
			m_oTypes[1] = typeof(int);
			m_oTypes[2] = typeof(string);
			m_oTypes[3] = typeof(DateTime);
			m_oTypes[4] = typeof(string);
			m_oTypes[5] = typeof(string);
			m_oTypes[6] = typeof(int);
			m_oTypes[7] = typeof(int);
			m_oTypes[8] = typeof(string);

			listViewResults.ColumnClick += new ColumnClickEventHandler(listView1_ColumnClick);

			m_iCustColumn = 0;
			m_eCustSortOrder = SortOrder.Ascending;
			
			// Both client columns, Integration ID and Customer Name, compare as text.
			m_oCustTypes = new Type[2];
			m_oCustTypes[0] = typeof(string);
			m_oCustTypes[1] = typeof(string);

			listViewClients.ColumnClick += new ColumnClickEventHandler(listViewClients_ColumnClick);

			// The client list is filled from the database each time the form loads.
			LoadClients();
		}

		/// <summary>
		/// Clicking a new column sorts it ascending; clicking the same column again toggles
		/// direction.
		/// </summary>
		private void listViewClients_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			// e.Column indexes the two-entry type array; for example, clicking Customer Name when
			// column 0 is current sorts column 1 ascending, and a second click sorts it
			// descending.
			Type eType = m_oCustTypes[e.Column];
			if(e.Column != m_iCustColumn)
			{
				m_iCustColumn = e.Column;
				m_eCustSortOrder = SortOrder.Ascending;
			}
			else
			{
				if(m_eCustSortOrder == SortOrder.Ascending)
					m_eCustSortOrder = SortOrder.Descending;
				else
					m_eCustSortOrder = SortOrder.Ascending;
			}
			//Then set the list view’s item sorter property to a new ListViewItemComparer.
			listViewClients.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eCustSortOrder, eType);
		}
		
		/// <summary>
		/// Same toggle as the client list. For example, clicking Ship Date (column 3) compares its
		/// cells as DateTime; the first click sorts ascending and the next descending.
		/// </summary>
		private void listView1_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			Type eType = m_oTypes[e.Column];
			if(e.Column != m_iColumn)
			{
				m_iColumn = e.Column;
				m_eSortOrder = SortOrder.Ascending;
			}
			else
			{
				if(m_eSortOrder == SortOrder.Ascending)
					m_eSortOrder = SortOrder.Descending;
				else
					m_eSortOrder = SortOrder.Ascending;
			}
			//Then set the list view’s item sorter property to a new ListViewItemComparer.
			listViewResults.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, eType);					
		}

		/// <summary>
		/// The Clients object is kept in Tag so the search and address lookup can read its
		/// ClientID.
		/// </summary>
		private void LoadClients()
		{
            // The list is cleared before refilling, so a reload replaces entries instead of adding
            // duplicates.
            ClientsList oClients = this.oDA.GetDistinctCustomersList();
			
			ListViewItem lvi;
			listViewClients.BeginUpdate();
			listViewClients.Items.Clear();
			for(int i = 0; i < oClients.Count; i++)
			{
				Clients oClient = (Clients)oClients[i];
				lvi = new ListViewItem(new string[] {oClient.IntegrationID, oClient.ClientName});
				lvi.Tag = oClient;
				listViewClients.Items.Add(lvi);
			}
			listViewClients.EndUpdate();
		}

		/// <summary>
		/// Statuses come from whichever tab is showing; the Basic tab always searches by work
		/// order, while the Advanced tab also supplies the search type, which picks the quote query
		/// or the line query.
		/// </summary>
		private void Search()
		{
			SearchType eSearchType = SearchType.WorkOrder;
            List<int> iStatuses = new List<int>();
			if(tabMenu.SelectedTab == tabBasic)
			{
				iStatuses = statusReportBasicControl1.SelectedStatuses;
			}
			else
			{
				iStatuses = this.statusReportAdvancedControl1.SelectedStatuses;
				eSearchType = statusReportAdvancedControl1.SelectedSearchType;
			}
			
			// Holds the ClientID of every checked client, in the list's checked order.
			List<Guid> qClients = new List<Guid>();
			
			// Each checked item's Tag holds the Clients object set in LoadClients. btnSearch_Click
			// ensures at least one is checked.
			for(int nIndex = 0; nIndex < listViewClients.CheckedItems.Count; nIndex++)
			{
				Clients oClient = (Clients)listViewClients.CheckedItems[nIndex].Tag;
                qClients.Add(oClient.ClientID);
			}

			// The enabled state of the end picker, which follows the order-date checkbox, decides
			// whether the order-date range applies. When it does not, DateTime.MinValue is passed
			// for both bounds.
			if(dateOrderDateEnd.Enabled == true)
			{
				switch(eSearchType)
				{
					case SearchType.SalesOrder:
						// Arguments run statuses, clients, creation start and end, then order
						// start and end; the line query below takes the same order.
						results = this.oDA.StatusReportSearchOnQuote(iStatuses, qClients, dateCreationStart.Value, dateCreationEnd.Value, dateOrderDateStart.Value, dateOrderDateEnd.Value);
						break;
					case SearchType.WorkOrder:
						results = this.oDA.StatusReportSearchOnLine(iStatuses, qClients, dateCreationStart.Value, dateCreationEnd.Value, dateOrderDateStart.Value, dateOrderDateEnd.Value);
						break;
				}
			}
			else
			{
				switch(eSearchType)
				{
					case SearchType.SalesOrder:
						results = this.oDA.StatusReportSearchOnQuote(iStatuses, qClients, dateCreationStart.Value, dateCreationEnd.Value, DateTime.MinValue, DateTime.MinValue);
						break;
					case SearchType.WorkOrder:
						results = this.oDA.StatusReportSearchOnLine(iStatuses, qClients, dateCreationStart.Value, dateCreationEnd.Value, DateTime.MinValue, DateTime.MinValue);
						break;
				}
			}
			LoadResults();
		}

		private ArrayList GetStatuses()
		{
			ArrayList oGuids = new ArrayList();
			return oGuids;
		}

		/// <summary>
		/// Raised by either status control when its selection changes; it empties the list and
		/// drops the data set, but leaves the Print button's enabled state unchanged.
		/// </summary>
		private void ClearResults()
		{
			listViewResults.BeginUpdate();
			listViewResults.Items.Clear();
			listViewResults.EndUpdate();
			results = null;
		}

		/// <summary>
		/// Rebuilds the results list from the first table of results, one item per row with nine
		/// cells in column order; null fields become empty text except the two quantities. results
		/// must be non-null when this runs.
		/// </summary>
		private void LoadResults()
		{
			listViewResults.BeginUpdate();
			listViewResults.Items.Clear();

			ListViewItem lvi;
			// When there are no rows, a placeholder row is shown and printing is disabled. The
			// loop below then adds nothing.
			if(this.results.Tables[0].Rows.Count == 0)
			{
				lvi = new ListViewItem("No results found");
				listViewResults.Items.Add(lvi);
				this.btnOK.Enabled = false;
			}
			else
			{
				this.btnOK.Enabled = true;
			}

			// Dropping the sorter keeps rows in the order the data set returns them. The stored
			// sort column and direction are not reset, so the next click on the last-sorted column
			// flips its direction.
			listViewResults.ListViewItemSorter = null;
			foreach(DataRow dr in this.results.Tables[0].Rows)
			{
				lvi = new ListViewItem();

				if(dr["workorder"] != System.DBNull.Value)
				{
					lvi.Text = Convert.ToString(dr["workorder"]);
				}
				else
				{
					lvi.Text = "";
				}
				if(dr["QuoteNumber"] != System.DBNull.Value)
				{
					lvi.SubItems.Add(Convert.ToString(dr["QuoteNumber"]));
				}
				else
				{
					lvi.SubItems.Add("");
				}
				// Both numbers are needed: MasterNumber 12 and Linenumber 3 give "12 - 3", and a
				// null in either leaves the cell empty. Both fields are cast to int, so they must
				// hold Int32 values.
				if(dr["MasterNumber"] != System.DBNull.Value && dr["Linenumber"] != System.DBNull.Value)
					lvi.SubItems.Add(((int)dr["MasterNumber"]).ToString() + " - " + ((int)dr["Linenumber"]).ToString());
				else
					lvi.SubItems.Add("");
				if(dr["ShipDate"] != System.DBNull.Value)
				{
					// Shown in the current culture's short date format.
					lvi.SubItems.Add(((DateTime)dr["ShipDate"]).ToShortDateString());
				}
				else
				{
					lvi.SubItems.Add("");
				}
				if(dr["ProjectName"] != System.DBNull.Value)
				{
					lvi.SubItems.Add(Convert.ToString(dr["ProjectName"]));
				}
				else
				{
					lvi.SubItems.Add("");
				}
				if(dr["QuoteName"] != System.DBNull.Value)
				{
					lvi.SubItems.Add(Convert.ToString(dr["QuoteName"]));
				}
				else
				{
					lvi.SubItems.Add("");
				}
				// A null quantity is shown as "0" rather than left blank, so the int-typed columns
				// still hold a number for sorting.
				if(dr["Quantity"] != System.DBNull.Value)
				{
					// Converted through double, so a stored 5 shows as "5".
					lvi.SubItems.Add(Convert.ToDouble(dr["Quantity"]).ToString());
				}
				else
				{
					lvi.SubItems.Add("0");
				}
				if(dr["QTYShipped"] != System.DBNull.Value)
				{
					lvi.SubItems.Add(Convert.ToDouble(dr["QTYShipped"]).ToString());
				}
				else
				{
					lvi.SubItems.Add("0");
				}
				// The description is stored as compressed bytes and must be unzipped before
				// display.
				if(dr["DescriptionComp"] != System.DBNull.Value)
				{
					lvi.SubItems.Add(TormeVex.Zip.UnZipData((byte[])dr["DescriptionComp"]));
				}
				else
				{
					lvi.SubItems.Add("");
				}
				listViewResults.Items.Add(lvi);
			}
			listViewResults.EndUpdate();
		}

		/// <summary>
		/// Path of the report XML file for the current print, set in btnOK_Click and used by
		/// ViewReport, PrintReports and DeleteXML.
		/// </summary>
		private string m_sDataFile;
		/// <summary>
		/// Every active report returned for the last print. The viewer and printer receive the
		/// whole list along with the chosen report.
		/// </summary>
		private ArrayList m_oAllReports;

		/// <summary>
		/// Checks results, picks the data file name, builds the XML, then loads the reports and
		/// either views the single status report or opens a chooser over all of them.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Results may have been cleared by a status control while the button stayed enabled,
			// so this is checked again.
			if (this.results == null || this.results.Tables[0] == null || this.results.Tables[0].Rows == null || this.results.Tables[0].Rows.Count == 0)
			{
				ZALDETIABox.Show("The result set is empty; search for your orders before trying to print.", "Error", MessageBoxButtons.OK);
				return;
			}

			// A fresh GUID names the data file in the assembly folder, so separate runs never
			// share a file.
			Guid oFileName = Guid.NewGuid();
			this.m_sDataFile = System.IO.Path.Combine(sAppPath, oFileName.ToString() + ".xml");

			// The timer's scope covers only the XML build, so report lookup and display are not
			// included in its measurement.
			using (new ViewPerformanceTimer("btnOK_Click", "Finished creating report XML for status report"))
			{
				CreateXML();
			}

			this.m_oAllReports = this.oDA.GetAllScheduleActiveReports(true, null, SchedulerActiveReportTypes.PackingSlipReport);
			// Ends up true exactly when oValidReports holds at least one entry.
			bool bFoundReport = false;
		
			ArrayList oValidReports = new ArrayList();
			// Only StatusReport entries are offered. A single match opens directly; several open a
			// chooser that calls back into ViewReport or PrintReports.
			foreach(SchedulerActiveReport oReport in this.m_oAllReports)
			{
				if(oReport.ReportType == SchedulerActiveReportTypes.StatusReport)
				{
					bFoundReport = true;
					oValidReports.Add(oReport);
				}
			}

			if(bFoundReport == false)
			{
                ZALDETIABox.Show("Unable to find a valid Status Report to display.  Please check the report settings under Setup->Reports to ensure that there is a status report defined.", "Error", MessageBoxButtons.OK);
				return;
			}

			if(oValidReports.Count == 1)
			{
				this.ViewReport((IActiveReport)oValidReports[0]);
			}
			else
			{
				ReportChooser oChooser = new ReportChooser(oValidReports);
				
				oChooser.ViewReport += new ReportChooser.OnViewReportHandler(this.ViewReport);
				oChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(this.PrintReports);
				oChooser.ShowDialog(this);
			}		
		}

		/// <summary>
		/// DisplayReport loads the file with the report's definition, and the viewer is shown only
		/// if that returns true. The viewer is disposed and the file deleted whether or not display
		/// succeeded.
		/// </summary>
		private void ViewReport(IActiveReport ReportInterface)
		{
			if(this.m_xmlString != null && this.m_oAllReports != null && this.m_oAllReports.Count > 0)
			{
				// The XML is written just before display and deleted afterwards, so the file
				// exists only while the viewer uses it.
				ReportingHelper.SaveXMLToPath(this.m_xmlString.ToString(), m_sDataFile);
				SchedulerActiveReport Report = (SchedulerActiveReport)ReportInterface;
				ReportViewer oViewer = new ReportViewer();
				// The wait cursor covers only the report load, not the time the viewer dialog
				// stays open.
				this.Cursor = Cursors.WaitCursor;
				bool bFile = oViewer.DisplayReport(this.m_sDataFile, Report.Name, Report.Definition, Report.RecordSetPattern, this.m_oAllReports, Report.LayoutType, Report.ScriptReferences);
				this.Cursor = Cursors.Default;
				if(bFile)
				{
					oViewer.ShowDialog(this);
				}
				else
				{
					ZALDETIABox.Show("Error occurred when trying to display the report.", "Error", MessageBoxButtons.OK);
				}

				oViewer.Dispose();
				oViewer = null;
				this.DeleteXML(this.m_sDataFile);
			}
			else
			{
				ZALDETIABox.Show("Error displaying report: data file and/or reports not found.", "Error", MessageBoxButtons.OK);
			}
		}

		/// <summary>
		/// Called by the chooser with the reports the user picked. A first pass saves
		/// data-source-only reports and notes whether any remain. After one print dialog, a second
		/// pass prints those to the chosen printer.
		/// </summary>
		private void PrintReports(ArrayList Reports)
		{
			if(this.m_xmlString != null && this.m_oAllReports != null && this.m_oAllReports.Count > 0)
			{
				bool bPrintReports = false;
				foreach (SchedulerActiveReport oReport in Reports)
				{
					// Data-source-only reports are saved to the configured path instead of
					// printed, but only when that path is set. Otherwise they fall through to
					// printing.
					if(oReport.GenerateDataSourceOnly && !String.IsNullOrEmpty(this.oDA.SchedulerConfiguration.ReportDataSourcePath))
					{
						string sDataSourceData = this.m_xmlString.ToString();
						// Each saved report starts from a fresh copy of the XML, because
						// AddDataSourceInfo takes the string by ref and may change it.
						ReportingHelper.AddDataSourceInfo(ref sDataSourceData, oReport, this.m_oCurrentUser, this.oDA);
						ReportingHelper.SaveReportDataSourceToFileSystem(sDataSourceData, oReport.Name, this.oDA.SchedulerConfiguration.ReportDataSourcePath);
					}
					else
					{
						bPrintReports = true;
					}
				}

				// The print dialog appears only if at least one report needs printing.
				if (bPrintReports)
				{
					// The dialog allows only whole-document printing to a real printer; its
					// settings are then shared by every report printed below.
					PrintDialog oDialog = new PrintDialog();
					oDialog.AllowPrintToFile = false;
					oDialog.AllowSelection = false;
					oDialog.AllowSomePages = false;
					oDialog.PrintToFile = false;
					oDialog.Document = new System.Drawing.Printing.PrintDocument();
					
					if(oDialog.ShowDialog() == DialogResult.OK)
					{
						System.Drawing.Printing.PrinterSettings PSettings = oDialog.PrinterSettings;
						foreach (SchedulerActiveReport oReport in Reports)
						{
							// This is the exact negation of the test above, so each report is
							// either saved or printed, never both.
							if(!oReport.GenerateDataSourceOnly || String.IsNullOrEmpty(this.oDA.SchedulerConfiguration.ReportDataSourcePath))
							{
								// The file is rewritten for every report because it is deleted
								// after each print.
								ReportingHelper.SaveXMLToPath(this.m_xmlString.ToString(), this.m_sDataFile);
								// A false return shows an error for that report only, and the loop
								// goes on to the next one.
								if(ReportingShared.PrintReport(this.m_sDataFile, oReport.Name, oReport.Definition, oReport.RecordSetPattern, this.m_oAllReports, PSettings, false, oReport.ReportPrinterSettings, oReport.ReportPageSettings, oReport.LayoutType, oReport.ScriptReferences, null) == false)
								{
									ZALDETIABox.Show("Error printing report " + oReport.Name, "Error", MessageBoxButtons.OK);
								}
								this.DeleteXML(this.m_sDataFile);
							}
						}
					}
				}
			}
			else
			{
				ZALDETIABox.Show("Error printing report: data file and/or reports not found.", "Error", MessageBoxButtons.OK);
			}
		}


		/// <summary>
		/// Builds the report XML from the held results, the order date range, the creation date
		/// range and the checked clients' addresses. When the order-date pickers are off, MinValue
		/// is passed for the order bounds, as in Search.
		/// </summary>
		private void CreateXML()
		{
			CreateStatusReportXML oStatusReportXML = new CreateStatusReportXML();
			List<ClientAddress> oClientAddresses = new List<ClientAddress>();
			
			// Addresses are looked up once per client checked at print time, which may not be the
			// set checked when the search ran.
			for(int nIndex = 0; nIndex < listViewClients.CheckedItems.Count; nIndex++)
			{
				ListViewItem oItem = listViewClients.CheckedItems[nIndex];
				oClientAddresses.Add(this.oDA.GetClientAddress(((Clients)oItem.Tag).ClientID));
			}

			// GetXML takes the order dates before the creation dates, the reverse of the order the
			// search calls use.
			if(dateOrderDateEnd.Enabled == true)
			{
				m_xmlString = oStatusReportXML.GetXML(this.results, dateOrderDateStart.Value, dateOrderDateEnd.Value, dateCreationStart.Value, dateCreationEnd.Value, oClientAddresses);
			}
			else
			{
				m_xmlString = oStatusReportXML.GetXML(this.results, DateTime.MinValue, DateTime.MinValue, dateCreationStart.Value, dateCreationEnd.Value, oClientAddresses);
			}
		}

		/// <summary>
		/// File.Delete does not throw when the file is already gone.
		/// </summary>
		private void DeleteXML(string FileName)
		{
			System.IO.File.Delete(FileName);
		}

		/// <summary>
		/// Every client follows the box, so unchecking it clears all selections, including ones
		/// checked by hand.
		/// </summary>
		private void cbxSelectAll_CheckedChanged(object sender, System.EventArgs e)
		{
			listViewClients.BeginUpdate();
			for(int nIndex = 0; nIndex < listViewClients.Items.Count; nIndex++)
			{
				listViewClients.Items[nIndex].Checked = cbxSelectAll.Checked;
			}
			listViewClients.EndUpdate();
		}

		/// <summary>
		/// Turning the pickers on or off is the whole switch; Search and CreateXML test
		/// dateOrderDateEnd.Enabled, not the checkbox.
		/// </summary>
		private void cbxOrderDate_CheckedChanged(object sender, System.EventArgs e)
		{
			dateOrderDateStart.Enabled = cbxOrderDate.Checked;
			dateOrderDateEnd.Enabled = cbxOrderDate.Checked;
		}

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			// Search and the report both rely on at least one client being checked.
			if(this.listViewClients.CheckedItems.Count > 0)
			{
				// The search runs on the UI thread, so the wait cursor shows until it and
				// LoadResults finish.
				Cursor.Current = Cursors.WaitCursor;
				this.Search();
				Cursor.Current = Cursors.Default;
			}
			else
			{
				ZALDETIABox.Show("Please select at least one client to search on.", "Warning", MessageBoxButtons.OK);
			}
		}

		/// <summary>
		/// These handlers keep start no later than end. Setting the other picker raises its
		/// handler, but its test is then false, so they do not loop.
		/// </summary>
		private void dateCreationStart_ValueChanged(object sender, System.EventArgs e)
		{
			// If start is set to a day after end, end is moved up to equal start.
			if(this.dateCreationEnd.Value.CompareTo(this.dateCreationStart.Value) < 0)
			{
				this.dateCreationEnd.Value = this.dateCreationStart.Value;
			}
		}

		private void dateCreationEnd_ValueChanged(object sender, System.EventArgs e)
		{
			// If end is set to a day before start, start is moved back to equal end.
			if(this.dateCreationEnd.Value.CompareTo(this.dateCreationStart.Value) < 0)
			{
				this.dateCreationStart.Value = this.dateCreationEnd.Value;
			}
		}

		private void dateOrderDateStart_ValueChanged(object sender, System.EventArgs e)
		{
			// Same rule for the order range: an end earlier than the new start is raised to it.
			if(this.dateOrderDateEnd.Value.CompareTo(this.dateOrderDateStart.Value) < 0)
			{

				this.dateOrderDateEnd.Value = this.dateOrderDateStart.Value;
			}
		}

		private void dateOrderDateEnd_ValueChanged(object sender, System.EventArgs e)
		{
			// A start later than the new end is lowered to it.
			if(this.dateOrderDateEnd.Value.CompareTo(this.dateOrderDateStart.Value) < 0)
			{
				this.dateOrderDateStart.Value = this.dateOrderDateEnd.Value;
			}
		}
	}
}
