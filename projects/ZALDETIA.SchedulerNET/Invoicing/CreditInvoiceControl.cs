/*
 * Hosts a client search panel, a list of matching clients and a credit invoice details panel.
 * Initialize must run before use: it stores the data access and configuration, sets a default
 * issueable search, builds the list columns, wires the child controls' events and loads the first
 * list. A search event replaces the filter and reloads the list. Selecting a row hands the
 * ClientInfo kept in its Tag to the details panel, and a save that reports no more invoices
 * reloads an issueable list. The TabPreference property reads and writes the two splitter
 * positions.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using ZALDETIA.Errorhandler;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.SchedulerNET.Preference;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    /// Lists clients with credits and shows the credit invoice details of the selected client.
    /// </summary>
    public class CreditInvoiceControl : UserControl
    {
        private clsApplicationObject m_clsAppObject;
        private BaseDataAccess m_oDataAccess;  
        private SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// One entry per list column, in column order; the sort handler indexes it by the clicked
        /// column, so it must stay aligned with lvClients.Columns.
        /// </summary>
        private List<Type> m_oTypes;
        /// <summary>
        /// -1 matches no column, so the first click on any column starts an ascending sort.
        /// </summary>
        private int m_iColumn = -1;
        private SortOrder m_eSortOrder = SortOrder.None;
        private SearchClientFilterType m_eSearchType;

        /// <summary>
        /// Four search values passed to SearchForClients; the fourth must be a Guid string because
        /// RefreshListViewItems parses it with new Guid.
        /// </summary>
        private string[] m_sSearchFields;

        private ClientSearchControl clientSearchControl1;
        private ListView lvClients;
        private CreditInvoiceDetails creditInvoiceDetails1;
        private TabPreference m_TabPreference;
        private SplitContainer splitCredit;
        private SplitContainer splitSearch;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;


        public CreditInvoiceControl()
        {
            InitializeComponent();
            // Replaces the designer's splitter distance of 414 with the search control's minimum
            // width.
            splitCredit.SplitterDistance = clientSearchControl1.MinWidth;
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lvClients = new System.Windows.Forms.ListView();
            this.splitCredit = new System.Windows.Forms.SplitContainer();
            this.splitSearch = new System.Windows.Forms.SplitContainer();
            this.clientSearchControl1 = new ZALDETIA.SchedulerNET.Invoicing.ClientSearchControl();
            this.creditInvoiceDetails1 = new ZALDETIA.SchedulerNET.Invoicing.CreditInvoiceDetails();
            ((System.ComponentModel.ISupportInitialize)(this.splitCredit)).BeginInit();
            this.splitCredit.Panel1.SuspendLayout();
            this.splitCredit.Panel2.SuspendLayout();
            this.splitCredit.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitSearch)).BeginInit();
            this.splitSearch.Panel1.SuspendLayout();
            this.splitSearch.Panel2.SuspendLayout();
            this.splitSearch.SuspendLayout();
            this.SuspendLayout();
            // 
            // lvClients
            // 
            this.lvClients.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.lvClients.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvClients.FullRowSelect = true;
            this.lvClients.HideSelection = false;
            this.lvClients.Location = new System.Drawing.Point(0, 0);
            this.lvClients.MultiSelect = false;
            this.lvClients.Name = "lvClients";
            this.lvClients.Size = new System.Drawing.Size(414, 346);
            this.lvClients.TabIndex = 0;
            this.lvClients.UseCompatibleStateImageBehavior = false;
            this.lvClients.View = System.Windows.Forms.View.Details;
            this.lvClients.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvClients_ColumnClick);
            this.lvClients.SelectedIndexChanged += new System.EventHandler(this.lvClients_SelectedIndexChanged);
            // 
            // splitCredit
            // 
            this.splitCredit.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitCredit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitCredit.Location = new System.Drawing.Point(0, 0);
            this.splitCredit.Name = "splitCredit";
            // 
            // splitCredit.Panel1
            // 
            this.splitCredit.Panel1.Controls.Add(this.splitSearch);
            // 
            // splitCredit.Panel2
            // 
            this.splitCredit.Panel2.Controls.Add(this.creditInvoiceDetails1);
            this.splitCredit.Size = new System.Drawing.Size(1024, 504);
            this.splitCredit.SplitterDistance = 414;
            this.splitCredit.TabIndex = 1;
            // 
            // splitSearch
            // 
            this.splitSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitSearch.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitSearch.Location = new System.Drawing.Point(0, 0);
            this.splitSearch.Name = "splitSearch";
            this.splitSearch.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitSearch.Panel1
            // 
            this.splitSearch.Panel1.Controls.Add(this.clientSearchControl1);
            // 
            // splitSearch.Panel2
            // 
            this.splitSearch.Panel2.Controls.Add(this.lvClients);
            this.splitSearch.Size = new System.Drawing.Size(414, 504);
            this.splitSearch.SplitterDistance = 154;
            this.splitSearch.TabIndex = 0;
            // 
            // clientSearchControl1
            // 
            this.clientSearchControl1.AutoScroll = true;
            this.clientSearchControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.clientSearchControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clientSearchControl1.Location = new System.Drawing.Point(0, 0);
            this.clientSearchControl1.Name = "clientSearchControl1";
            this.clientSearchControl1.Size = new System.Drawing.Size(414, 154);
            this.clientSearchControl1.TabIndex = 0;
            // 
            // creditInvoiceDetails1
            // 
            this.creditInvoiceDetails1.AutoScroll = true;
            this.creditInvoiceDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.creditInvoiceDetails1.Location = new System.Drawing.Point(0, 0);
            this.creditInvoiceDetails1.Name = "creditInvoiceDetails1";
            this.creditInvoiceDetails1.Size = new System.Drawing.Size(606, 504);
            this.creditInvoiceDetails1.TabIndex = 0;
            // 
            // CreditInvoiceControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitCredit);
            this.Name = "CreditInvoiceControl";
            this.Size = new System.Drawing.Size(1024, 504);
            this.splitCredit.Panel1.ResumeLayout(false);
            this.splitCredit.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitCredit)).EndInit();
            this.splitCredit.ResumeLayout(false);
            this.splitSearch.Panel1.ResumeLayout(false);
            this.splitSearch.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitSearch)).EndInit();
            this.splitSearch.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region Properties
        public TabPreference TabPreference
        {
            get
            {
                // Rebuilds the preference from the current splitter positions, so each read
                // returns a new object.
                GetTabPreferences();
                return m_TabPreference;
            }
            set
            {
                m_TabPreference = value;
                SetTabPreferences();
            }
        }
        #endregion

        #region Private Functions

        private void SetTabPreferences()
        {
            if (m_TabPreference != null)
            {
                // A stored width below the search control's minimum falls back to that minimum.
                // For example, a stored 200 with a minimum of 300 gives 300. Size2 is applied
                // unclamped.
                if (m_TabPreference.Size1.Width < clientSearchControl1.MinWidth)
                {
                    splitCredit.SplitterDistance = clientSearchControl1.MinWidth;
                }
                else
                {
                    splitCredit.SplitterDistance = m_TabPreference.Size1.Width;
                }
                splitSearch.SplitterDistance = m_TabPreference.Size2.Width;
            }
        }

        private void GetTabPreferences()
        {
            m_TabPreference = new TabPreference();
            m_TabPreference.CurrentTab = CurrentTab.Credit;

            // SetTabPreferences reads only Width, so the height just repeats the same distance.
            m_TabPreference.Size1 = new Size(splitCredit.SplitterDistance, splitCredit.SplitterDistance);
            m_TabPreference.Size2 = new Size(splitSearch.SplitterDistance, splitSearch.SplitterDistance);
        }

        #endregion

        #region Public Functions

        public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, SchedulerConfiguration config, Icon Icon)
        {
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;
            m_oSchedulerConfig = config;
            m_eSearchType = SearchClientFilterType.Issueable;
            // Three wildcard text fields plus an empty Guid string, the form RefreshListViewItems
            // expects.
            m_sSearchFields = new string[] { "*", "*", "*", Guid.Empty.ToString() };
            // The columns are built before the first refresh adds items, and events are wired
            // before the list loads.
            InitializeListViewColumns(SearchClientFilterType.Issueable);
            clientSearchControl1.Initialize(m_oDataAccess, m_oSchedulerConfig);
            creditInvoiceDetails1.Initialize(m_clsAppObject, m_oDataAccess, m_oSchedulerConfig, Icon);
            InitializeCustomEvents();
            RefreshListViewItems();
        }

        private void InitializeListViewColumns(SearchClientFilterType searchType)
        {
            using (Graphics g = this.CreateGraphics())
            {
                // adapt column widths to the screen resolution
                double resFactor = g.DpiY / 96f;

                m_oTypes = new List<Type>();
                lvClients.Columns.Clear();

                ColumnHeader colh = new ColumnHeader();
                colh.Text = "Client Name";
                colh.Width = Convert.ToInt32(180 * resFactor);
                lvClients.Columns.Add(colh);
                m_oTypes.Add(typeof(string));

                colh = new ColumnHeader();
                colh.Text = "Client ID";
                colh.Width = Convert.ToInt32(110 * resFactor);
                lvClients.Columns.Add(colh);
                m_oTypes.Add(typeof(string));

                colh = new ColumnHeader();

                if (searchType == SearchClientFilterType.NonIssueable)
                    colh.Text = "NonIssueable Credits";
                else
                    colh.Text = "Issueable Credits";

                colh.Width = Convert.ToInt32(120 * resFactor);
                lvClients.Columns.Add(colh);
                // The credits column is recorded as float; the comparer receives this type for
                // column 2.
                m_oTypes.Add(typeof(float));
             }
        }

        private void InitializeCustomEvents()
        {
            clientSearchControl1.searchEvent += new ClientSearchEventHandler(OnSearchClientClick);
            creditInvoiceDetails1.SaveInvoiceEvent += new SaveInvoiceEventHandler(OnSaveInvoice);
        }

        public void RefreshControl()
        {
            this.Refresh();
        }

        #endregion

        #region Private Functions

        private void RefreshListViewItems()
        {
            try
            {
                lvClients.BeginUpdate();
                lvClients.Items.Clear();

                // A fourth field that is not a valid Guid throws here and is reported by the catch
                // block below.
                List<ClientInfo> ClientList = m_oDataAccess.SearchForClients(m_sSearchFields[0], m_sSearchFields[1], m_sSearchFields[2], new Guid(m_sSearchFields[3]), m_eSearchType);

                if (ClientList != null)
                {
                    for (int ii = 0; ii < ClientList.Count; ii++)
                    {
                        ClientInfo client = ClientList[ii];

                        ListViewItem lvi = new ListViewItem(client.ClientName);
                        lvi.SubItems.Add(client.ClientIntegrationID);
                        lvi.SubItems.Add(client.IssueableCredits.ToString());
                        // The selection handler reads this ClientInfo back and passes it to the
                        // details panel.
                        lvi.Tag = client;
                        lvClients.Items.Add(lvi);
                    }
                }

            }
            catch (System.Exception ex)
            {
                // Any failure in the search or while filling the list is shown in a dialog. The
                // list keeps whatever items were added before the error.
                ErrorHandler err = new ErrorHandler(ex);
                err.ShowDialog();
                err.Dispose();
            }
            finally
            {
                // EndUpdate runs whether or not the search succeeds, so the list always leaves
                // the BeginUpdate state.
                lvClients.EndUpdate();
            }
        }

        #endregion

        #region Custom Event Handlers

        private void OnSearchClientClick(object sender, SearchClientFilterType searchType, string[] searchFields, EventArgs e)
        {
            m_eSearchType = searchType;
            m_sSearchFields = searchFields;
            RefreshListViewItems();
            InitializeListViewColumns(m_eSearchType);
            // The details panel is reconfigured for the new filter type.
            creditInvoiceDetails1.InitializeControls(m_eSearchType);
        }

        private void lvClients_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // A different column starts ascending, and the same column toggles. For example,
            // clicking column 2 twice sorts ascending, then descending.
            if (e.Column != m_iColumn)
            {
                m_iColumn = e.Column;
                m_eSortOrder = SortOrder.Ascending;
            }
            else
            {
                if (m_eSortOrder == SortOrder.Ascending)
                    m_eSortOrder = SortOrder.Descending;
                else
                    m_eSortOrder = SortOrder.Ascending;
            }

            // Assigning a new comparer makes the ListView re-sort its items using the clicked
            // column, the order and that column's type.
            lvClients.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, m_oTypes[e.Column]);
        }

        private void OnSaveInvoice(object sender, bool isContractAdjusted, bool NoMoreInvoice, EventArgs e)
        {
            // The list reloads only when the details panel reports no more invoice and the current
            // filter is Issueable.
            if (NoMoreInvoice && (m_eSearchType == SearchClientFilterType.Issueable))
            {
                RefreshListViewItems();
            }
        }

        private void lvClients_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndexChanged also fires when the selection is cleared; that case is ignored,
            // so the details keep showing the previous client.
            if (lvClients.SelectedItems.Count > 0)
            {
                ListViewItem lvi = lvClients.SelectedItems[0];
                // Passes the search control's current SalesOrder and the active filter type along
                // with the client.
                creditInvoiceDetails1.RefreshControl((ClientInfo)lvi.Tag, clientSearchControl1.SalesOrder, m_eSearchType);
            }
        }
        #endregion
    }
}
