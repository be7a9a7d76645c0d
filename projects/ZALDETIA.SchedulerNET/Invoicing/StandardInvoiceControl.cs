/*
 * Hosts the invoicing tab: a search panel stacked above a sales-order grid on the left, and an
 * invoice details panel on the right. Initialize passes the data access and configuration to both
 * child panels, seeds default search criteria and then wires the child events. When the search
 * panel raises its search event, the criteria are stored and the grid is reloaded from the data
 * access layer. Selecting rows pushes the chosen order or orders into the details panel, whose
 * save and next-order events in turn move the selection through the grid. Splitter positions are
 * read and restored through the TabPreference property.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Errorhandler;
using ZALDETIA.SchedulerNET.Preference;
using ZALDETIA.SchedulerNET.Properties;

#endregion

namespace ZALDETIA.SchedulerNET.Invoicing
{
    public class StandardInvoiceControl : UserControl
    {
        private clsApplicationObject m_clsAppObject;
        private BaseDataAccess m_oDataAccess;
        private SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// These fields hold the last search criteria; every grid reload replays them, Initialize
        /// seeds them and SalesOrderSearchClick replaces them.
        /// </summary>
        private SearchSalesOrderFilterType m_eSearchType;
        private string[] m_sSearchFields;
        private RetrieveSalesOrderType m_eRetrieveType;
        private DateTime m_dtStartShipDateRange;
        private DateTime m_dtEndShipDateRange;
        private SalesOrderBillableType m_eBillableType;
        private InvoiceSearchControl invoiceSearchControl1;
        private InvoiceDetails invoiceDetails1;
        private TabPreference m_TabPreference;
        private SplitContainer splitInvoice;
        private SplitContainer splitSearch;
        private DataGridView dgvSalesOrders;
        private DataGridViewImageColumn chCompletelyBillable;
        private DataGridViewTextBoxColumn chSONumber;
        private DataGridViewTextBoxColumn chPONumber;
        private DataGridViewTextBoxColumn chShipmentNumber;
        private DataGridViewTextBoxColumn chClientID;
        private DataGridViewTextBoxColumn chClientName;
        private DataGridViewTextBoxColumn chBillName;
        private Container components = null;

        public StandardInvoiceControl()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// splitInvoice keeps its left panel fixed while the control resizes. That panel holds
        /// splitSearch, whose fixed top panel places the search control above the grid, and the
        /// right panel holds the details panel.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            splitInvoice = new SplitContainer();
            splitSearch = new SplitContainer();
            invoiceSearchControl1 = new InvoiceSearchControl();
            dgvSalesOrders = new DataGridView();
            chCompletelyBillable = new DataGridViewImageColumn();
            chSONumber = new DataGridViewTextBoxColumn();
            chPONumber = new DataGridViewTextBoxColumn();
            chShipmentNumber = new DataGridViewTextBoxColumn();
            chClientID = new DataGridViewTextBoxColumn();
            chClientName = new DataGridViewTextBoxColumn();
            chBillName = new DataGridViewTextBoxColumn();
            invoiceDetails1 = new InvoiceDetails();
            ((ISupportInitialize)splitInvoice).BeginInit();
            splitInvoice.Panel1.SuspendLayout();
            splitInvoice.Panel2.SuspendLayout();
            splitInvoice.SuspendLayout();
            ((ISupportInitialize)splitSearch).BeginInit();
            splitSearch.Panel1.SuspendLayout();
            splitSearch.Panel2.SuspendLayout();
            splitSearch.SuspendLayout();
            ((ISupportInitialize)dgvSalesOrders).BeginInit();
            SuspendLayout();
            // 
            // splitInvoice
            // 
            splitInvoice.Dock = DockStyle.Fill;
            splitInvoice.FixedPanel = FixedPanel.Panel1;
            splitInvoice.Location = new Point(0, 0);
            splitInvoice.Name = "splitInvoice";
            // 
            // splitInvoice.Panel1
            // 
            splitInvoice.Panel1.AutoScroll = true;
            splitInvoice.Panel1.Controls.Add(splitSearch);
            // 
            // splitInvoice.Panel2
            // 
            splitInvoice.Panel2.AutoScroll = true;
            splitInvoice.Panel2.Controls.Add(invoiceDetails1);
            splitInvoice.Size = new Size(1007, 616);
            splitInvoice.SplitterDistance = 318;
            splitInvoice.TabIndex = 1;
            // 
            // splitSearch
            // 
            splitSearch.Dock = DockStyle.Fill;
            splitSearch.FixedPanel = FixedPanel.Panel1;
            splitSearch.Location = new Point(0, 0);
            splitSearch.Name = "splitSearch";
            splitSearch.Orientation = Orientation.Horizontal;
            // 
            // splitSearch.Panel1
            // 
            splitSearch.Panel1.Controls.Add(invoiceSearchControl1);
            // 
            // splitSearch.Panel2
            // 
            splitSearch.Panel2.Controls.Add(dgvSalesOrders);
            splitSearch.Size = new Size(318, 616);
            splitSearch.SplitterDistance = 83;
            splitSearch.TabIndex = 0;
            // 
            // invoiceSearchControl1
            // 
            invoiceSearchControl1.BackColor = SystemColors.ControlLightLight;
            invoiceSearchControl1.Dock = DockStyle.Fill;
            invoiceSearchControl1.Location = new Point(0, 0);
            invoiceSearchControl1.Name = "invoiceSearchControl1";
            invoiceSearchControl1.Size = new Size(318, 83);
            invoiceSearchControl1.TabIndex = 0;
            invoiceSearchControl1.SizeChanged += invoiceSearchControl1_SizeChanged;
            // 
            // dgvSalesOrders
            // 
            dgvSalesOrders.AllowUserToAddRows = false;
            dgvSalesOrders.AllowUserToDeleteRows = false;
            dgvSalesOrders.AllowUserToResizeRows = false;
            dgvSalesOrders.BackgroundColor = SystemColors.Window;
            dgvSalesOrders.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            dgvSalesOrders.Columns.AddRange(new DataGridViewColumn[] {chCompletelyBillable, chSONumber, chPONumber, chShipmentNumber, chClientID, chClientName, chBillName});
            dgvSalesOrders.Dock = DockStyle.Fill;
            dgvSalesOrders.Location = new Point(0, 0);
            dgvSalesOrders.Name = "dgvSalesOrders";
            dgvSalesOrders.ReadOnly = true;
            dgvSalesOrders.RowHeadersVisible = false;
            dgvSalesOrders.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgvSalesOrders.Size = new Size(318, 529);
            dgvSalesOrders.TabIndex = 0;
            dgvSalesOrders.SelectionChanged += dgvSalesOrders_SelectionChanged;
            // 
            // chCompletelyBillable
            // 
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.NullValue = null;
            chCompletelyBillable.DefaultCellStyle = dataGridViewCellStyle1;
            chCompletelyBillable.HeaderText = "";
            chCompletelyBillable.Name = "chCompletelyBillable";
            chCompletelyBillable.ReadOnly = true;
            chCompletelyBillable.SortMode = DataGridViewColumnSortMode.Automatic;
            chCompletelyBillable.ToolTipText = "Completely Billable";
            chCompletelyBillable.Visible = false;
            chCompletelyBillable.Width = 40;
            // 
            // chSONumber
            // 
            chSONumber.HeaderText = "SO Number";
            chSONumber.Name = "chSONumber";
            chSONumber.ReadOnly = true;
            chSONumber.Width = 80;
            // 
            // chPONumber
            // 
            chPONumber.HeaderText = "PO Number";
            chPONumber.Name = "chPONumber";
            chPONumber.ReadOnly = true;
            chPONumber.Width = 80;
            // 
            // chShipmentNumber
            // 
            chShipmentNumber.HeaderText = "Shipment #";
            chShipmentNumber.Name = "chShipmentNumber";
            chShipmentNumber.ReadOnly = true;
            chShipmentNumber.Width = 80;
            // 
            // chClientID
            // 
            chClientID.HeaderText = "Client ID";
            chClientID.Name = "chClientID";
            chClientID.ReadOnly = true;
            // 
            // chClientName
            // 
            chClientName.HeaderText = "Client Name";
            chClientName.Name = "chClientName";
            chClientName.ReadOnly = true;
            // 
            // chBillName
            // 
            chBillName.HeaderText = "Bill Name";
            chBillName.Name = "chBillName";
            chBillName.ReadOnly = true;
            // 
            // invoiceDetails1
            // 
            invoiceDetails1.AutoScroll = true;
            invoiceDetails1.Dock = DockStyle.Fill;
            invoiceDetails1.Location = new Point(0, 0);
            invoiceDetails1.Name = "invoiceDetails1";
            invoiceDetails1.Size = new Size(685, 616);
            invoiceDetails1.TabIndex = 0;
            // 
            // StandardInvoiceControl
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            AutoScroll = true;
            Controls.Add(splitInvoice);
            Name = "StandardInvoiceControl";
            Size = new Size(1007, 616);
            splitInvoice.Panel1.ResumeLayout(false);
            splitInvoice.Panel2.ResumeLayout(false);
            ((ISupportInitialize)splitInvoice).EndInit();
            splitInvoice.ResumeLayout(false);
            splitSearch.Panel1.ResumeLayout(false);
            splitSearch.Panel2.ResumeLayout(false);
            ((ISupportInitialize)splitSearch).EndInit();
            splitSearch.ResumeLayout(false);
            ((ISupportInitialize)dgvSalesOrders).EndInit();
            ResumeLayout(false);
        }

        /// <summary>
        /// Must run before any search or refresh, because the handlers below use the fields set
        /// here. Custom events are wired last, so this control does not handle events the child
        /// panels raise while they initialize.
        /// </summary>
        public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, SchedulerConfiguration config, Icon Icon)
        {
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;
            m_oSchedulerConfig = config;
            // The alternate row colour is applied only when a configuration is supplied.
            if (m_oSchedulerConfig != null)
            {
                dgvSalesOrders.AlternatingRowsDefaultCellStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;
            }
            invoiceDetails1.Initialize(m_clsAppObject, m_oDataAccess, m_oSchedulerConfig, Icon);
            invoiceSearchControl1.Initialize(m_oDataAccess, m_oSchedulerConfig);
            m_eSearchType = SearchSalesOrderFilterType.DueDate;
            // Each field starts as the "*" wildcard.
            m_sSearchFields = new string[] {"*", "*", "*", "*", "*"};
            m_eRetrieveType = RetrieveSalesOrderType.Tracked;
            // MinValue to MaxValue leaves the ship date range unbounded until a search narrows it.
            m_dtStartShipDateRange = DateTime.MinValue;
            m_dtEndShipDateRange = DateTime.MaxValue;
            InitializeCustomEvents();
        }
        
        /// <summary>
        /// Each read builds a new TabPreference from the current splitter positions, so a value
        /// assigned earlier is not returned as it was; each write applies the new splitter
        /// positions at once.
        /// </summary>
        public TabPreference TabPreference
        {
            get
            {
                GetTabPreferences();
                return m_TabPreference;
            }

            set
            {
                m_TabPreference = value;
                SetTabPreferences();
            }
        }

        #region Misc Methodes
        private void SetTabPreferences()
        {
            if (m_TabPreference != null)
            {
                // Keeps the left panel at least as wide as the search control needs; for example,
                // a saved width of 150 with a MinWidth of 250 restores 250.
                if (m_TabPreference.Size1.Width < invoiceSearchControl1.MinWidth)
                    splitInvoice.SplitterDistance = invoiceSearchControl1.MinWidth;
                else
                    splitInvoice.SplitterDistance = m_TabPreference.Size1.Width;
                // The vertical split is restored as saved, without a lower bound.
                splitSearch.SplitterDistance = m_TabPreference.Size2.Width;
            }
        }

        private void GetTabPreferences()
        {
            m_TabPreference = new TabPreference();
            m_TabPreference.CurrentTab = CurrentTab.Invoice;
            // The splitter distance is stored in both Width and Height, but SetTabPreferences
            // reads only Width.
            m_TabPreference.Size1 = new Size(splitInvoice.SplitterDistance, splitInvoice.SplitterDistance);
            m_TabPreference.Size2 = new Size(splitSearch.SplitterDistance, splitSearch.SplitterDistance);
        }
        #endregion

        #region Event Methodes

        /// <summary>
        /// Only asks the search control to run its search; the grid reloads when the search control
        /// raises searchEvent, which SalesOrderSearchClick handles.
        /// </summary>
        public void RefreshControl()
        {
            invoiceSearchControl1.DoSearch();
        }

        private void InitializeCustomEvents()
        {
            invoiceSearchControl1.searchEvent += SalesOrderSearchClick;
            invoiceDetails1.SaveInvoiceEvent += OnSaveInvoice;
            invoiceDetails1.GetNextSalesOrderEvent += OnGetNextSalesOrder;
            // When the details panel asks for a refresh, the whole search is rerun.
            invoiceDetails1.NeedRefresh += RefreshControl;
        }

        /// <summary>
        /// Appends one row per order and stores the order in the row Tag, which the selection, save
        /// and next-order handlers cast back. A null list leaves the grid untouched.
        /// </summary>
        private void PopulateListView(List<SalesOrder> soList)
        {
            if (soList != null)
            {
                bool completelyBillable = false;

                for (int i = 0; i < soList.Count; i++)
                {
                    SalesOrder so = soList[i];
                    // Row i is addressed right after it is added, so the grid must be empty
                    // beforehand; RefreshListViewSearchValues clears it first.
                    dgvSalesOrders.Rows.Add();
                    dgvSalesOrders.Rows[i].Cells["chSONumber"].Value = so.SalesOrderNumber;
                    dgvSalesOrders.Rows[i].Cells["chPONumber"].Value = so.PurchaseOrderNumber;
                    dgvSalesOrders.Rows[i].Cells["chShipmentNumber"].Value = so.ShipmentNumbers;
                    dgvSalesOrders.Rows[i].Cells["chClientID"].Value = so.ClientIntegrationID;
                    dgvSalesOrders.Rows[i].Cells["chClientName"].Value = so.ClientName;
                    dgvSalesOrders.Rows[i].Cells["chBillName"].Value = so.BillName;
                    dgvSalesOrders.Rows[i].Tag = so;

                    if (so.IsCompletelyBillable)
                    {
                        // The image is scaled to 16 by 16 pixels so it fits the 40-pixel column.
                        dgvSalesOrders.Rows[i].Cells["chCompletelyBillable"].Value = new Bitmap(Resources.XPPricing, 16, 16);
                        dgvSalesOrders.Rows[i].Cells["chCompletelyBillable"].ToolTipText = "Completely Billable";
                        completelyBillable = true;
                    }
                    if (so.IsOnQueue)
                    {
                        // Orders on the queue are highlighted in yellow.
                        dgvSalesOrders.Rows[i].DefaultCellStyle.BackColor = Color.Yellow;
                    }
                }

                // The billable column is shown only when at least one loaded order is completely
                // billable; otherwise it is hidden again.
                dgvSalesOrders.Columns["chCompletelyBillable"].Visible = completelyBillable;
            }
        }

        /// <summary>
        /// Rebuilds the grid from the stored criteria, resets the details panel for the current
        /// search type, and selects the first row if there is one.
        /// </summary>
        private void RefreshListViewSearchValues()
        {
            dgvSalesOrders.Rows.Clear();
            dgvSalesOrders.Refresh();
            List<SalesOrder> soList = m_oDataAccess.SearchForSalesOrders(m_eSearchType, m_sSearchFields[0], m_sSearchFields[1], m_sSearchFields[2], m_sSearchFields[3], m_sSearchFields[4], m_sSearchFields[5], m_eRetrieveType, m_dtStartShipDateRange, m_dtEndShipDateRange, m_eBillableType, false);
            PopulateListView(soList);
            invoiceDetails1.InitializeControls(m_eSearchType);
            // Clearing the selection leaves zero rows selected, and the selection handler ignores
            // that case. Selecting row 0 then makes the handler load the first order into the
            // details panel.
            dgvSalesOrders.ClearSelection();
            if (dgvSalesOrders.Rows.Count > 0)
            {                
                dgvSalesOrders.Rows[0].Selected = true;
            }
            dgvSalesOrders.Refresh();
        }

        #region Event Handlers

        private void SalesOrderSearchClick(object sender, SearchSalesOrderFilterType searchType, string[] searchFields, RetrieveSalesOrderType retrieveType, DateTime startShipDateRange, DateTime endShipDateRange, SalesOrderBillableType billableType, EventArgs e)
        {
            m_eSearchType = searchType;
            m_sSearchFields = searchFields;
            m_eRetrieveType = retrieveType;
            m_dtStartShipDateRange = startShipDateRange;
            m_dtEndShipDateRange = endShipDateRange;
            m_eBillableType = billableType;
            RefreshListViewSearchValues();
        }

        /// <summary>
        /// Acts only when the save reports no more invoices, and only for due-date searches or when
        /// the contract was adjusted. In those cases the saved order leaves the grid, and the row
        /// that moves into its place is loaded. For example, with rows 0 to 4 and row 2 saved, the
        /// old row 3 becomes row 2 and is selected. If row 4 is saved, the index equals the new
        /// count of 4, so the details panel is cleared.
        /// </summary>
        private void OnSaveInvoice(object sender, bool isContractAdjusted, bool NoMoreInvoice, EventArgs e)
        {
            if (NoMoreInvoice)
            {
                if ((m_eSearchType == SearchSalesOrderFilterType.DueDate) || isContractAdjusted)
                {
                    if (dgvSalesOrders.SelectedRows.Count > 0 && dgvSalesOrders.Rows.Count > 0)
                    {
                        int index = dgvSalesOrders.SelectedRows[0].Index;
                        dgvSalesOrders.Rows.RemoveAt(index);

                        if (index < dgvSalesOrders.Rows.Count)
                        {
                            dgvSalesOrders.Rows[index].Selected = true;
                            invoiceDetails1.RefreshControl((SalesOrder)dgvSalesOrders.Rows[index].Tag);
                        }
                        else
                            invoiceDetails1.RefreshControl((SalesOrder)null);

                    }
                    // Once the last row is gone, the details panel is cleared.
                    if (dgvSalesOrders.Rows.Count == 0)
                    {
                        invoiceDetails1.RefreshControl((SalesOrder)null);
                    }
                }      
            }
        }

        /// <summary>
        /// Deselects the current row and scans forward for the next order. The first row that
        /// passes the filter is selected and loaded, and the loop stops there. If the scan reaches
        /// the end, no row stays selected and the loop sends nothing to the details panel.
        /// </summary>
        private void OnGetNextSalesOrder(object sender, EventArgs e)
        {
            if (dgvSalesOrders.SelectedRows != null && dgvSalesOrders.SelectedRows.Count > 0)
            {
                if (dgvSalesOrders.SelectedRows.Count > 0 && dgvSalesOrders.Rows.Count > 0)
                {
                    int index = dgvSalesOrders.SelectedRows[0].Index;
                    dgvSalesOrders.Rows[index].Selected = false;
                    index++;
                    for (; index < dgvSalesOrders.Rows.Count; index++)
                    {
                        SalesOrder so = (SalesOrder)dgvSalesOrders.Rows[index].Tag;
                        // Due-date searches never skip rows. Other search types skip an order that
                        // has no uninvoiced work orders, but only when the configuration restricts
                        // saving invoices twice.
                        if (m_eSearchType != SearchSalesOrderFilterType.DueDate)
                        {
                            // This runs one data access query for each row it checks.
                            if (m_oDataAccess.GetNumberOfUninvoicedWorkOrders(so.QuoteID.ToString()) <= 0)
                            {
                                if (m_oSchedulerConfig.RestrictDoubleSavingInvoices == true)
                                {
                                    continue;
                                }
                            }
                        }
                        dgvSalesOrders.Rows[index].Selected = true;
                        invoiceDetails1.RefreshControl(so);
                        break;
                    }
                }
                else
                {
                    invoiceDetails1.RefreshControl((SalesOrder)null);
                }
            }
            else
            {
                invoiceDetails1.RefreshControl((SalesOrder)null);
            }
        }

        #endregion

        #region UI Event Handlers

        /// <summary>
        /// Keeps the grid directly below the search control whenever the search control changes
        /// height.
        /// </summary>
        private void invoiceSearchControl1_SizeChanged(object sender, EventArgs e)
        {
            splitSearch.SplitterDistance = invoiceSearchControl1.Height;
        }

        /// <summary>
        /// One selected row puts the details panel in single-order mode. Several selected rows pass
        /// all their orders as a list, in the order SelectedRows returns them. Zero selected rows
        /// leave the details panel unchanged.
        /// </summary>
        private void dgvSalesOrders_SelectionChanged(object sender, EventArgs e)
        {
            try
            {
                Cursor = Cursors.WaitCursor;
                if (dgvSalesOrders.SelectedRows.Count == 1)
                {
                    invoiceDetails1.MultipleInvoiceSelected(false);
                    if (dgvSalesOrders.SelectedRows.Count > 0)
                    {
                        SalesOrder so = (SalesOrder)(dgvSalesOrders.SelectedRows[0]).Tag;
                        invoiceDetails1.RefreshControl(so);
                    }
                    else
                    {
                        invoiceDetails1.RefreshControl((SalesOrder)null);
                    }
                }
                else if (dgvSalesOrders.SelectedRows.Count > 1)
                {
                    List<SalesOrder> soList = new List<SalesOrder>();
                    foreach (DataGridViewRow row in dgvSalesOrders.SelectedRows)
                    {
                        soList.Add((SalesOrder)row.Tag);                        
                    }
                    invoiceDetails1.MultipleInvoiceSelected(true);
                    invoiceDetails1.RefreshControl(soList);                    
                }
            }
            catch (Exception ex)
            {
                // Any exception while loading details is shown in an error dialog instead of
                // propagating out of the grid event.
                ErrorHandler error = new ErrorHandler(ex);
                error.ShowDialog();
                error.Dispose();
            }
            finally
            {
                // The cursor is restored even when loading fails.
                Cursor = Cursors.Default;
            }            
        }
        #endregion

        #endregion
    }
}
