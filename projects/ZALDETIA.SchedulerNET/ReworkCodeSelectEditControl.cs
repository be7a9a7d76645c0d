using System;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A User Control with the Rework Code Group tree and the Code List Grid. 
    /// Set Mode to Edit to allow users to edit groups and the reasons within them.
    /// Set Mode to Select to allow users to select a reason for Rework. 
    /// This control does not create it's display data. The individual forms that 
    /// use it must create their DataAccess and SchedulerData objects and call Initialize
    /// with the proper paramters. 
    /// </summary>
    public partial class ReworkCodeSelectEditControl : UserControl
    {
        private BaseDataAccess m_oDataAccess;
        private DataSet m_dsCodes = new DataSet();
        private DataTable m_dtCodes;
        private DataTable m_dtCodeGroupJoin;
        private DataTable m_dtCodeGroups;
        private DataRow m_SelectedCode;
        private ReworkCodeEditMode m_mode = ReworkCodeEditMode.Select;

/*******************OVERLOADS AND EVENT HANDLERS***********************/
        /// <summary>
        /// Creates a new User Control and sets its mode to Select. 
        /// </summary>
        public ReworkCodeSelectEditControl()
        {
            InitializeComponent();
        }   // end of constructor

        /// <summary>
        /// Gets the selected rework code from the grid. May return null.
        /// </summary>
        public ReworkCode SelectedCode
        {
            get
            {
                ReworkCode oRawCode = null;
                if (m_SelectedCode != null)
                {
                     oRawCode = new ReworkCode();
                     oRawCode.ID = (int)m_SelectedCode["ReworkID"];
                     oRawCode.Name = (string)m_SelectedCode["Name"];
                     oRawCode.Description = (string)m_SelectedCode["Description"];
                }
                return oRawCode;   
            }           
        }   // end of SelectedCode

        /// <summary>
        /// Gets or sets the mode. When in Edit mode the user is allowed to edit 
        /// the Rework reasons and groups. When in Select mode, the user can only view
        /// the information, but may select a single reason to be returned as the Selected Value. 
        /// In Select mode, if no rework codes have been defined, any defined groups will be 
        /// hidden, and the user will see a message saying that no rework codes exist. If no 
        /// groups exist, but rework codes do exist, only the Reasons tab is shown. 
        /// </summary>
        public ReworkCodeEditMode Mode
        {
            get
            {
                return m_mode;
            }
            set
            {
                m_mode = value;
                tsGroupTreeTools.Visible = (m_mode == ReworkCodeEditMode.Edit);
                dgvCodes.AllowUserToAddRows = (m_mode == ReworkCodeEditMode.Edit);
                dgvCodes.AllowUserToDeleteRows = (m_mode == ReworkCodeEditMode.Edit);
                dgvGroups.AllowUserToAddRows = (m_mode == ReworkCodeEditMode.Edit);
                dgvGroups.AllowUserToDeleteRows = (m_mode == ReworkCodeEditMode.Edit);
                // Select mode makes both grids read-only. Edit mode allows adding and deleting
                // rows.
                dgvGroups.ReadOnly = (m_mode == ReworkCodeEditMode.Select);
                dgvCodes.ReadOnly = (m_mode == ReworkCodeEditMode.Select);                
            }
        }   // end of Mode

        /// <summary>
        /// Called after the form is created and the mode is set. This loads all 
        /// the existing data. 
        /// </summary>
        /// <param name="oDataAccess">The data access object to use in any operations later. </param>
        public void Initialize(BaseDataAccess oDataAccess, ReworkCodeEditMode Mode)
        {
            this.m_oDataAccess = oDataAccess;
            this.Mode = Mode;
            // Needs oDataAccess to be non-null, because it is read here before any data is loaded.
            this.dgvGroups.AlternatingRowsDefaultCellStyle.BackColor = oDataAccess.SchedulerConfiguration.AlternateRowColor;
            this.dgvCodes.AlternatingRowsDefaultCellStyle.BackColor = oDataAccess.SchedulerConfiguration.AlternateRowColor; 
            LoadData();
            LoadExistingCodes();
            // The tree is built only when codes exist. In Edit mode with no codes, the Groups tab
            // shows lblNoCodes instead.
            if (m_dtCodes.Rows.Count > 0)
            {
                // No matter what mode we're in, display the tree and the grids.
                this.scGroupContainer.Enabled = true;
                this.scGroupContainer.Visible = true;
                this.lblNoCodes.Visible = false;
                LoadGroups();
            }
            else
            {
                // No reasons exist yet. 
                if (Mode == ReworkCodeEditMode.Edit)
                {
                    // Edit mode, display a message.
                    this.scGroupContainer.Enabled = false;
                    this.scGroupContainer.Visible = false;
                    this.lblNoCodes.Visible = true;
                }
                else if (Mode == ReworkCodeEditMode.Select)
                {
                    // In select mode, but we have no reasons to choose. Remove the second
                    // tab and just display the information. 
                    this.tcContainer.TabPages.Remove(this.tpGroups);
                }
            }            
        }   // end of Initialize

        /// <summary>
        /// Call into this method to commit any changes the user has made in the grid. 
        /// This does not return a value, and will throw an exception if an error occurs. 
        /// This method will save all modified codes, code groups and 
        /// group relations into the database for future use. This method will 
        /// remove any empty Code entries as well. 
        /// </summary>
        public void CommitChanges()
        {
            // KEEP the order of operations. Codes are parents to CodeJoin, Groups are 
            // parents to Codes and CodeJoin. For now we will not delete any reason codes
            // or code groups here, only edits and additions will be saved here. 
            foreach (DataGridViewRow dgrWalker in new System.Collections.ArrayList(this.dgvCodes.Rows))
            {
                // Walk all the code rows and delete any that have no name. 
                // This will leave the database with Code entries that belong to 
                // no group. That's ok. 
                if (dgrWalker.Cells["Name"] != null)
                {
                    string strName = "";
                    if (dgrWalker.Cells["Name"].Value != null)
                    {
                        strName = dgrWalker.Cells["Name"].Value.ToString();
                    }
                    // The grid's new-row placeholder cannot be removed, so it is skipped. A null
                    // cell value counts as an empty name.
                    if (strName.Trim().Length == 0 && !dgrWalker.IsNewRow)
                    {                        
                        // Delete any rows that have no Name. 
                        ((DataRowView)dgrWalker.DataBoundItem).Delete();
                    }
                }
            }
            // Rows flagged by the duplicate check in CellValidating are dropped, not saved.
            // Stepping i back re-checks the row that shifted into slot i. For example, if rows 2
            // and 3 are both flagged, removing 2 moves 3 into slot 2.
            for (int i = 0; i < this.dgvGroups.Rows.Count; i++)
            {
                // Walk all the rows and delete any row that has error text and isn't a new row. 
                if (this.dgvGroups.Rows[i].ErrorText != "" && !this.dgvGroups.Rows[i].IsNewRow)
                {
                    ((DataRowView)this.dgvGroups.Rows[i].DataBoundItem).Delete();
                    i--;
                }
            }
            // The Contains check lets CommitChanges run again after the column is already gone.
            if (m_dtCodes.Columns.Contains("DisplayValue"))
            {
                m_dtCodes.Columns.Remove("DisplayValue");
            }

            // The codes call gets the whole DataSet, while the other two calls get single tables.
            this.m_oDataAccess.SaveReworkCodes(this.m_dtCodes.DataSet);
            this.m_oDataAccess.SaveReworkCodeGroups(this.m_dtCodeGroups);
            this.m_oDataAccess.SaveReworkCodesToGroups(this.m_dtCodeGroupJoin);  
        }   // end of CommitChanges()

/*******************PRIVATE METHODS***********************/
        /// <summary>
        /// Loads the data into this control from the database. This method will create
        /// relationships, and primary keys in the controls DataSet, then fill in the DataTables. 
        /// If the mode is Edit, the method will create additional relations and tables to 
        /// support drag drop operations in the tree. 
        /// </summary>
        private void LoadData()
        {
            // Copy() detaches each table from the data-access DataSet, since a DataTable can
            // belong to only one DataSet and these are added to m_dsCodes below.
            DataTable dtCodes = this.m_oDataAccess.LoadAllReworkCodes().Tables["ReworkCodes"].Copy();
            DataTable dtGroups = this.m_oDataAccess.LoadReworkCodeGroups().Tables["ReworkCodeGroups"].Copy();
            
            // Adjust the Primary Key auto increment columns on our new version. Negative
            // values used for the PKs in our DataTables so that we don't conflict with real 
            // database values. 
            dtCodes.Columns["ReworkID"].AutoIncrementStep = -1;
            // New rows get keys -1, -2, -3 and so on, which cannot collide with the positive keys
            // already loaded. For example, the first new group gets -1 and the second gets -2.
            dtCodes.Columns["ReworkID"].AutoIncrementSeed = -1;
            dtGroups.Columns["ReworkCodeGroupID"].AutoIncrementStep = -1;
            dtGroups.Columns["ReworkCodeGroupID"].AutoIncrementSeed = -1;

            // Add 
            this.m_dsCodes.Tables.Add(dtCodes);
            // Computed column shown in the group combo. A code with Name "R1" and Description
            // "Scratch" reads "R1: Scratch". CommitChanges removes it before saving.
            this.m_dsCodes.Tables["ReworkCodes"].Columns.Add(new DataColumn("DisplayValue", typeof(String), "(Name + ': ' + Description)"));
            m_dtCodes = m_dsCodes.Tables["ReworkCodes"];
            
            this.m_dsCodes.Tables.Add(dtGroups);
            this.m_dtCodeGroups = this.m_dsCodes.Tables["ReworkCodeGroups"]; 
            // Self-relation from group ID to ParentGroupID. Cascade delete removes a group's
            // descendants from the DataSet. Cascade update moves the children along if a group's
            // key changes.
            ForeignKeyConstraint oGroupRelation = this.m_dsCodes.Relations.Add(
                this.m_dsCodes.Tables["ReworkCodeGroups"].Columns["ReworkCodeGroupID"],
                this.m_dsCodes.Tables["ReworkCodeGroups"].Columns["ParentGroupID"]).ChildKeyConstraint;
            oGroupRelation.DeleteRule = Rule.Cascade;
            oGroupRelation.UpdateRule = Rule.Cascade;
            // This reads m_mode, so Mode must be set before LoadData runs. Initialize does that in
            // this order.
            if (m_mode == ReworkCodeEditMode.Edit)
            {
                // Only work with the join table if we need to edit it. This still has some issues
                // with deleting records where nullable keys in the join table may be an issue. 
                dtGroups = this.m_oDataAccess.LoadReworkCodeGroupJoin().Tables["ReworkCodeGroupJoin"].Copy();
                this.m_dsCodes.Tables.Add(dtGroups);
                this.m_dtCodeGroupJoin = this.m_dsCodes.Tables["ReworkCodeGroupJoin"];
                ForeignKeyConstraint oCodesRelation = this.m_dsCodes.Relations.Add(
                    this.m_dsCodes.Tables["ReworkCodes"].Columns["ReworkID"],
                    this.m_dsCodes.Tables["ReworkCodeGroupJoin"].Columns["ReworkCodeID"]).ChildKeyConstraint;
                oCodesRelation.DeleteRule = Rule.Cascade;
                oCodesRelation.UpdateRule = Rule.Cascade;
                ForeignKeyConstraint oJoinToGroupsRelation = this.m_dsCodes.Relations.Add(
                    this.m_dsCodes.Tables["ReworkCodeGroups"].Columns["ReworkCodeGroupID"],
                    this.m_dsCodes.Tables["ReworkCodeGroupJoin"].Columns["ReworkCodeGroupID"]).ChildKeyConstraint;
                oJoinToGroupsRelation.DeleteRule = Rule.Cascade;
                oJoinToGroupsRelation.UpdateRule = Rule.Cascade;
            }
            else
            {
                // Load all three tables as one giant flattened down table. 
                // No work required here, just load the table. 
                m_dtCodeGroupJoin = this.m_oDataAccess.LoadReworkCodeGroupsAndCodes().Tables["ReworkCodeGroupsAndCodes"];
            }
        }   // end of LoadData()

        /// <summary>
        /// Loads the existing code list grid. 
        /// </summary>
        private void LoadExistingCodes()
        {
            if (this.m_dtCodes != null)
            {   
                this.dgvCodes.DataSource = this.m_dtCodes;
                this.dgvCodes.Columns["ReworkID"].Visible = false;
                this.dgvCodes.Columns["DisplayValue"].Visible = false;                
                this.dgvCodes.Columns["Description"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                if (m_dtCodeGroups != null && m_dtCodeGroupJoin != null)
                {
                    this.dgvGroups.DataSource = this.m_dtCodeGroupJoin;
                    if (Mode == ReworkCodeEditMode.Edit)
                    {
                        // Replace the Rework Code ID with a combo box. 
                        dgvGroups.Columns.Remove("ReworkCodeID");
                        DataGridViewColumn Col = new DataGridViewComboBoxColumn();
                        DataGridViewComboBoxColumn ComboCol = (DataGridViewComboBoxColumn)Col;
                        ComboCol.DataPropertyName = "ReworkCodeID";
                        ComboCol.HeaderText = "Rework Code Description";
                        // The combo shares the codes table, so codes added on the Codes tab appear
                        // in the list. Each entry shows the DisplayValue expression and stores the
                        // ReworkID.
                        ComboCol.DataSource = dgvCodes.DataSource;
                        ComboCol.DisplayMember = @"DisplayValue";
                        ComboCol.ValueMember = @"ReworkID";
                        ComboCol.Name = @"ReworkID";
                        ComboCol.MinimumWidth = 150;                       
                        dgvGroups.Columns.Add(Col);
                    }
                    else if (Mode == ReworkCodeEditMode.Select)
                    {
                        dgvGroups.Columns["ReworkID"].Visible = false;
                    }
                    dgvGroups.Columns["ReworkID"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                }
            }
        }   // end of LoadExistingCodes()

        /// <summary>
        /// Walks all the root nodes of the tree and gets them into place. 
        /// </summary>
        private void LoadGroups()
        {
            bool bHasGroups;
            tvGroups.BeginUpdate();
            tvGroups.Nodes.Clear();
            // Roots are groups with a null ParentGroupID. Each node's key and Tag hold the group
            // ID as a string. Nodes.Find, GetChildNodes and the delete and rename handlers all
            // depend on that.
            DataRow[] drGroups = this.m_dtCodeGroups.Select("ParentGroupID IS NULL");
            foreach (DataRow drGroup in drGroups)
            {
                TreeNode trnRoot = tvGroups.Nodes.Add(drGroup["ReworkCodeGroupID"].ToString(), drGroup["GroupName"].ToString());
                trnRoot.Tag = drGroup["ReworkCodeGroupID"].ToString();
                GetChildNodes(trnRoot);
            }
            if (tvGroups.Nodes.Count > 0)
            {
                // Selecting the first node fires BeforeSelect and AfterSelect. Those apply the
                // highlight and filter the group grid to this group.
                tvGroups.SelectedNode = tvGroups.Nodes[0];
            }
            tvGroups.ExpandAll();
            tvGroups.EndUpdate();
            bHasGroups = (tvGroups.Nodes.Count > 0);
            // Hiding the grid raises VisibleChanged, which shows label1 in its place.
            this.dgvGroups.Visible = bHasGroups;
            this.tsbDeleteGroup.Enabled = bHasGroups;
            this.tsbRename.Enabled = bHasGroups;
            if (this.Mode == ReworkCodeEditMode.Select && !bHasGroups)
            {
                // In Select mode an empty tree means there is nothing to browse, so the tab is
                // removed.
                this.tcContainer.TabPages.Remove(this.tpGroups);
            }
        } // end of LoadGroups()

        /// <summary>
        /// Adds the child nodes and all their children to the tree. Called recursively.
        /// </summary>
        /// <param name="Current">The node that will be displayed. </param>
        private void GetChildNodes(TreeNode Current)
        {
            int iCurrentID;
            if (Current.Tag.GetType() == typeof(String)
                && int.TryParse(Current.Tag.ToString(), out iCurrentID))
            {
                // Recursion ends only if ParentGroupID has no cycles. The drop checks in
                // tvGroups_DragDrop keep edits from creating one. Groups whose chain never reaches
                // a null parent are not shown.
                DataRow[] drChildren = this.m_dtCodeGroups.Select("ParentGroupID = " + iCurrentID.ToString());
                foreach (DataRow drChild in drChildren)
                {
                    TreeNode oChild = Current.Nodes.Add(drChild["ReworkCodeGroupID"].ToString(), drChild["GroupName"].ToString());
                    oChild.Tag = drChild["ReworkCodeGroupID"].ToString();
                    GetChildNodes(oChild);
                }
            }
        }   // end of GetChildNodes()

        /// <summary>
        /// Walks until it finds a node that matches the requested added node. 
        /// </summary>
        /// <param name="target">The node that will have the node added into it's tree.</param>
        /// <param name="match">This node is checked against the target and all of its child nodes.</param>
        /// <returns>True if is it is found in the tree.</returns>
        private bool HasNodeInTree(TreeNode target, TreeNode match)
        {
            // Returns true when match is any descendant of target, at any depth.
            if (target.Nodes.Contains(match))
            {
                return true;
            }
            else
            {
                foreach (TreeNode trnRoot in target.Nodes)
                {
                    if (trnRoot.Nodes.Contains(match))
                    {
                        return true;
                    }
                    else if (HasNodeInTree(trnRoot, match))
                    {
                        return true;
                    }
                }
            }
            return false;
        }   // end of HasNodeInTree()

        private void dgGroups_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            if (this.dgvGroups.Tag != null)
            {
                // A new join row takes the group selected in the tree; AfterSelect stores that
                // group's ID in dgvGroups.Tag. If no group has been selected yet, the group ID
                // stays empty. The code starts as DBNull so the user must pick one.
                e.Row.Cells["ReworkCodeGroupID"].Value = (int)dgvGroups.Tag;
            }
            e.Row.Cells["ReworkID"].Value = System.DBNull.Value;
        }

        /// <summary>
        /// m_SelectedCode is set from whichever grid changed selection last. A row with no code
        /// leaves the previous choice in place.
        /// </summary>
        private void dgGroups_SelectionChanged(object sender, EventArgs e)
        {
            if (this.dgvGroups.SelectedRows.Count > 0)
            {
                if (this.dgvGroups.Columns.Contains("ReworkID"))
                {
                    if (this.dgvGroups.SelectedRows[0].Cells["ReworkID"].Value != null)
                    {
                        String sValue = this.dgvGroups.SelectedRows[0].Cells["ReworkID"].Value.ToString(); 
                        if (sValue != "")
                        {
                            DataRow[] drCodes = this.m_dtCodes.Select("ReworkID = " + sValue);
                            if (drCodes.Length > 0)
                            {
                                m_SelectedCode = drCodes[0];
                            }
                        }
                    }
                }
            }
        }   // end of dgGroups_SelectionChanged()

        private void tsbNewGroup_Click(object sender, EventArgs e)
        {
            using (DRAVOLORBox oBox = new DRAVOLORBox("Please enter a name for the new group.", "New Group", String.Empty))
            {                                
                oBox.StartPosition = FormStartPosition.CenterParent;
                if (oBox.ShowDialog(this) == DialogResult.OK)
                {
                    String sNewName = "New Group";
                    if (oBox.InputText != String.Empty)
                    {
                        sNewName = oBox.InputText;
                    }
                    // Values are in column order: ID, GroupName, ParentGroupID. A null ID lets the
                    // auto-increment assign the next negative key, and the null parent makes the
                    // group a root. Upsert with no key match adds the row in the Added state.
                    object[] oValues = new object[3]{null, sNewName, DBNull.Value};
                    DataRow drGroup = this.m_dtCodeGroups.LoadDataRow(oValues, LoadOption.Upsert);

                    // Refresh the entire tree. Not really the best strategy, but it works. 
                    LoadGroups(); 
                    // LoadGroups discards the old nodes, so the new one is found again by its key,
                    // searching the whole tree.
                    TreeNode[] oNode = this.tvGroups.Nodes.Find(drGroup["ReworkCodeGroupID"].ToString(), true);
                    if (oNode.Length > 0)
                    {
                        this.tvGroups.SelectedNode = oNode[0];
                    }
                }
            }
        }   // end of NewGroup_Click

        private void tsbDeleteGroup_Click(object sender, EventArgs e)
        {
            int iID;
            if (int.TryParse(this.tvGroups.SelectedNode.Tag.ToString(), out iID))
            {
                // Rows.Find needs a primary key on the groups table, and the tag must parse as an
                // int.
                this.m_dtCodeGroups.Rows.Find(iID).Delete();
                // This step is required even if we delete all child nodes, because we didn't enforce
                // a relation. 
                DataRow[] drChildren = this.m_dtCodeGroups.Select("ParentGroupID = " + iID);
                foreach (DataRow drWalker in drChildren)
                {
                    drWalker.Delete();
                }
            }
            LoadGroups();
        }   // end of tsbDeleteGroup_Click()

        /// <summary>
        /// Flagged duplicate rows are removed before the filter switches to another group.
        /// </summary>
        private void tvGroups_BeforeSelect(object sender, TreeViewCancelEventArgs e)
        {
            for (int i = 0; i < this.dgvGroups.Rows.Count; i++)
            {
                // Walk all the rows and delete any row that has error text and isn't a new row. 
                if (this.dgvGroups.Rows[i].ErrorText != "" && !this.dgvGroups.Rows[i].IsNewRow)
                {
                    ((DataRowView)this.dgvGroups.Rows[i].DataBoundItem).Delete();
                    i--;
                }
            }
            if (this.tvGroups.SelectedNode != null)
            {
                // The highlight is painted by hand so the selected group stays marked when the
                // tree loses focus.
                this.tvGroups.SelectedNode.BackColor = this.tvGroups.BackColor;
                this.tvGroups.SelectedNode.ForeColor = this.tvGroups.ForeColor;
            }
            e.Node.BackColor = SystemColors.Highlight;
            e.Node.ForeColor = SystemColors.HighlightText;
        }   // end of tvGroups_BeforeSelect()

        private void tvGroups_AfterSelect(object sender, TreeViewEventArgs e)
        {
            int iID;
            // The designer starts the grid disabled; it is enabled once any group exists.
            this.dgvGroups.Enabled = this.tvGroups.Nodes.Count > 0;
            // Update the code group grid with only those codes that belong to 
            // the selected group. 
            if (e.Node.Tag != null && e.Node.Tag.GetType() == typeof(String)
                && int.TryParse(e.Node.Tag.ToString(), out iID))
            {
                this.dgvGroups.Tag = iID;
                if (this.m_dtCodeGroupJoin != null)
                {
                    // The grid is bound to the table, so it shows the table's DefaultView and this
                    // filter applies to it.
                    this.m_dtCodeGroupJoin.DefaultView.RowFilter = "ReworkCodeGroupID = " + iID;
                    this.dgvGroups.Columns["ReworkCodeGroupID"].Visible = false;
                    if (this.m_mode == ReworkCodeEditMode.Select)
                    {
                        this.dgvGroups.Columns["ReworkID"].Visible = false;
                    }
                }                
            }
        }   // end of tvGroups_AfterSelect()

        private void tvGroups_ItemDrag(object sender, ItemDragEventArgs e)
        {
            if (this.m_mode == ReworkCodeEditMode.Edit)
            {
                // Drag is only started in Edit mode; DragEnter also refuses drops in Select mode.
                DoDragDrop(e.Item, DragDropEffects.Move);
            }
        }   // end of tvGroup_ItemDrag

        private void tvGroups_DragEnter(object sender, DragEventArgs e)
        {
            if (this.m_mode == ReworkCodeEditMode.Edit
                && e.Data.GetDataPresent(typeof(TreeNode)))
            {
                e.Effect = DragDropEffects.Move;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }   // end of tvGroups_DragEnter

        private void tvGroups_DragDrop(object sender, DragEventArgs e)
        {
            // Convert the mouse coordinates to the form's client coordinates.
            Point tvPoint = this.tvGroups.PointToClient(new Point(e.X, e.Y));
            TreeNode target = this.tvGroups.GetNodeAt(tvPoint);
            TreeNode dragging = (TreeNode)e.Data.GetData(typeof(TreeNode));
            // Dropping a node on itself or on its current parent changes nothing.
            if (target != dragging && target != dragging.Parent)
            {
                // The MSDN article didn't have the check for if the node was 
                // already a parent of the target. Having that may have been a bug.
                // We have added a third check if the target is within the node 
                // being dragged, in which case we ignore the drop. 
                if (!HasNodeInTree(dragging, target))
                {
                    // A TreeNode can sit in only one collection, so it must be removed before it
                    // is added elsewhere.
                    dragging.Remove();
                    DataRow drDrag = m_dtCodeGroups.Rows.Find(dragging.Tag);
                    if (target != null)
                    {
                        target.Nodes.Add(dragging);
                        // The row's parent is kept equal to the tree. A drop on empty space, where
                        // target is null, makes the group a root.
                        drDrag["ParentGroupID"] = target.Tag;
                    }
                    else
                    {
                        tvGroups.Nodes.Add(dragging);
                        drDrag["ParentGroupID"] = System.DBNull.Value;
                    }
                }
            }
            // The dragged node is selected even when the drop was refused.
            tvGroups.SelectedNode = dragging; 
        }   // end of tvGroups_DragDrop

        private void tsbRename_Click(object sender, EventArgs e)
        {
            if (this.tvGroups.SelectedNode != null)
            {
                TreeNode trnSelected = this.tvGroups.SelectedNode;
                String sOldName = m_dtCodeGroups.Rows.Find(trnSelected.Tag)["GroupName"].ToString(); 
                using (DRAVOLORBox oBox = new DRAVOLORBox(
                    "Please enter a new name for the group.", "Rename Group", sOldName))
                {
                    oBox.StartPosition = FormStartPosition.CenterParent;
                    if (oBox.ShowDialog(this) == DialogResult.OK)
                    {
                        // An empty entry keeps the old name. tsbNewGroup_Click falls back to "New
                        // Group" the same way.
                        String sNewName = sOldName;
                        if (oBox.InputText != String.Empty)
                        {
                            sNewName = oBox.InputText;
                        }
                        this.m_dtCodeGroups.Rows.Find(trnSelected.Tag)["GroupName"] = sNewName;

                        // Refresh the entire tree. Not really the best strategy, but it works. 
                        LoadGroups();
                        // The tree was rebuilt, so the renamed node is found again by its
                        // unchanged key.
                        TreeNode[] oNode = this.tvGroups.Nodes.Find(trnSelected.Tag.ToString(), true);
                        if (oNode.Length > 0)
                        {
                            this.tvGroups.SelectedNode = oNode[0];
                        }
                    }
                }
            }
        }   // end of tsbRename_Click

        private void dgvCodes_SelectionChanged(object sender, EventArgs e)
        {
            // Track the selected code. 
            if (this.dgvCodes.SelectedRows.Count > 0)
            {
                if (this.dgvCodes.SelectedRows[0].Cells["ReworkID"].Value != null)
                {
                    String sValue = this.dgvCodes.SelectedRows[0].Cells["ReworkID"].Value.ToString(); 
                    if (sValue != "")
                    {
                        DataRow[] drCodes = this.m_dtCodes.Select("ReworkID = " + sValue);
                        if (drCodes.Length > 0)
                        {
                            m_SelectedCode = drCodes[0];
                        }
                    }
                }
            }
        }   // end of dgvCodes_SelectionChanged

        private void dgvGroups_VisibleChanged(object sender, EventArgs e)
        {
            // Hide the label if the grid is visible. This would mean that at least one code needed
            // to be added and a group exists. 
            label1.Visible = !this.dgvGroups.Visible;
        }   // end of dgvGroups_VisibleChanged

        private void dgvGroups_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Only the code column is checked, and only while it is being edited. Rows are
            // compared by displayed text. The grid holds only the rows passing the current group
            // filter, so the rule applies per group. The value is not rejected: the row is
            // flagged, and flagged rows are removed later.
            if (dgvGroups.IsCurrentCellInEditMode && dgvGroups.Columns[e.ColumnIndex].Name == "ReworkID")
            {
                foreach (DataGridViewRow dgvRow in dgvGroups.Rows)
                {
                    if (dgvRow.Index != e.RowIndex
                        && dgvRow.Cells[e.ColumnIndex].FormattedValue.ToString() == e.FormattedValue.ToString())
                    {
                        dgvGroups.Rows[e.RowIndex].ErrorText = "You may add a rework code to each group only once.";
                        dgvGroups.EndEdit();
                    }
                }
            }
        }   // end of dgvGroups_CellValidating

        private void tcContainer_Selecting(object sender, TabControlCancelEventArgs e)
        {
            // Require at least one code to be added before allowing navigate to the group tab. 
            if (e.TabPage == tpGroups && this.Mode == ReworkCodeEditMode.Edit
                && this.dgvCodes.Rows.Count <= 1)
            {
                this.scGroupContainer.Enabled = false;
                this.scGroupContainer.Visible = false;
                this.lblNoCodes.Visible = true;
            }
        }   // end of tcContainer_Selecting

        private void dgvGroups_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Header clicks report an index of -1, so they fail these bounds checks.
            if (e.ColumnIndex >= 0 && e.ColumnIndex < this.dgvGroups.ColumnCount
                && e.RowIndex >= 0 && e.RowIndex < this.dgvGroups.RowCount
                && this.dgvGroups.Columns[e.ColumnIndex] is DataGridViewComboBoxColumn)
            {
                // Go directly into edit mode for the combos. 
                DataGridViewComboBoxCell myCell =
                    (DataGridViewComboBoxCell)this.dgvGroups[e.ColumnIndex, e.RowIndex];
                this.dgvGroups.CurrentCell = myCell;
                // Entering edit mode and then dropping the list down opens the combo with a single
                // click.
                this.dgvGroups.BeginEdit(true);
                ((DataGridViewComboBoxEditingControl)this.dgvGroups.EditingControl).DroppedDown = true;
            }
        }
        
/*******************AUTO GENERATED CODE***********************/
        /// <summary>
        /// Value indicates if this control will allow or disallow editing of values. 
        /// </summary>
        public enum ReworkCodeEditMode
        {
            /// <summary>
            /// Allow the user to edit reworks and groups. 
            /// </summary>
            Edit,
            /// <summary>
            /// Allow the user to select a reason code.
            /// </summary>
            Select
        }

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tcContainer = new System.Windows.Forms.TabControl();
            this.tpReasons = new System.Windows.Forms.TabPage();
            this.dgvCodes = new System.Windows.Forms.DataGridView();
            this.tpGroups = new System.Windows.Forms.TabPage();
            this.scGroupContainer = new System.Windows.Forms.SplitContainer();
            this.tvGroups = new System.Windows.Forms.TreeView();
            this.tsGroupTreeTools = new System.Windows.Forms.ToolStrip();
            this.tsbNewGroup = new System.Windows.Forms.ToolStripButton();
            this.tsbDeleteGroup = new System.Windows.Forms.ToolStripButton();
            this.tsbRename = new System.Windows.Forms.ToolStripButton();
            this.label1 = new System.Windows.Forms.Label();
            this.dgvGroups = new System.Windows.Forms.DataGridView();
            this.lblNoCodes = new System.Windows.Forms.Label();
            this.tcContainer.SuspendLayout();
            this.tpReasons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCodes)).BeginInit();
            this.tpGroups.SuspendLayout();
            this.scGroupContainer.Panel1.SuspendLayout();
            this.scGroupContainer.Panel2.SuspendLayout();
            this.scGroupContainer.SuspendLayout();
            this.tsGroupTreeTools.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvGroups)).BeginInit();
            this.SuspendLayout();
            // 
            // tcContainer
            // 
            this.tcContainer.Controls.Add(this.tpReasons);
            this.tcContainer.Controls.Add(this.tpGroups);
            this.tcContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tcContainer.Location = new System.Drawing.Point(0, 0);
            this.tcContainer.Name = "tcContainer";
            this.tcContainer.SelectedIndex = 0;
            this.tcContainer.Size = new System.Drawing.Size(550, 350);
            this.tcContainer.TabIndex = 0;
            this.tcContainer.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tcContainer_Selecting);
            // 
            // tpReasons
            // 
            this.tpReasons.Controls.Add(this.dgvCodes);
            this.tpReasons.Location = new System.Drawing.Point(4, 22);
            this.tpReasons.Name = "tpReasons";
            this.tpReasons.Padding = new System.Windows.Forms.Padding(3);
            this.tpReasons.Size = new System.Drawing.Size(542, 324);
            this.tpReasons.TabIndex = 0;
            this.tpReasons.Text = "Codes";
            this.tpReasons.UseVisualStyleBackColor = true;
            // 
            // dgvCodes
            // 
            this.dgvCodes.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvCodes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCodes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvCodes.Location = new System.Drawing.Point(3, 3);
            this.dgvCodes.MultiSelect = false;
            this.dgvCodes.Name = "dgvCodes";
            this.dgvCodes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvCodes.Size = new System.Drawing.Size(536, 318);
            this.dgvCodes.TabIndex = 0;
            this.dgvCodes.SelectionChanged += new System.EventHandler(this.dgvCodes_SelectionChanged);
            // 
            // tpGroups
            // 
            this.tpGroups.Controls.Add(this.scGroupContainer);
            this.tpGroups.Controls.Add(this.lblNoCodes);
            this.tpGroups.Location = new System.Drawing.Point(4, 22);
            this.tpGroups.Name = "tpGroups";
            this.tpGroups.Padding = new System.Windows.Forms.Padding(3);
            this.tpGroups.Size = new System.Drawing.Size(542, 324);
            this.tpGroups.TabIndex = 1;
            this.tpGroups.Text = "Groups";
            this.tpGroups.UseVisualStyleBackColor = true;
            // 
            // scGroupContainer
            // 
            this.scGroupContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scGroupContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.scGroupContainer.Location = new System.Drawing.Point(3, 3);
            this.scGroupContainer.Name = "scGroupContainer";
            // 
            // scGroupContainer.Panel1
            // 
            this.scGroupContainer.Panel1.Controls.Add(this.tvGroups);
            this.scGroupContainer.Panel1.Controls.Add(this.tsGroupTreeTools);
            this.scGroupContainer.Panel1MinSize = 250;
            // 
            // scGroupContainer.Panel2
            // 
            this.scGroupContainer.Panel2.Controls.Add(this.label1);
            this.scGroupContainer.Panel2.Controls.Add(this.dgvGroups);
            this.scGroupContainer.Size = new System.Drawing.Size(536, 318);
            this.scGroupContainer.SplitterDistance = 250;
            this.scGroupContainer.TabIndex = 0;
            // 
            // tvGroups
            // 
            this.tvGroups.AllowDrop = true;
            this.tvGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvGroups.FullRowSelect = true;
            this.tvGroups.Location = new System.Drawing.Point(0, 25);
            this.tvGroups.Name = "tvGroups";
            this.tvGroups.Size = new System.Drawing.Size(250, 293);
            this.tvGroups.TabIndex = 0;
            this.tvGroups.DragDrop += new System.Windows.Forms.DragEventHandler(this.tvGroups_DragDrop);
            this.tvGroups.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvGroups_AfterSelect);
            this.tvGroups.DragEnter += new System.Windows.Forms.DragEventHandler(this.tvGroups_DragEnter);
            this.tvGroups.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.tvGroups_BeforeSelect);
            this.tvGroups.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.tvGroups_ItemDrag);
            // 
            // tsGroupTreeTools
            // 
            this.tsGroupTreeTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsGroupTreeTools.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbNewGroup,
            this.tsbDeleteGroup,
            this.tsbRename});
            this.tsGroupTreeTools.Location = new System.Drawing.Point(0, 0);
            this.tsGroupTreeTools.Name = "tsGroupTreeTools";
            this.tsGroupTreeTools.Size = new System.Drawing.Size(250, 25);
            this.tsGroupTreeTools.TabIndex = 0;
            // 
            // tsbNewGroup
            // 
            this.tsbNewGroup.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
            this.tsbNewGroup.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbNewGroup.Name = "tsbNewGroup";
            this.tsbNewGroup.Size = new System.Drawing.Size(51, 22);
            this.tsbNewGroup.Text = "New";
            this.tsbNewGroup.Click += new System.EventHandler(this.tsbNewGroup_Click);
            // 
            // tsbDeleteGroup
            // 
            this.tsbDeleteGroup.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbDeleteGroup.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbDeleteGroup.Name = "tsbDeleteGroup";
            this.tsbDeleteGroup.Size = new System.Drawing.Size(60, 22);
            this.tsbDeleteGroup.Text = "Delete";
            this.tsbDeleteGroup.Click += new System.EventHandler(this.tsbDeleteGroup_Click);
            // 
            // tsbRename
            // 
            this.tsbRename.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPEdit;
            this.tsbRename.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRename.Name = "tsbRename";
            this.tsbRename.Size = new System.Drawing.Size(70, 22);
            this.tsbRename.Text = "Rename";
            this.tsbRename.Click += new System.EventHandler(this.tsbRename_Click);
            // 
            // label1
            // 
            this.label1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(81, 143);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(129, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "No Rework Code Groups.";
            // 
            // dgvGroups
            // 
            this.dgvGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvGroups.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvGroups.Enabled = false;
            this.dgvGroups.Location = new System.Drawing.Point(0, 0);
            this.dgvGroups.MultiSelect = false;
            this.dgvGroups.Name = "dgvGroups";
            this.dgvGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvGroups.Size = new System.Drawing.Size(282, 318);
            this.dgvGroups.TabIndex = 0;
            this.dgvGroups.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvGroups_CellValidating);
            this.dgvGroups.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvGroups_CellClick);
            this.dgvGroups.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dgGroups_DefaultValuesNeeded);
            this.dgvGroups.SelectionChanged += new System.EventHandler(this.dgGroups_SelectionChanged);
            this.dgvGroups.VisibleChanged += new System.EventHandler(this.dgvGroups_VisibleChanged);
            // 
            // lblNoCodes
            // 
            this.lblNoCodes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblNoCodes.Location = new System.Drawing.Point(3, 3);
            this.lblNoCodes.Name = "lblNoCodes";
            this.lblNoCodes.Size = new System.Drawing.Size(536, 318);
            this.lblNoCodes.TabIndex = 1;
            this.lblNoCodes.Text = "Please create and save rework codes before defining code groups.";
            this.lblNoCodes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblNoCodes.Visible = false;
            // 
            // ReworkCodeSelectEditControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tcContainer);
            this.DoubleBuffered = true;
            this.Name = "ReworkCodeSelectEditControl";
            this.Size = new System.Drawing.Size(550, 350);
            this.tcContainer.ResumeLayout(false);
            this.tpReasons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCodes)).EndInit();
            this.tpGroups.ResumeLayout(false);
            this.scGroupContainer.Panel1.ResumeLayout(false);
            this.scGroupContainer.Panel1.PerformLayout();
            this.scGroupContainer.Panel2.ResumeLayout(false);
            this.scGroupContainer.Panel2.PerformLayout();
            this.scGroupContainer.ResumeLayout(false);
            this.tsGroupTreeTools.ResumeLayout(false);
            this.tsGroupTreeTools.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvGroups)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private TabControl tcContainer;
        private TabPage tpReasons;
        private DataGridView dgvCodes;
        private TabPage tpGroups;
        private SplitContainer scGroupContainer;
        private TreeView tvGroups;
        private DataGridView dgvGroups;
        private ToolStrip tsGroupTreeTools;
        private ToolStripButton tsbNewGroup;
        private ToolStripButton tsbDeleteGroup;
        private ToolStripButton tsbRename;
        private Label label1;
        private Label lblNoCodes;
    }
}
