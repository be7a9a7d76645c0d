/*
 * Runs a modal vendor search dialog. DoSearch sends the three text boxes to the data access object
 * and shows one row per returned view, keeping each view in its row's Tag. Header clicks sort rows
 * with a comparer built from the clicked column, the current direction and that column's entry in
 * m_oTypes. Double-click and the Open button both go through OpenSelectedItems, which copies the
 * selected rows' IDs into SelectedItemIDs and sets DialogResult to OK. Callers show the dialog,
 * then read SelectedItemIDs only on OK.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TormeVex;
using ZALDETIA.InventoryManager;

#endregion

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for FormVendorSearch.
	/// </summary>
	public class FormVendorSearch : Form
    {
        #region Member Variables
        HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Search_Vendors.htm";

		/// <summary>
		/// Last sorted column and its direction. They start at column 0 ascending, so the first
		/// click on column 0 sorts descending, while a first click on column 3 sorts ascending.
		/// </summary>
		private int m_iColumn;
		private SortOrder m_eSortOrder;
		/// <summary>
		/// Types per column, handed to the comparer so each column is compared by its type.
		/// </summary>
		private Type[] m_oTypes;
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Created once in the constructor and never replaced, so the list a caller gets from
        /// SelectedItemIDs is refilled in place by each later open.
        /// </summary>
        private List<int> m_alSelectedIemIDs;
		private System.Windows.Forms.Button butSearch;
		private System.Windows.Forms.TextBox textContactName;
        private System.Windows.Forms.TextBox textName;
        private System.Windows.Forms.TextBox textVendorNumber;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListView listSearch;
		private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnClear;
        private System.Windows.Forms.Button butOpen;
        private ColumnHeader columnHeader2;
        private TableLayoutPanel tableLayoutPanel1;
        private ToolTip ttWildcardInfo;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

        /// <summary>
        /// Empty until the user opens a selection. After that it holds the vendor IDs in the order
        /// of the selected rows.
        /// </summary>
        public List<int> SelectedItemIDs
        {
            // Returns the live list itself, so later opens change what a caller already holds.
            get { return m_alSelectedIemIDs; }
        }
		#endregion

        #region Constructor/Destructor
		/// <summary>
		/// The help button and F1 open the search topic in the help file. The icon and data access
		/// are kept for later searches.
		/// </summary>
		public FormVendorSearch(System.Drawing.Icon icon, 
                               BaseDataAccess DataAccess)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            // The help provider is created here rather than in InitializeComponent, so it is not
            // held in components.
            hpHelpProvider = new HelpProvider();
            // WinForms shows the title bar help button only when the minimize and maximize boxes
            // are off, and InitializeComponent turns both off.
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            m_iColumn = 0;
            m_eSortOrder = SortOrder.Ascending;
            m_alSelectedIemIDs = new List<int>();
            
			// One entry per list column, in column order. Column 0 is marked Int32 and the rest
			// String. Adding a column needs a matching entry here, or clicking it throws at the
			// index lookup.
			m_oTypes = new Type[6];
			m_oTypes[0] = typeof(Int32);
			m_oTypes[1] = typeof(String);
			m_oTypes[2] = typeof(String);
			m_oTypes[3] = typeof(String);
			m_oTypes[4] = typeof(String);
			m_oTypes[5] = typeof(String);
            // Set after InitializeComponent, so it replaces any icon applied from the form's
            // resources.
            this.Icon = icon;
            m_oDataAccess = DataAccess;
		}
		#endregion
        /// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit Dispose, not from the finalizer
			// path.
			if (disposing)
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormVendorSearch));
            this.btnClear = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.butSearch = new System.Windows.Forms.Button();
            this.textContactName = new System.Windows.Forms.TextBox();
            this.textName = new System.Windows.Forms.TextBox();
            this.textVendorNumber = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.butOpen = new System.Windows.Forms.Button();
            this.listSearch = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.ttWildcardInfo = new System.Windows.Forms.ToolTip(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnClear
            // 
            resources.ApplyResources(this.btnClear, "btnClear");
            this.btnClear.Name = "btnClear";
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // butSearch
            // 
            resources.ApplyResources(this.butSearch, "butSearch");
            this.butSearch.Name = "butSearch";
            this.butSearch.Click += new System.EventHandler(this.butSearch_Click);
            // 
            // textContactName
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textContactName, 2);
            resources.ApplyResources(this.textContactName, "textContactName");
            this.textContactName.Name = "textContactName";
            this.ttWildcardInfo.SetToolTip(this.textContactName, resources.GetString("textContactName.ToolTip"));
            // 
            // textName
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textName, 2);
            resources.ApplyResources(this.textName, "textName");
            this.textName.Name = "textName";
            this.ttWildcardInfo.SetToolTip(this.textName, resources.GetString("textName.ToolTip"));
            // 
            // textVendorNumber
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textVendorNumber, 2);
            resources.ApplyResources(this.textVendorNumber, "textVendorNumber");
            this.textVendorNumber.Name = "textVendorNumber";
            this.ttWildcardInfo.SetToolTip(this.textVendorNumber, resources.GetString("textVendorNumber.ToolTip"));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // butOpen
            // 
            resources.ApplyResources(this.butOpen, "butOpen");
            this.butOpen.Name = "butOpen";
            this.butOpen.Click += new System.EventHandler(this.butOpen_Click);
            // 
            // listSearch
            // 
            this.listSearch.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader2});
            this.tableLayoutPanel1.SetColumnSpan(this.listSearch, 4);
            resources.ApplyResources(this.listSearch, "listSearch");
            this.listSearch.FullRowSelect = true;
            this.listSearch.Name = "listSearch";
            this.listSearch.UseCompatibleStateImageBehavior = false;
            this.listSearch.View = System.Windows.Forms.View.Details;
            this.listSearch.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listSearch_ColumnClick);
            this.listSearch.DoubleClick += new System.EventHandler(this.listSearch_DoubleClick);
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // columnHeader5
            // 
            resources.ApplyResources(this.columnHeader5, "columnHeader5");
            // 
            // columnHeader6
            // 
            resources.ApplyResources(this.columnHeader6, "columnHeader6");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.btnCancel, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.butSearch, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.butOpen, 3, 4);
            this.tableLayoutPanel1.Controls.Add(this.listSearch, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.label1, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.textContactName, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.label2, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.textName, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.textVendorNumber, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.label3, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.btnClear, 3, 1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // ttWildcardInfo
            // 
            this.ttWildcardInfo.AutoPopDelay = 10000;
            this.ttWildcardInfo.InitialDelay = 500;
            this.ttWildcardInfo.ReshowDelay = 100;
            this.ttWildcardInfo.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ttWildcardInfo.ToolTipTitle = "Wildcards";
            // 
            // FormVendorSearch
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.tableLayoutPanel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormVendorSearch";
            this.ShowInTaskbar = false;
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
		}
		#endregion
		#region Event Handlers

		/// <summary>
		/// Double-clicking a row has the same result as the Open button.
		/// </summary>
		private void listSearch_DoubleClick(object sender, System.EventArgs e)
		{	
            OpenSelectedItems();
        }
        
        private void listSearch_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			// Look the type up by column index before the sort state changes.
			Type oType = m_oTypes[e.Column];

			// Clicking a new column always starts ascending. Clicking the same column again flips
			// the order.
			if (e.Column != m_iColumn)
			{// different column so sort accending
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
			// Assigning a new sorter makes the list re-sort straight away with the chosen column,
			// order and type.
			this.listSearch.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, oType);
		}

		private void butSearch_Click(object sender, System.EventArgs e)
		{
            DoSearch();
		}

        /// <summary>
        /// Reloads the list from the current field text. It does not reset m_iColumn or
        /// m_eSortOrder. After a search, clicking the last sorted column flips its old direction
        /// rather than starting ascending.
        /// </summary>
        private void DoSearch()
        {
            // BeginUpdate and EndUpdate wrap the reload so the list redraws once instead of once
            // per added row.
            this.listSearch.BeginUpdate();

            // The sorter is removed before the reload so added rows keep the order the search
            // returned. Clicking a header sorts them again.
            this.listSearch.ListViewItemSorter = null;
            this.listSearch.Items.Clear();

            VendorSearchData oVSearchData = new VendorSearchData();
            oVSearchData.VendorNumber = textVendorNumber.Text;
            oVSearchData.Name = this.textName.Text;
            oVSearchData.ContactName = this.textContactName.Text;
            
            // All three fields are sent as typed, including empty ones.
            List<VendorSearchView> alViews = m_oDataAccess.SearchVendor(oVSearchData);
            // Each view becomes one row. The text is the vendor number, then Name, ContactName,
            // City, State and VendorTermCode as subitems, giving six cells that match the six
            // columns and the six m_oTypes entries.
            foreach (VendorSearchView oView in alViews)
            {

                ListViewItem oLVI = new ListViewItem();
                // Every field but Name is read through Length, so those fields must not be null.
                // An empty field gives an empty cell in either branch.
                if (oView.VendorNumber.Length != 0)
                {
                    oLVI.Text = oView.VendorNumber;
                }
                else
                {
                    oLVI.Text = "";
                }

                // Name is added as it is, with no empty check.
                oLVI.SubItems.Add(oView.Name);

                if(oView.ContactName.Length != 0)
                {
                    oLVI.SubItems.Add(oView.ContactName);
                }
                else 
                {
                    oLVI.SubItems.Add("");
                }

                if(oView.City.Length != 0)
                {
                    oLVI.SubItems.Add(oView.City);
                }
                else 
                {
                    oLVI.SubItems.Add(string.Empty);
                }

                if(oView.State.Length != 0)
                {
                    oLVI.SubItems.Add(oView.State);
                }
                else 
                {
                    oLVI.SubItems.Add(string.Empty);
                }

                if(oView.VendorTermCode.Length != 0)
                {
                    oLVI.SubItems.Add(oView.VendorTermCode);
                }
                else 
                {
                    oLVI.SubItems.Add("");
                }

                // OpenSelectedItems reads the vendor ID from this Tag, so every row must carry its
                // view.
                oLVI.Tag = oView;
                this.listSearch.Items.Add(oLVI);
            }
            this.listSearch.EndUpdate();
        }

        /// <summary>
        /// The form's CancelButton is this button, so Esc also reaches this handler, and the
        /// designer already gives the button a Cancel result.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

        /// <summary>
        /// Clearing runs no search. The next Search uses the now-empty fields.
        /// </summary>
        private void btnClear_Click(object sender, System.EventArgs e)
		{
			// The sorter and sort state stay as they are. Only the rows and search fields are
			// cleared.
			this.listSearch.BeginUpdate();
			this.listSearch.Items.Clear();
			this.listSearch.EndUpdate();
			this.textVendorNumber.Text = string.Empty;
            this.textName.Text = string.Empty;
            this.textContactName.Text = string.Empty;
        }

        private void butOpen_Click(object sender, System.EventArgs e)
        {
            OpenSelectedItems();
        }
        #endregion

        /// <summary>
        /// Shared by the Open button and row double-click, so both close the dialog the same way.
        /// </summary>
        private void OpenSelectedItems()
        {
            //need at least one selected
            if (this.listSearch.SelectedItems.Count <= 0)
            {
                // The dialog stays open and the earlier result is kept.
                ZALDETIABox.Show("Please select item(s) to continue.", "");
            }
            else
            {
                // Only the rows selected now are returned. An earlier result is cleared first.
                m_alSelectedIemIDs.Clear();
                // SelectedItems lists rows by their index in the list, so after a sort the IDs
                // follow the displayed order. For example, selecting the third and then the first
                // displayed row gives the first row's ID, then the third's.
                for (int i = 0; i < this.listSearch.SelectedItems.Count; i++)
                {
                    ListViewItem oLVI = this.listSearch.SelectedItems[i];
                    // Rows are only added by DoSearch, which always sets Tag to a
                    // VendorSearchView, so this cast holds for every row.
                    VendorSearchView oView = (VendorSearchView)oLVI.Tag;
                    m_alSelectedIemIDs.Add(oView.ID);
                }
                // Setting DialogResult closes the modal dialog. Callers read SelectedItemIDs only
                // after OK.
                this.DialogResult = DialogResult.OK;
            }
        }
	}
}
