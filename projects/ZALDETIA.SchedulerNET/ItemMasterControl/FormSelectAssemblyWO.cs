/*
 * A dialog for searching assemblies or work orders and picking some to place into a container. The
 * caller constructs it, then calls SetupAssemblyView or SetupWorkorderView, which sets myStatus
 * and the captions. btnSearch_Click uses myStatus to choose PopulateAssembly or PopulateWorkorder,
 * and both fill myAssmWO. The virtual list view reads myAssmWO one row at a time through
 * lstAssmWO_QueryItem. On Add, myAssmWO is replaced with ItemContainer objects built from the
 * selected rows, and the form hides with DialogResult.OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using ZALDETIA.Controls.VirtualListView;
using TormeVex.Scheduling;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    public class FormSelectAssemblyWO : Form
    {
        /// <summary>
        /// Holds AssemblySequence or WorkOrder objects (chosen by myStatus) after a search, and
        /// ItemContainer objects after Add, so casts elsewhere depend on which stage has run.
        /// </summary>
        public List<object> myAssmWO = new List<object>();
        
        //help provider
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = @"CalnoVio/Container_Management/Select_Assembly_Form.htm";
        
        private int ContainerID;
        private BaseDataAccess m_oDataAccess 
        { get; set; }
        public ItemTypeInventoryTransfer myStatus;
        /// <summary>
        /// Passed to GetWorkorder/GetAssembly only when the search box is empty; text searches
        /// ignore it.
        /// </summary>
        private string myIDs;
        /// <summary>
        /// Text for the single placeholder row that QueryItem shows when myAssmWO is empty.
        /// </summary>
        private string _notFoundDesc = string.Empty;
        /// <summary>
        /// Set by the Setup*View methods and passed to the list queries; together with
        /// flagFromContainer it decides whether an empty result is checked against the container.
        /// </summary>
        private bool flagContainer=false;
        /// <summary>
        /// Only the second constructor sets this; when true, searches pass ContainerID, otherwise
        /// 0.
        /// </summary>
        private bool flagFromContainer = false;

        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private Button btnAdd;
        private Button btnCancel;
        private VirtualListView lstAssmWO;
        private TextBox txtSearch;
        private Button btnSearch;
        private Label lblSeqWO;
        private Label lblCount;
        private ColumnHeader columnHeader3;
        private System.ComponentModel.Container components = null;

        public FormSelectAssemblyWO(int pContainerID, BaseDataAccess DataAccess,string pIDs)
        {
            InitializeComponent();

            // Wires the help button and F1 to the topic inside the compiled help file.
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);       
     
            ContainerID = pContainerID;
            m_oDataAccess = DataAccess;
            myIDs = pIDs;

            txtSearch.Text = "";
            txtSearch.Select();
        }

        /// <summary>
        /// Same setup as the first constructor, plus flagFromContainer, which narrows text searches
        /// to this container.
        /// </summary>
        public FormSelectAssemblyWO(int pContainerID, BaseDataAccess DataAccess, string pIDs,bool pflagFromContainer)
        {
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            ContainerID = pContainerID;
            m_oDataAccess = DataAccess;
            flagFromContainer = pflagFromContainer;
            myIDs = pIDs;

            txtSearch.Text = "";
            txtSearch.Select();
        }

        /// <summary>
        /// Changing myStatus also changes how QueryItem and Add cast rows, so a view must not be
        /// switched while myAssmWO still holds the other type.
        /// </summary>
        public void SetupAssemblyView(bool pflagContainer)
        {
            this.Text = "Select Assembly";
            this.lblSeqWO.Text = "Sequence #";
            this.columnHeader1.Text = "Sequence #";
            this.columnHeader2.Text = "Name";
            myStatus = ItemTypeInventoryTransfer.Assembly;
            flagContainer = pflagContainer;
        }
        public void SetupWorkorderView(bool pflagContainer)
        {
            this.Text = "Select Workorder";
            this.lblSeqWO.Text = "Workorder #";
            this.columnHeader1.Text = "Workorder #";
            this.columnHeader2.Text = "Description";
            myStatus = ItemTypeInventoryTransfer.WorkOrder;
            flagContainer = pflagContainer;
        }

        #region Populate
        public void PopulateWorkorder()
        {

            // An empty box lists items through myIDs and ContainerID; any text runs
            // SearchAssemblyWO instead.
            if (this.txtSearch.Text.Trim() == "")
            {
                myAssmWO = m_oDataAccess.GetWorkorder(this.myIDs,this.ContainerID,false,this.flagContainer,false).Cast<object>().ToList();
            }
            else
            {
                myAssmWO = m_oDataAccess.SearchAssemblyWO(this.txtSearch.Text.Trim(), flagFromContainer ? ContainerID :0, ItemTypeInventoryTransfer.WorkOrder,flagFromContainer);
            }
            // Sorts on two numbers inside WorkOrderNumber: the part before the first space, then
            // the part between that space and "of". For "12 3 of 5", the keys are 12, then
            // Substring(3, 5-3) = "3 ", which Convert.ToInt32 reads as 3. Every number therefore
            // needs a space followed by "of".
            myAssmWO = myAssmWO.Cast<WorkOrder>().OrderBy(x => Convert.ToInt32(x.WorkOrderNumber.Substring(0, x.WorkOrderNumber.IndexOf(" ")))).ThenBy(x => Convert.ToInt32(x.WorkOrderNumber.Substring(x.WorkOrderNumber.IndexOf(" ") + 1, x.WorkOrderNumber.IndexOf("of") - (x.WorkOrderNumber.IndexOf(" ") + 1)))).ToList().Cast<object>().ToList();
            
            if (myAssmWO.Count > 0)
            {
                this.lstAssmWO.SetItemCount(myAssmWO.Count);
                this.columnHeader1.Width = 100;
                this.btnAdd.Enabled = true;
            }
            else
            {
                // One row is kept so QueryItem can draw the _notFoundDesc message in place of
                // results.
                this.lstAssmWO.SetItemCount(1);
                // If the search did not come from a container but the listing is
                // container-filtered, a plain message is enough. Otherwise every work order in the
                // container is loaded to tell "already in container" apart from "not found".
                if(!flagFromContainer && flagContainer)
                    _notFoundDesc = "Not found";
                else
                {
                    myAssmWO = m_oDataAccess.GetWorkorder(string.Empty, ContainerID, false, true, false).Cast<object>().ToList();
                    myAssmWO = myAssmWO.Cast<WorkOrder>().OrderBy(x => Convert.ToInt32(x.WorkOrderNumber.Substring(0, x.WorkOrderNumber.IndexOf(" ")))).ThenBy(x => Convert.ToInt32(x.WorkOrderNumber.Substring(x.WorkOrderNumber.IndexOf(" ") + 1, x.WorkOrderNumber.IndexOf("of") - (x.WorkOrderNumber.IndexOf(" ") + 1)))).ToList().Cast<object>().ToList();
                    bool flag = false;
                    for (int i = 0; i < myAssmWO.Count; i++)
                    {
                        // Exact match, ignoring case, against text that btnSearch_Click has
                        // already trimmed.
                        if (((WorkOrder)myAssmWO[i]).WorkOrderNumber.ToLower() == txtSearch.Text.ToLower())
                        {
                            flag = true;
                            break;
                        }
                    }
                    // Emptied again so that QueryItem's Count > 0 test fails and the placeholder
                    // row appears.
                    myAssmWO.Clear();
                    if (flag)
                        _notFoundDesc = "WO #" + txtSearch.Text + " already exist in the container";
                    else
                        _notFoundDesc = "Not found";
 
                }
                this.btnAdd.Enabled = false;
            }
        }
        
        /// <summary>
        /// Mirrors PopulateWorkorder but keeps the order returned by the data access and matches on
        /// SequenceNumber text.
        /// </summary>
        public void PopulateAssembly()
        {

            if (this.txtSearch.Text.Trim() == "")
                myAssmWO = m_oDataAccess.GetAssembly(this.myIDs, this.ContainerID,false,this.flagContainer,false).Cast<object>().ToList();
            else
                myAssmWO = m_oDataAccess.SearchAssemblyWO(this.txtSearch.Text.Trim(), flagFromContainer ? ContainerID : 0, ItemTypeInventoryTransfer.Assembly,flagFromContainer);

            if (myAssmWO.Count > 0)
            {
                this.btnAdd.Enabled = true;
                this.columnHeader1.Width = 100;
                this.lstAssmWO.SetItemCount(myAssmWO.Count);
            }
            else
            {
                this.lstAssmWO.SetItemCount(1);
                this.btnAdd.Enabled = false;
                if(!flagFromContainer && flagContainer)
                    _notFoundDesc = "Not found";
                else
                {
                    // Loads all assemblies in the container to check whether the searched sequence
                    // number is already there.
                    myAssmWO = m_oDataAccess.GetAssembly(string.Empty, ContainerID, false, true, false).Cast<object>().ToList();
                    bool flag = false;
                    for (int i = 0; i < myAssmWO.Count; i++)
                    {
                        if (((AssemblySequence)myAssmWO[i]).SequenceNumber.ToString().ToLower() == txtSearch.Text.ToLower())
                        {
                            flag = true;
                            break;
                        }
                    }
                    myAssmWO.Clear();
                    if (flag)
                        _notFoundDesc = "Sequence #" + txtSearch.Text + " already exist in the container";
                    else
                        _notFoundDesc = "Not found";
                }
            }
        }
        #endregion
        
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region InitializeComponent
        /// <summary>
        /// Add starts disabled until a search returns rows. AcceptButton makes Enter run a search,
        /// and Cancel closes with DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnAdd = new Button();
            this.btnCancel = new Button();
            this.lblSeqWO = new Label();
            this.txtSearch = new TextBox();
            this.btnSearch = new Button();
            this.lblCount = new Label();
            this.lstAssmWO = new VirtualListView();
            this.columnHeader1 = new ColumnHeader();
            this.columnHeader2 = new ColumnHeader();
            this.columnHeader3 = new ColumnHeader();
            this.SuspendLayout();
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnAdd.Enabled = false;
            this.btnAdd.Location = new Point(358, 529);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new Size(75, 23);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(438, 529);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            // 
            // lblSeqWO
            // 
            this.lblSeqWO.Location = new Point(8, 19);
            this.lblSeqWO.Name = "lblSeqWO";
            this.lblSeqWO.Size = new Size(100, 20);
            this.lblSeqWO.TabIndex = 3;
            this.lblSeqWO.Text = "Sequence # / WO #";
            // 
            // txtSearch
            // 
            this.txtSearch.Location = new Point(115, 16);
            this.txtSearch.Name = "txtSearch";
            this.txtSearch.Size = new Size(184, 20);
            this.txtSearch.TabIndex = 4;
            // 
            // btnSearch
            // 
            this.btnSearch.Location = new Point(314, 14);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new Size(75, 22);
            this.btnSearch.TabIndex = 5;
            this.btnSearch.Text = "Search";
            this.btnSearch.Click += new EventHandler(this.btnSearch_Click);
            // 
            // lblCount
            // 
            this.lblCount.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblCount.AutoSize = true;
            this.lblCount.Location = new Point(12, 529);
            this.lblCount.Name = "lblCount";
            this.lblCount.Size = new Size(35, 13);
            this.lblCount.TabIndex = 6;
            this.lblCount.Text = "label1";
            this.lblCount.Visible = false;
            // 
            // lstAssmWO
            // 
            this.lstAssmWO.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.lstAssmWO.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3});
            this.lstAssmWO.FullRowSelect = true;
            this.lstAssmWO.HideSelection = false;
            this.lstAssmWO.Location = new Point(11, 45);
            this.lstAssmWO.MappingNames = null;
            this.lstAssmWO.Name = "lstAssmWO";
            this.lstAssmWO.Size = new Size(499, 476);
            this.lstAssmWO.TabIndex = 0;
            this.lstAssmWO.UseCompatibleStateImageBehavior = false;
            this.lstAssmWO.View = System.Windows.Forms.View.Details;
            this.lstAssmWO.QueryItem += new VirtualListView.QueryItemHandler(this.lstAssmWO_QueryItem);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Sequence # / Workorder #";
            this.columnHeader1.Width = 143;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Description / Name";
            this.columnHeader2.Width = 249;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Current Container";
            this.columnHeader3.Width = 100;
            // 
            // FormSelectAssemblyWO
            // 
            this.AcceptButton = this.btnSearch;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(522, 560);
            this.Controls.Add(this.lblCount);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.txtSearch);
            this.Controls.Add(this.lblSeqWO);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.lstAssmWO);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(420, 200);
            this.Name = "FormSelectAssemblyWO";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Form Select Assembly / Workorder";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        #region btnAdd
        /// <summary>
        /// Selected indices point straight into myAssmWO, so the list must still match the rows
        /// shown; with no selection nothing happens.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            //Add New
            if (this.lstAssmWO.SelectedIndices.Count > 0)
            {   
                List<object> selectedAssmWO = new List<object>();
                ListView.SelectedIndexCollection sdex = this.lstAssmWO.SelectedIndices;
                for (int i = 0; i < sdex.Count; i++)
                {
                    ItemContainer item = new ItemContainer();
                    item.ContainerID = ContainerID; 
                    if (myStatus == ItemTypeInventoryTransfer.Assembly)
                    {
                        AssemblySequence tmpAssmWO = (AssemblySequence)myAssmWO[sdex[i]];
                        item.ItemID = Convert.ToInt32(tmpAssmWO.AssemblySequenceID);
                        // Combines the sequence and the name, e.g. sequence 7 with "Frame" gives
                        // "7 - Frame".
                        item.Code = tmpAssmWO.SequenceNumber + " - " + tmpAssmWO.AssemblyName;
                        item.ItemType = ItemTypeInventoryTransfer.Assembly;
                        item.Description = tmpAssmWO.AssemblyName;
                       
                    }
                    else
                    {
                        WorkOrder tmpAssmWO = (WorkOrder)myAssmWO[sdex[i]];
                        item.ItemID = Convert.ToInt32(tmpAssmWO.WorkOrderID);
                        item.Code = tmpAssmWO.WorkOrderNumber;
                        item.ItemType = ItemTypeInventoryTransfer.WorkOrder;
                        item.Description = tmpAssmWO.Description;

                    }
                    //set default quantity to 1
                    item.QtyOnHand = 1;
                    selectedAssmWO.Add(item);
                   
                }
                // From here on myAssmWO holds ItemContainer objects, no longer search results.
                myAssmWO = selectedAssmWO;
                this.DialogResult = DialogResult.OK;
                this.lstAssmWO.Visible = false;
                // The form is hidden, not disposed, so myAssmWO stays readable on the instance.
                this.Hide();
            }
        }
        #endregion

        #region SearchClick Event
        /// <summary>
        /// The search button is disabled while the query runs and enabled again afterwards.
        /// </summary>
        private void btnSearch_Click(object sender, EventArgs e)
        {
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            this.btnSearch.Enabled = false;
            // Trimming the box here means the Populate methods compare and report the trimmed
            // text.
            this.txtSearch.Text = this.txtSearch.Text.Trim();

            if (myStatus == ItemTypeInventoryTransfer.Assembly)
                PopulateAssembly();

            if (myStatus == ItemTypeInventoryTransfer.WorkOrder)
                PopulateWorkorder();

            this.Cursor = System.Windows.Forms.Cursors.Arrow;
            // Shows myAssmWO.Count, so a not-found search reports 0 even though one placeholder
            // row is drawn.
            this.lblCount.Text = string.Format("{0} item(s) found.", myAssmWO.Count);
            this.lblCount.Visible = true;
            this.btnSearch.Enabled = true;
        }
        #endregion

        #region ListView.QueryItem
        /// <summary>
        /// The virtual list asks for each row as it is displayed. Columns are number, name or
        /// description, and current container (ExtraData1 for assemblies, ContainerCode for work
        /// orders).
        /// </summary>
        private void lstAssmWO_QueryItem(int row, out ListViewItem item)
        {
            item = new ListViewItem();
            // Pairs with SetItemCount(1) on empty results: row 0 then shows _notFoundDesc in place
            // of an item.
            if (myAssmWO.Count > 0)
            {
                if (this.myStatus == ItemTypeInventoryTransfer.Assembly)
                {
                    AssemblySequence tmpAssmWO = (AssemblySequence)myAssmWO[row];
                    item.Text = tmpAssmWO.SequenceNumber.ToString();
                    item.SubItems.Add(tmpAssmWO.AssemblyName);
                    item.SubItems.Add(tmpAssmWO.ExtraData1);
                    
                }
                else
                {
                    WorkOrder tmpWO = (WorkOrder)myAssmWO[row];
                    item.Text = tmpWO.WorkOrderNumber.ToString();
                    item.SubItems.Add(tmpWO.Description);
                    item.SubItems.Add(tmpWO.ContainerCode);
                }
            }
            else
                item.Text = _notFoundDesc;
        }
        #endregion
    }
}
