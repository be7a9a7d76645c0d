/*
 * Shows a checkable list of windowset IDs and names read from the database of the brand chosen in
 * the combo box, and starts a processing dialog for the windowsets the user picks. The Load event
 * calls Initialize, which fills the brand combo and then runs LoadData: that builds a data access
 * object from the selected brand's connection string and refills the list. bLoading stays true
 * while the combo is filled so its change handler does not load the data a second time. Run
 * gathers the checked rows, or all rows, gets an output path and shows FormQAMatrixProcess modally
 * with the brand ID, user, cache and tools config.
 */
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using ZALDETIA.GeneralUI.FormQAMatrix;
using ZALDETIA.Help;
using ZALDETIA.Logging;
using WeltaRia.Properties;
using ZALDETIA.User;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRia
{
    public class FormQAMatrix : System.Windows.Forms.Form
    {
        #region Help
        private HelpProvider hpHelpProvider;
        /// <summary>
        /// With HelpNavigator.Topic set in the constructor, the help button opens this topic inside
        /// the help file.
        /// </summary>
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/The_Tools_Menu/PK_Testing.htm";
        #endregion

        #region Properties

        /// <summary>
        /// Replaced on every LoadData call. LoadWSIDs reads from it, so InitDataAccess must run
        /// first.
        /// </summary>
        private IUnitTestDataAccess oDA;
        private PKDataCache m_oPKDataCache;
        /// <summary>
        /// While true, the brand and checkbox change handlers do nothing. This stops selection
        /// changes made during filling from reloading the list.
        /// </summary>
        private bool bLoading;
        private int m_iDefaultBrandID;
        private ConfiguratorStruct m_oPKInfo;
        private clsUser m_oUser;
        private PKToolsConfig m_oToolsConfig;

        /// <summary>
        /// Starts at -1, meaning no column is sorted yet. The first header click therefore always
        /// sorts ascending.
        /// </summary>
        private int m_iSortColumn;
        /// <summary>
        /// True if all brands can be included
        /// </summary>
        private bool m_bAllBrandsAllowed = false;
        #endregion

        #region Controls
        private System.ComponentModel.IContainer components = null;
        private Panel panel1;
        private Button butRun;
        private Panel panel2;
        private Panel panel3;
        private Panel panel4;
        private Panel panel5;
        private ListView listWSID;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private Label lblUnitCount;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private RadioButton radioRemote;
        private RadioButton radioLocal;
        private RadioButton radioButtonVSA;
        private RadioButton radioButtonVBNET;
        private Label labelPKCacheStatus;
        private ComboBox cboBrands;
        private Label lblBrand;
        private Label lblPKCache;
        private ToolStripContainer tscContainerWindowsets;
        private ToolStrip tsWindowsets;
        private ToolStripButton tsbtnSelectAll;
        private ToolStripButton tsbtnSelectNone;
        private ToolStripLabel tslblSelect;
        #endregion

        #region Construction

        /// <summary>
        /// Constructor for form
        /// </summary>
        /// <param name="oPKDataCache">Data cache to use for load testing.  Can be null.</param>
        public FormQAMatrix(PKDataCache oPKDataCache, clsUser oUser, ConfiguratorStruct pkInfo, int DefaultBrandID, PKToolsConfig toolsConfig, bool AllBrandsAllowed)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // Wired here because the designer code does not subscribe to ColumnClick.
            listWSID.ColumnClick += listWSID_ColumnClick;

            m_iSortColumn = -1;
            bLoading = true;
            m_iDefaultBrandID = DefaultBrandID;
            m_oPKInfo = pkInfo;
            m_oToolsConfig = toolsConfig;
            m_oUser = oUser;
            m_oPKDataCache = oPKDataCache;
            m_bAllBrandsAllowed = AllBrandsAllowed;
            UpdatePKCacheStatus();
            bLoading = false;
        }

        /// <summary>
        /// Public, and also called from the Load event. Calling it again refills the brands and
        /// reloads the list once for whatever brand ends up selected.
        /// </summary>
        public void Initialize()
        {
            bLoading = true;
            LoadBrands();
            LoadData(GetSelectedBrand());
            bLoading = false;
        }

        private void UpdatePKCacheStatus()
        {
            if (m_oPKDataCache != null)
            {
                labelPKCacheStatus.Text = "Loaded";
            }
            else
            {
                labelPKCacheStatus.Text = "Not Loaded";
            }
        }
        #endregion

        private void FormQAMatrix_Load(object sender, EventArgs e)
        {
            Initialize();
        }
        #region Data Loading and Initialization

        /// <summary>
        /// The finally block puts the normal cursor back even if connecting or reading the
        /// windowsets throws.
        /// </summary>
        private void LoadData(Brand oCurrentBrand)
        {
            try
            {
                Cursor = Cursors.WaitCursor;

                InitDataAccess(oCurrentBrand);
                LoadWSIDs();
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Load WSIDs from the current brand and selection state, and check the existing WSIDs.
        /// </summary>
        private void LoadWSIDs()
        {
            listWSID.BeginUpdate();

            //Clear our listview
            listWSID.Items.Clear();
            // The sorter is removed so rows appear in the order the data access returns them. An
            // active sorter would reorder them as they are added. m_iSortColumn is kept, but
            // because Sorting is None, the next click on that column sorts ascending.
            listWSID.Sorting = SortOrder.None;
            listWSID.ListViewItemSorter = null;

            clsNameValueList oWindowsets = oDA.GetWindowsetsInTreeOrder();

            // Value goes into column 0, which Run later parses as an integer WSID. Name goes into
            // column 1.
            foreach (clsNameValue nv in oWindowsets)
            {
                ListViewItem item = new ListViewItem();
                item.Text = nv.Value;
                item.SubItems.Add(nv.Name);
                listWSID.Items.Add(item);
            }

            listWSID.EndUpdate();
            lblUnitCount.Text = "Unit Count: " + listWSID.Items.Count.ToString();
        }

        /// <summary>
        /// Sorts our list view by columns.
        /// </summary>
        private void listWSID_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Determine if clicked column is already the column that is being sorted.
            SortOrder order;
            // Example: clicking column 1 sorts ascending, clicking it again sorts descending, and
            // then clicking column 0 sorts ascending again.
            if (e.Column == m_iSortColumn)
            {
                // Reverse the current sort direction for this column.
                order = listWSID.Sorting == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
            }
            else
            {
                // Set the column number that is to be sorted; default to ascending.
                order = SortOrder.Ascending;
            }

            // Set the sort column to the new sort column.
            m_iSortColumn = e.Column;

            // Set the sort order to the new sort order.
            listWSID.ListViewItemSorter = new WindowsetListViewItemComparer(e.Column, order);
            // The comparer already carries the direction. Sorting is set too so the next click on
            // the same column can read the current direction and flip it.
            listWSID.Sorting = order;

            // Call the sort method to manually sort.
            listWSID.Sort();
        }
        #endregion
        /// <summary>
        /// Initialize the UnitTestRemoteDataAccess.
        /// </summary>
        /// <param name="oCurrentBrand"></param>
        private void InitDataAccess(Brand oCurrentBrand)
        {
            string strSQL;
            // A null brand happens when the combo's selected item is not a Brand. In that case the
            // connection string from the tools config is used.
            if (oCurrentBrand == null)
            {
                strSQL = m_oToolsConfig.ParadigmPlusConnectionString;
            }
            else
            {
                strSQL = oCurrentBrand.SqlConnectionString;
            }

            oDA = new UnitTestRemoteDataAccess();
            oDA.Initialize(strSQL);
        }

        #region Brand Loading and Initialization

        private void LoadBrands()
        {
            // The helper fills cboBrands using the tools-config connection and database name,
            // preselecting the default brand ID and honouring the all-brands flag.
            UnitTestHelperRoutines.LoadBrandComboBox(cboBrands, m_oToolsConfig.ParadigmPlusConnectionString, m_iDefaultBrandID, m_oToolsConfig.ParadigmPlusDBName, m_oUser, m_bAllBrandsAllowed);
        }

        /// <summary>
        /// Returns the selected Brand ID from the cbo.  
        /// </summary>
        /// <returns>0 for all brands</returns>
        private int GetSelectedBrandID()
        {
            // Stays 0 when the selected item is not a Brand, which the caller treats as all
            // brands.
            int iBrandID = 0;
            if (cboBrands.SelectedItem is Brand)
            {
                iBrandID = ((Brand)cboBrands.SelectedItem).BrandID;
            }
            return iBrandID;
        }

        /// <summary>
        /// Returns the selected Brand from the cbo.  
        /// </summary>
        /// <returns>null for all brands</returns>
        private Brand GetSelectedBrand()
        {
            if (cboBrands.SelectedItem is Brand)
            {
                return (Brand)cboBrands.SelectedItem;
            }
            else
            {
                return null;
            }
        }
        #endregion

        private void butSelectAll_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in listWSID.Items)
            {
                item.Checked = true;
            }
        }

        private void butRun_Click(object sender, EventArgs e)
        {
            // An interactive run uses only the checked rows, leaves IDs out, prompts for the
            // output file and does not auto-complete.
            Run(false, false, null, false);
        }

        /// <summary>
        /// Public so a caller can drive a run without the user. includeAllWindowSets ignores the
        /// checkboxes, and a non-empty outputFilename skips the save dialog. int.Parse throws a
        /// FormatException if column 0 holds text that is not an integer.
        /// </summary>
        public void Run(bool includeAllWindowSets, bool includeIDs, string outputFilename, bool autoComplete)
        {
            List<WindowSetData> windowsets = new List<WindowSetData>();

            foreach (ListViewItem item in listWSID.Items)
            {
                if (includeAllWindowSets || item.Checked)
                {
                    WindowSetData set = new WindowSetData();
                    set.WSID = int.Parse(item.Text);
                    set.Name = item.SubItems[1].Text;
                    windowsets.Add(set);
                }
            }

            // If no rows are chosen, the method returns without prompting or showing anything.
            if (windowsets.Count > 0)
            {
                string strFile = string.IsNullOrEmpty(outputFilename) ? PromptForOutputFile() : outputFilename;
                // A null path means the user cancelled the save dialog, so nothing is processed.
                if (strFile != null)
                {
                    FormQAMatrixProcess oFormQAMatrixProcess = new FormQAMatrixProcess();
                    // The brand ID is read from the combo at the moment Run is called, so it is 0
                    // when no Brand is selected.
                    oFormQAMatrixProcess.Initialize(m_oPKInfo, GetSelectedBrandID(), windowsets, m_oUser, m_oPKDataCache, m_oToolsConfig, strFile, includeIDs, autoComplete);
                    oFormQAMatrixProcess.Icon = this.Icon;
                    oFormQAMatrixProcess.ShowDialog(this);
                    // A form shown with ShowDialog is not disposed when it closes, so it is
                    // disposed here once the dialog returns.
                    oFormQAMatrixProcess.Dispose();
                }
            }
        }

        /// <summary>
        /// Show file dialog to prompt the user where to save prior to processing.
        /// </summary>
        /// <returns></returns>
        private string PromptForOutputFile()
        {
            SaveFileDialog fDialog = new SaveFileDialog();
            fDialog.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*";
            fDialog.FilterIndex = 1; //start with csv
            // The user is asked to confirm before an existing file is overwritten.
            fDialog.OverwritePrompt = true;

            if (fDialog.ShowDialog() == DialogResult.OK)
            {
                return fDialog.FileName;
            }

            return null;
        }

        private void checkVisibleUnitsOnly_CheckedChanged(object sender, EventArgs e)
        {
            if (!bLoading)
            {
                LoadWSIDs();
            }
        }

        private void cboBrands_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!bLoading)
            {
                // Changing the brand rebuilds the data access for the new brand's connection and
                // refills the list. Any checkmarks are lost.
                LoadData(GetSelectedBrand());
            }
        }

        private void btSelectNone_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in listWSID.Items)
            {
                item.Checked = false;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormQAMatrix));
            this.tscContainerWindowsets = new System.Windows.Forms.ToolStripContainer();
            this.listWSID = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.tsWindowsets = new System.Windows.Forms.ToolStrip();
            this.tslblSelect = new System.Windows.Forms.ToolStripLabel();
            this.tsbtnSelectAll = new System.Windows.Forms.ToolStripButton();
            this.tsbtnSelectNone = new System.Windows.Forms.ToolStripButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRun = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.labelPKCacheStatus = new System.Windows.Forms.Label();
            this.lblPKCache = new System.Windows.Forms.Label();
            this.cboBrands = new System.Windows.Forms.ComboBox();
            this.lblBrand = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.radioButtonVSA = new System.Windows.Forms.RadioButton();
            this.radioButtonVBNET = new System.Windows.Forms.RadioButton();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.radioRemote = new System.Windows.Forms.RadioButton();
            this.radioLocal = new System.Windows.Forms.RadioButton();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.lblUnitCount = new System.Windows.Forms.Label();
            this.tscContainerWindowsets.ContentPanel.SuspendLayout();
            this.tscContainerWindowsets.TopToolStripPanel.SuspendLayout();
            this.tscContainerWindowsets.SuspendLayout();
            this.tsWindowsets.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel5.SuspendLayout();
            this.panel4.SuspendLayout();
            this.SuspendLayout();
            // 
            // tscContainerWindowsets
            // 
            this.tscContainerWindowsets.ContentPanel.Controls.Add(this.listWSID);
            resources.ApplyResources(this.tscContainerWindowsets.ContentPanel, "tscContainerWindowsets.ContentPanel");
            resources.ApplyResources(this.tscContainerWindowsets, "tscContainerWindowsets");
            this.tscContainerWindowsets.Name = "tscContainerWindowsets";
            this.tscContainerWindowsets.TopToolStripPanel.Controls.Add(this.tsWindowsets);
            // 
            // listWSID
            // 
            this.listWSID.CheckBoxes = true;
            this.listWSID.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            resources.ApplyResources(this.listWSID, "listWSID");
            this.listWSID.FullRowSelect = true;
            this.listWSID.HideSelection = false;
            this.listWSID.Name = "listWSID";
            this.listWSID.UseCompatibleStateImageBehavior = false;
            this.listWSID.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // tsWindowsets
            // 
            resources.ApplyResources(this.tsWindowsets, "tsWindowsets");
            this.tsWindowsets.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsWindowsets.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslblSelect,
            this.tsbtnSelectAll,
            this.tsbtnSelectNone});
            this.tsWindowsets.Name = "tsWindowsets";
            this.tsWindowsets.Stretch = true;
            // 
            // tslblSelect
            // 
            this.tslblSelect.Image = WeltaRia.Properties.Resources.XPSelect;
            this.tslblSelect.Name = "tslblSelect";
            resources.ApplyResources(this.tslblSelect, "tslblSelect");
            // 
            // tsbtnSelectAll
            // 
            this.tsbtnSelectAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnSelectAll, "tsbtnSelectAll");
            this.tsbtnSelectAll.Name = "tsbtnSelectAll";
            this.tsbtnSelectAll.Click += new System.EventHandler(this.butSelectAll_Click);
            // 
            // tsbtnSelectNone
            // 
            this.tsbtnSelectNone.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnSelectNone, "tsbtnSelectNone");
            this.tsbtnSelectNone.Name = "tsbtnSelectNone";
            this.tsbtnSelectNone.Click += new System.EventHandler(this.btSelectNone_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.butRun);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // butRun
            // 
            resources.ApplyResources(this.butRun, "butRun");
            this.butRun.Name = "butRun";
            this.butRun.Click += new System.EventHandler(this.butRun_Click);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.labelPKCacheStatus);
            this.panel2.Controls.Add(this.lblPKCache);
            this.panel2.Controls.Add(this.cboBrands);
            this.panel2.Controls.Add(this.lblBrand);
            this.panel2.Controls.Add(this.groupBox2);
            this.panel2.Controls.Add(this.groupBox1);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // labelPKCacheStatus
            // 
            resources.ApplyResources(this.labelPKCacheStatus, "labelPKCacheStatus");
            this.labelPKCacheStatus.Name = "labelPKCacheStatus";
            // 
            // lblPKCache
            // 
            resources.ApplyResources(this.lblPKCache, "lblPKCache");
            this.lblPKCache.Name = "lblPKCache";
            // 
            // cboBrands
            // 
            resources.ApplyResources(this.cboBrands, "cboBrands");
            this.cboBrands.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBrands.FormattingEnabled = true;
            this.cboBrands.Name = "cboBrands";
            this.cboBrands.SelectedIndexChanged += new System.EventHandler(this.cboBrands_SelectedIndexChanged);
            // 
            // lblBrand
            // 
            resources.ApplyResources(this.lblBrand, "lblBrand");
            this.lblBrand.Name = "lblBrand";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.radioButtonVSA);
            this.groupBox2.Controls.Add(this.radioButtonVBNET);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // radioButtonVSA
            // 
            resources.ApplyResources(this.radioButtonVSA, "radioButtonVSA");
            this.radioButtonVSA.Name = "radioButtonVSA";
            // 
            // radioButtonVBNET
            // 
            this.radioButtonVBNET.Checked = true;
            resources.ApplyResources(this.radioButtonVBNET, "radioButtonVBNET");
            this.radioButtonVBNET.Name = "radioButtonVBNET";
            this.radioButtonVBNET.TabStop = true;
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.radioRemote);
            this.groupBox1.Controls.Add(this.radioLocal);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // radioRemote
            // 
            this.radioRemote.Checked = true;
            resources.ApplyResources(this.radioRemote, "radioRemote");
            this.radioRemote.Name = "radioRemote";
            this.radioRemote.TabStop = true;
            // 
            // radioLocal
            // 
            resources.ApplyResources(this.radioLocal, "radioLocal");
            this.radioLocal.Name = "radioLocal";
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.panel5);
            this.panel3.Controls.Add(this.panel4);
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.tscContainerWindowsets);
            resources.ApplyResources(this.panel5, "panel5");
            this.panel5.Name = "panel5";
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.lblUnitCount);
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Name = "panel4";
            // 
            // lblUnitCount
            // 
            resources.ApplyResources(this.lblUnitCount, "lblUnitCount");
            this.lblUnitCount.Name = "lblUnitCount";
            // 
            // FormQAMatrix
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "FormQAMatrix";
            this.Load += new System.EventHandler(this.FormQAMatrix_Load);
            this.tscContainerWindowsets.ContentPanel.ResumeLayout(false);
            this.tscContainerWindowsets.TopToolStripPanel.ResumeLayout(false);
            this.tscContainerWindowsets.TopToolStripPanel.PerformLayout();
            this.tscContainerWindowsets.ResumeLayout(false);
            this.tscContainerWindowsets.PerformLayout();
            this.tsWindowsets.ResumeLayout(false);
            this.tsWindowsets.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Sorts column 0 numerically and every other column as strings, then reverses the result
        /// for descending order.
        /// </summary>
        private class WindowsetListViewItemComparer : IComparer
        {
            private int m_iColumn;
            private SortOrder m_eOrder;

            public WindowsetListViewItemComparer()
                : this(0, SortOrder.Ascending)
            { }

            public WindowsetListViewItemComparer(int column, SortOrder order)
            {
                m_iColumn = column;
                m_eOrder = order;
            }

            public int Compare(object x, object y)
            {
                int iResult;
                string strX = ((ListViewItem)x).SubItems[m_iColumn].Text;
                string strY = ((ListViewItem)y).SubItems[m_iColumn].Text;

                if (m_iColumn == 0)
                {
                    //just compare as int
                    int iX; if (!int.TryParse(strX, out iX)) iX = int.MinValue;
                    int iY; if (!int.TryParse(strY, out iY)) iY = int.MinValue;
                    // Example: "10" against "9" compares 10 with 9, giving 1, whereas a string
                    // comparison would put "10" first. Text that is not a number becomes
                    // int.MinValue, so it sorts before every number when ascending.
                    iResult = iX.CompareTo(iY);
                }
                else
                {
                    // string.CompareTo compares using the current culture.
                    iResult = strX.CompareTo(strY);
                }

                if (m_eOrder == SortOrder.Descending)
                {
                    //Invert it..
                    iResult *= -1;
                }

                // Returns a negative value, zero or a positive value, as the IComparer contract
                // used by ListView.Sort expects.
                return iResult;
            }
        }
    }
}
