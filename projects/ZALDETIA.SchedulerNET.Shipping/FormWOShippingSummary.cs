/*
 * Keeps a list of work orders in a list view, where the user can add orders through a search
 * dialog, remove the selected rows, or print one of the shipping reports. Initialize must run
 * before the form is used, because it supplies the list, the data access object and the report
 * data provider, and then fills the view. Each row's Tag holds its WorkOrder, so removing a row
 * can also remove the same object from m_alWorkOrders. Printing lets the user pick a report, sorts
 * the list for that report and has the provider write a temporary XML file next to the assembly.
 * ReportViewer then shows the report from that file, and the file is deleted afterwards.
 */
using System;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class FormWOShippingSummary : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME			= "CalnoVio.chm";
		private const string HELP_FILE_TOPIC		= "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		private System.Windows.Forms.HelpProvider	hpHelpProvider;

		private TormeVex.Scheduling.WorkOrderList				m_alWorkOrders;
		private ZALDETIA.SchedulerNET.BaseDataAccess							m_oDataAccess;
		private ZALDETIA.SchedulerNET.ReportDataProvider.IShippingDataProvider	m_oDataProvider;

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.ToolBar tbWorkOrders;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ListView lvWorkOrders;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ToolBarButton btnAddWO;
		private System.Windows.Forms.ToolBarButton btnDeleteWO;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.ToolBarButton btnPrint;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.ComponentModel.Container components = null;

		public FormWOShippingSummary()
		{
			InitializeComponent();
			this.hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace	= HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword( this, HELP_FILE_TOPIC );
			this.hpHelpProvider.SetHelpNavigator( this, HelpNavigator.Topic );
			this.hpHelpProvider.SetShowHelp( this, true );

			// An empty list lets InitializeListView run safely before Initialize, which replaces
			// this list with the caller's list.
			m_alWorkOrders								= new TormeVex.Scheduling.WorkOrderList();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			
			base.Dispose( disposing );
		}

		public void Initialize(TormeVex.Scheduling.WorkOrderList workOrders, 
								ZALDETIA.SchedulerNET.BaseDataAccess dataAccess,
								ZALDETIA.SchedulerNET.ReportDataProvider.IShippingDataProvider dataProvider)
		{
			m_alWorkOrders = workOrders;
			m_oDataAccess = dataAccess;
			m_oDataProvider = dataProvider;
			// The fields must be set before this call because InitializeListView reads
			// m_alWorkOrders.
			InitializeListView();
		}

		/// <summary>
		/// BeginUpdate and EndUpdate stop the view from repainting once per added row. Rows here
		/// use the same subitem order as in AddWorkOrder, so a change to the columns has to be made
		/// in both places.
		/// </summary>
		public void InitializeListView()
		{
			lvWorkOrders.BeginUpdate();
			lvWorkOrders.Items.Clear();

			for( int i=0; i<m_alWorkOrders.Count; i++ )
			{
				TormeVex.Scheduling.WorkOrder oWorkOrder	= (TormeVex.Scheduling.WorkOrder) m_alWorkOrders[ i ];				
				ListViewItem						oListViewItem	= new ListViewItem();
				oListViewItem.Tag									= oWorkOrder;
				oListViewItem.Text								  = oWorkOrder.WorkOrderNumber;
				oListViewItem.SubItems.Add(oWorkOrder.QuoteNumber);
				oListViewItem.SubItems.Add(oWorkOrder.CurrentScheduledStatus.ToString());
				oListViewItem.SubItems.Add(oWorkOrder.OrderDate.ToShortDateString());
				oListViewItem.SubItems.Add(oWorkOrder.ShipDate.ToShortDateString());
				oListViewItem.SubItems.Add(oWorkOrder.ShippingState);
				lvWorkOrders.Items.Add( oListViewItem );
			}
			lvWorkOrders.EndUpdate();
		}

		/// <summary>
		/// Opens the search dialog with the current data access object. Forms shown with ShowDialog
		/// are not disposed when they close, so the dialog is disposed on both branches. Cancel
		/// returns with nothing changed; OK appends the chosen work order to both the list and the
		/// view.
		/// </summary>
		private void AddWorkOrder()
		{
			FormSearchWO formSearchWO = new FormSearchWO();
			formSearchWO.Initialize(m_oDataAccess);
			
			formSearchWO.ShowDialog();
			TormeVex.Scheduling.WorkOrder oSelectedWorkOrder = null;

			if (formSearchWO.DialogResult == System.Windows.Forms.DialogResult.OK)
			{
				oSelectedWorkOrder = formSearchWO.AddedWorkOrder;
				formSearchWO.Dispose();
			}
			else
			{
				formSearchWO.Dispose();
				return;
			}

			m_alWorkOrders.Add( oSelectedWorkOrder );

			ListViewItem	oListViewItem	= new ListViewItem();
			oListViewItem.Tag				= oSelectedWorkOrder;
			oListViewItem.Text				= oSelectedWorkOrder.WorkOrderNumber;
			oListViewItem.SubItems.Add(oSelectedWorkOrder.QuoteNumber);
			oListViewItem.SubItems.Add(oSelectedWorkOrder.CurrentScheduledStatus.ToString());
			oListViewItem.SubItems.Add(oSelectedWorkOrder.OrderDate.ToShortDateString());
			oListViewItem.SubItems.Add(oSelectedWorkOrder.ShipDate.ToShortDateString());
			oListViewItem.SubItems.Add(oSelectedWorkOrder.ShippingState);
			lvWorkOrders.Items.Add( oListViewItem );
		}
		private void DeleteWorkOrders()
		{
			if ( lvWorkOrders.SelectedItems.Count > 0 )
			{
				int selectedCount = lvWorkOrders.SelectedItems.Count;
				//Have to do this operation x times (x=SelectionCount) because if we remove
				//all selected the first time, we will remove all WO's all at once
				for (int i=0; i < selectedCount; i++)
				{

					// Removing a row also removes it from SelectedItems, so index 0 always points
					// at the next selected row, and the count is read beforehand because it
					// shrinks. For example, with three rows selected, three passes each remove
					// whatever row is first in the selection at that moment.
					ListViewItem		oListViewItem	= lvWorkOrders.SelectedItems[ 0 ];
					TormeVex.Scheduling.WorkOrder	oWorkOrder		= (TormeVex.Scheduling.WorkOrder) oListViewItem.Tag;
				
					m_alWorkOrders.Remove( oWorkOrder );
					lvWorkOrders.Items.Remove( oListViewItem );
				}
			}		
		}
		private void PrintShippingReport()
		{
			// The full report list is copied into alReports, which is later passed to the viewer
			// together with the chosen report.
			TormeVex.ActiveReport[]	oReports		= m_oDataAccess.GetShippingReports();

			ArrayList						alReports		= new ArrayList();

			for ( int i=0; i<oReports.Length; i++ )
			{
				alReports.Add( oReports[ i ] );
			}

			FormSelectShippingReport		oSelectForm		= new FormSelectShippingReport();
			oSelectForm.InitializeForm( oReports );
			oSelectForm.ShowDialog( this );

			TormeVex.ActiveReport	oSelectedReport	= null;

			// If the user cancels, the method returns before any temporary file is created.
			if ( oSelectForm.DialogResult == DialogResult.OK )
			{
				oSelectedReport	= oSelectForm.SelectedReport;
				oSelectForm.Dispose();
				oSelectForm		= null;
			}
			else
			{
				oSelectForm.Dispose();
				return;
			}

			// The XML is written to the folder of the assembly that contains BaseShippingSearch,
			// and a new GUID in the file name keeps separate runs from writing to the same file.
			string	fullPathToExe	= typeof( BaseShippingSearch ).Assembly.Location;
			string	strPath			= Path.GetDirectoryName( fullPathToExe );

			//Create a temporary file name
			string	strXMLFileName	= Path.Combine( strPath, System.Guid.NewGuid() + ".xml" );
			
			//Get the current date
			string	strNow			= DateTime.Now.ToShortDateString();

			//Sort the work orders in the order the selected report expects
			TormeVex.Scheduling.WorkOrderList	oWorkOrders		= new TormeVex.Scheduling.WorkOrderList();
			
			// The cases match on the report names in BaseShippingReportConst. Sort columns apply
			// in the order they are added, so Shipping sorts by shipping state, then integration
			// ID, ship date and line number. Orders to Invoice uses the same keys without line
			// number. The Packing Slip case sorts by integration ID, quote number and work order
			// number and uses the packing list generator, which takes no date. A name that matches
			// no case leaves oWorkOrders as the new empty list and writes no XML.
			switch( oSelectedReport.Name )
			{
				case BaseShippingReportConst.SHIPPING:
					// ClearSortOrder and AddSortColumn change the sort settings of the form's own
					// list. The result of SortMe is what goes to the provider, passed by ref, so
					// the provider can replace only this local variable.
					oWorkOrders									= m_alWorkOrders;
					oWorkOrders.ClearSortOrder();
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingState );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingIntegrationID );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShipDate );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByLineNumber );
					oWorkOrders									= oWorkOrders.SortMe();
					m_oDataProvider.GenerateShippingReportXml( strXMLFileName, ref oWorkOrders, strNow );
					break;

				case BaseShippingReportConst.ORDERS_TO_INVOICE:
					oWorkOrders									= m_alWorkOrders;
					oWorkOrders.ClearSortOrder();
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingState );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingIntegrationID );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShipDate );
					oWorkOrders									= oWorkOrders.SortMe();
					m_oDataProvider.GenerateShippingReportXml( strXMLFileName, ref oWorkOrders, strNow );
					break;

				case BaseShippingReportConst.SHIPPING_NO_PRICE:
					oWorkOrders									= m_alWorkOrders;
					oWorkOrders.ClearSortOrder();
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingState );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingIntegrationID );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShipDate );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByLineNumber );
					oWorkOrders									= oWorkOrders.SortMe();
					m_oDataProvider.GenerateShippingReportXml( strXMLFileName, ref oWorkOrders, strNow );
					break;

				case BaseShippingReportConst.PACKING_SLIP:
					oWorkOrders									= m_alWorkOrders;
					oWorkOrders.ClearSortOrder();
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByShippingIntegrationID );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByQuoteNumber );
					oWorkOrders.AddSortColumn( TormeVex.Scheduling.WorkOrder.SortByWorkOrderNumber );
					oWorkOrders									= oWorkOrders.SortMe();
					m_oDataProvider.GeneratePackingListReportXml( strXMLFileName, ref oWorkOrders );
					break;

			}

			//Create and show the report
			ReportViewer oReportViewer = new ReportViewer(); 
			// The viewer is shown modally only when DisplayReport returns true. It receives the
			// XML path, the report's name, definition and record set pattern, and all the reports.
			if ( oReportViewer.DisplayReport( strXMLFileName, oSelectedReport.Name, oSelectedReport.Definition, 
											  oSelectedReport.RecordSetPattern, alReports ) )
			{																   
				oReportViewer.ShowDialog(this);
			}
			// The viewer is disposed whether or not it was shown.
			oReportViewer.Dispose();
			oReportViewer = null;

			//Remove the temporary file
			FileInfo oFileInfo = new FileInfo( strXMLFileName );
			// ShowDialog blocks until the viewer closes, so the file is no longer needed here. The
			// Exists check covers the case where no XML file was written.
			if ( oFileInfo.Exists )
			{
				oFileInfo.Delete();
			}
			oFileInfo = null;
		}

		/// <summary>
		/// Builds a new list and leaves m_alWorkOrders unchanged. Only Shipping and Orders to
		/// Invoice add anything, and only work orders whose status is Complete; any other report
		/// name gives an empty list. For example, with three orders of which two are Complete,
		/// Shipping yields those two.
		/// </summary>
		private TormeVex.Scheduling.WorkOrderList FilterWorkOrders(TormeVex.ActiveReport oSelectedReport)
		{
			TormeVex.Scheduling.WorkOrderList oFilteredList = new TormeVex.Scheduling.WorkOrderList();
			for (int i = 0; i < m_alWorkOrders.Count; i++)
			{
				TormeVex.Scheduling.WorkOrder oWorkOrder = 
					(TormeVex.Scheduling.WorkOrder)m_alWorkOrders[i];
				switch( oSelectedReport.Name )
				{
					case BaseShippingReportConst.SHIPPING:
						if(oWorkOrder.CurrentScheduledStatus == TormeVex.Scheduling.ScheduledStatus.Complete)
						{
							oFilteredList.Add(oWorkOrder);
						}
						break;
					case BaseShippingReportConst.ORDERS_TO_INVOICE:
						if(oWorkOrder.CurrentScheduledStatus == TormeVex.Scheduling.ScheduledStatus.Complete)
						{
							oFilteredList.Add(oWorkOrder);
						}
						break;
				}
			}
			return oFilteredList;
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.panel1 = new System.Windows.Forms.Panel();
			this.lvWorkOrders = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.tbWorkOrders = new System.Windows.Forms.ToolBar();
			this.btnAddWO = new System.Windows.Forms.ToolBarButton();
			this.btnDeleteWO = new System.Windows.Forms.ToolBarButton();
			this.btnPrint = new System.Windows.Forms.ToolBarButton();
			this.panel2 = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.SystemColors.Control;
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.lvWorkOrders,
																				 this.tbWorkOrders});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(576, 501);
			this.panel1.TabIndex = 0;
			// 
			// lvWorkOrders
			// 
			this.lvWorkOrders.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						   this.columnHeader1,
																						   this.columnHeader2,
																						   this.columnHeader3,
																						   this.columnHeader5,
																						   this.columnHeader4});
			this.lvWorkOrders.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lvWorkOrders.FullRowSelect = true;
			this.lvWorkOrders.Location = new System.Drawing.Point(0, 39);
			this.lvWorkOrders.Name = "lvWorkOrders";
			this.lvWorkOrders.Size = new System.Drawing.Size(576, 462);
			this.lvWorkOrders.TabIndex = 1;
			this.lvWorkOrders.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "WorkOrder #";
			this.columnHeader1.Width = 100;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "QuoteNumber #";
			this.columnHeader2.Width = 100;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Status";
			this.columnHeader3.Width = 100;
			// 
			// columnHeader5
			// 
			this.columnHeader5.Text = "OrderDate";
			this.columnHeader5.Width = 100;
			// 
			// columnHeader4
			// 
			this.columnHeader4.Text = "ShipDate";
			this.columnHeader4.Width = 100;
			// 
			// tbWorkOrders
			// 
			this.tbWorkOrders.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																							 this.btnAddWO,
																							 this.btnDeleteWO,
																							 this.btnPrint});
			this.tbWorkOrders.DropDownArrows = true;
			this.tbWorkOrders.Name = "tbWorkOrders";
			this.tbWorkOrders.ShowToolTips = true;
			this.tbWorkOrders.Size = new System.Drawing.Size(576, 39);
			this.tbWorkOrders.TabIndex = 0;
			this.tbWorkOrders.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.tbWorkOrders_ButtonClick);
			// 
			// btnAddWO
			// 
			this.btnAddWO.Text = "Add";
			this.btnAddWO.ToolTipText = "Add Work Order";
			// 
			// btnDeleteWO
			// 
			this.btnDeleteWO.Text = "Remove";
			this.btnDeleteWO.ToolTipText = "Remove Work Orders";
			// 
			// btnPrint
			// 
			this.btnPrint.Text = "Print";
			this.btnPrint.ToolTipText = "Print Shipping Report";
			// 
			// panel2
			// 
			this.panel2.BackColor = System.Drawing.SystemColors.Control;
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnOK});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel2.Location = new System.Drawing.Point(0, 453);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(576, 48);
			this.panel2.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.btnOK.Location = new System.Drawing.Point(488, 16);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 0;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// FormWOShippingSummary
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(576, 501);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel2,
																		  this.panel1});
			this.Name = "FormWOShippingSummary";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Work Orders Shipping Summary";
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The toolbar raises one event for all its buttons, so the handler compares e.Button with
		/// each button field to decide which action to run.
		/// </summary>
		private void tbWorkOrders_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if ( e.Button == btnAddWO )
				AddWorkOrder();
			else if ( e.Button == btnDeleteWO )
				DeleteWorkOrders();
			else if ( e.Button == btnPrint )
				PrintShippingReport();

		}

		/// <summary>
		/// Close sets no DialogResult. Additions and removals have already been applied to
		/// m_alWorkOrders as they were made.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
