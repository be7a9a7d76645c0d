/*
 * Shows back-order reasons in one grid and reason groups as a tree, and the selected tree node
 * filters a second grid that assigns reasons to groups. Initialize must run first. It stores the
 * data access object and sets the mode, then copies the loaded tables into a private DataSet with
 * cascade relations, binds both grids and builds the tree. In Select mode the grids are read-only,
 * and picking a row in either grid sets the reason that SelectedReason returns. In Edit mode,
 * group and assignment changes stay in the in-memory tables until CommitChanges passes them to the
 * data access object.
 */
namespace ZALDETIA.SchedulerNET {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;
    using System.ComponentModel;

    using TormeVex;
    using TormeVex.Scheduling;

    using ZALDETIA.SchedulerNET.Properties;

    /// <summary>
    /// Two tabs: Reasons, bound to the copied reasons table, and Groups, a group tree beside a grid
    /// of the join table filtered to the selected group.
    /// </summary>
    public class BackOrderReasonSelectEditControl : UserControl {
        /// <summary>
        /// Edit enables the group toolbar, dragging, and adding or deleting grid rows; Select makes
        /// both grids read-only.
        /// </summary>
        public enum BackOrderReasonEditMode { Edit, Select };
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Holds the copied tables so the relations and constraints added in LoadData apply only to
        /// this control's data.
        /// </summary>
        private DataSet m_dsReasons = new DataSet();
        private DataTable m_dtReasons;
        /// <summary>
        /// In Edit mode this is a copy tied to reasons and groups by cascade relations; in Select
        /// mode it is the table from LoadBackOrderReasonGroupsAndReasons and is not added to
        /// m_dsReasons.
        /// </summary>
        private DataTable m_dtReasonGroupJoin;
        private DataTable m_dtReasonGroups;
        /// <summary>
        /// Last reasons row matched from either grid; it keeps its old value when a later selection
        /// finds no match.
        /// </summary>
        private DataRow m_SelectedReason;
        private BackOrderReasonEditMode m_mode = BackOrderReasonEditMode.Select;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TabControl tcContainer;
        private System.Windows.Forms.TabPage tpReasons;
        private System.Windows.Forms.DataGridView dgvReasons;
        private System.Windows.Forms.TabPage tpGroups;
        private System.Windows.Forms.SplitContainer scGroupContainer;
        private System.Windows.Forms.TreeView tvGroups;
        private System.Windows.Forms.DataGridView dgvGroups;
        private System.Windows.Forms.ToolStrip tsGroupTreeTools;
        private System.Windows.Forms.ToolStripButton tsbNewGroup;
        private System.Windows.Forms.ToolStripButton tsbDeleteGroup;
        private System.Windows.Forms.ToolStripButton tsbRename;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblNoCodes;

        public BackOrderReasonSelectEditControl() {
            InitializeComponent();
        }

        /// <summary>
        /// Builds a new BackOrderReason from the stored row on every read, or returns null if no
        /// reason has been picked.
        /// </summary>
        public BackOrderReason SelectedReason {
            get {
                BackOrderReason selected = null;
                if (this.m_SelectedReason != null) {
                    selected = new BackOrderReason();
                    selected.BackOrderReasonID = (int)this.m_SelectedReason["BackOrderReasonID"];
                    selected.Reason = (string)this.m_SelectedReason["Reason"];
                }
                return selected;
            }
        }

        public BackOrderReasonEditMode Mode {
            get {
                return this.m_mode;
            }
            // One flag drives toolbar visibility, add/delete permission and read-only state for
            // both grids, so every mode change applies them together.
            set {
                this.m_mode = value;
                this.tsGroupTreeTools.Visible = (this.m_mode == BackOrderReasonEditMode.Edit);
                this.dgvReasons.AllowUserToAddRows = (this.m_mode == BackOrderReasonEditMode.Edit);
                this.dgvReasons.AllowUserToDeleteRows = (this.m_mode == BackOrderReasonEditMode.Edit);
                this.dgvGroups.AllowUserToAddRows = (this.m_mode == BackOrderReasonEditMode.Edit);
                this.dgvGroups.AllowUserToDeleteRows = (this.m_mode == BackOrderReasonEditMode.Edit);
                this.dgvGroups.ReadOnly = (this.m_mode == BackOrderReasonEditMode.Select);
                this.dgvReasons.ReadOnly = (this.m_mode == BackOrderReasonEditMode.Select);
            }
        }

        /// <summary>
        /// Mode is set before LoadData because LoadData branches on it, and LoadData must fill the
        /// tables before LoadExistingReasons binds them.
        /// </summary>
        public void Initialize(BaseDataAccess oDataAccess, BackOrderReasonEditMode Mode) {
            this.m_oDataAccess = oDataAccess;
            this.Mode = Mode;
            this.dgvGroups.AlternatingRowsDefaultCellStyle.BackColor = this.m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            this.dgvReasons.AlternatingRowsDefaultCellStyle.BackColor = this.m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            this.LoadData();
            this.LoadExistingReasons();
            // LoadGroups runs only when reasons exist. Otherwise Edit mode swaps the group panel
            // for lblNoCodes, and Select mode drops the Groups tab.
            if (this.m_dtReasons.Rows.Count > 0) {
                this.scGroupContainer.Enabled = true;
                this.scGroupContainer.Visible = true;
                this.lblNoCodes.Visible = false;
                this.LoadGroups();
            } else {
                if (this.Mode == BackOrderReasonEditMode.Edit) {
                    // This should only happen if they are in "edit" mode.
                    this.scGroupContainer.Enabled = false;
                    this.scGroupContainer.Visible = false;
                    this.lblNoCodes.Visible = true;
                } else {
                    if (this.Mode == BackOrderReasonEditMode.Select) {
                        // If there are no reasons to select, we don't want to display the groups they cant't select from.
                        this.tcContainer.TabPages.Remove(tpGroups);
                    }
                }
            }
        }

        /// <summary>
        /// The first pass loops over a copy of the rows because deleting a bound row removes it
        /// from dgvReasons.Rows mid-loop. Committed rows with a blank or whitespace reason are
        /// deleted; the placeholder new row is skipped.
        /// </summary>
        public void CommitChanges() {
            foreach (DataGridViewRow row in new System.Collections.ArrayList(this.dgvReasons.Rows)) {
                if (row.Cells["Reason"] != null) {
                    string reason = "";
                    if (row.Cells["Reason"].Value != null) {
                        reason = row.Cells["Reason"].Value.ToString();
                    }
                    // Just in case they don't enter one but add a blank row, don't save the blank.
                    if (reason.Trim().Length == 0 && row.IsNewRow == false) {
                        ((DataRowView)row.DataBoundItem).Delete();
                    }
                }
            }
            // Removes assignment rows that dgvGroups_CellValidating flagged as duplicates. The i--
            // keeps the row that shifts into index i from being skipped.
            for (int i = 0; i < this.dgvGroups.Rows.Count; i++) {
                if (this.dgvGroups.Rows[i].ErrorText != "" && this.dgvGroups.Rows[i].IsNewRow == false) {
                    ((DataRowView)this.dgvGroups.Rows[i].DataBoundItem).Delete();
                    i--;
                }
            }
            // m_dtReasons.DataSet is m_dsReasons, so the whole DataSet is passed for reasons,
            // while groups and joins go as single tables.
            this.m_oDataAccess.SaveBackOrderReasons(this.m_dtReasons.DataSet);
            this.m_oDataAccess.SaveBackOrderReasonGroups(this.m_dtReasonGroups);
            this.m_oDataAccess.SaveBackOrderReasonsToGroups(this.m_dtReasonGroupJoin);
        }

        private void LoadData() {
            // If you don't call copy(), you can only have one table/dataset representing a single data table in maemory.
            // Copying it there lets you have a for select and a for edit (or however many other permutations you need)
            DataTable reasons = this.m_oDataAccess.LoadAllBackOrderReasons().Tables["BackOrderReasons"].Copy();
            DataTable groups = this.m_oDataAccess.LoadBackOrderReasonGroups().Tables["BackOrderReasonGroups"].Copy();
            // A seed and step of -1 give in-memory rows the IDs -1, -2, -3 and so on, apart from
            // any non-negative stored ID.
            reasons.Columns["BackOrderReasonID"].AutoIncrementStep = -1;
            reasons.Columns["BackOrderReasonID"].AutoIncrementSeed = -1;
            groups.Columns["ID"].AutoIncrementStep = -1;
            groups.Columns["ID"].AutoIncrementSeed = -1;
            this.m_dsReasons.Tables.Add(reasons);
            this.m_dtReasons = this.m_dsReasons.Tables["BackOrderReasons"];
            this.m_dsReasons.Tables.Add(groups);
            this.m_dtReasonGroups = this.m_dsReasons.Tables["BackOrderReasonGroups"];
            // this relationship is used to leverage .net's built in cascade delete functionality
            ForeignKeyConstraint relationConstraint = this.m_dsReasons.Relations.Add(this.m_dsReasons.Tables["BackOrderReasonGroups"].Columns["ID"], this.m_dsReasons.Tables["BackOrderReasonGroups"].Columns["ParentGroupID"]).ChildKeyConstraint;
            relationConstraint.DeleteRule = Rule.Cascade;
            relationConstraint.UpdateRule = Rule.Cascade;

            // In Edit mode, deleting a reason or group through these relations also deletes its
            // rows in the join table.
            if (this.Mode == BackOrderReasonEditMode.Edit) {
                this.m_dsReasons.Tables.Add(this.m_oDataAccess.LoadBackOrderReasonGroupJoin().Tables["BackOrderReasonGroupJoin"].Copy());
                this.m_dtReasonGroupJoin = this.m_dsReasons.Tables["BackOrderReasonGroupJoin"];
                // these relationships are used to leverage .net's built in cascade delete functionality when
                // the user removes a group or a reason all relevant BackOrderReasonGroup records of that type
                // will also be deleted.
                ForeignKeyConstraint relationConstraintGroupJoin = this.m_dsReasons.Relations.Add(this.m_dsReasons.Tables["BackOrderReasons"].Columns["BackOrderReasonID"], this.m_dsReasons.Tables["BackOrderReasonGroupJoin"].Columns["BackOrderReasonID"]).ChildKeyConstraint;
                relationConstraintGroupJoin.DeleteRule = Rule.Cascade;
                relationConstraintGroupJoin.UpdateRule = Rule.Cascade;
                ForeignKeyConstraint relationConstraintGroupJoinGroups = this.m_dsReasons.Relations.Add(this.m_dsReasons.Tables["BackOrderReasonGroups"].Columns["ID"], this.m_dsReasons.Tables["BackOrderReasonGroupJoin"].Columns["BackOrderReasonGroupID"]).ChildKeyConstraint;
                relationConstraintGroupJoinGroups.DeleteRule = Rule.Cascade;
                relationConstraintGroupJoinGroups.UpdateRule = Rule.Cascade;
            } else {
                //The m_dtReasons and the m_dtReasoinGroupJoin table will be loading the same data. In the case of LoadBackOrderROeasonGroupJoin we are loading blank rows for items that aren't in joins.
                //This is the distinction between both. We want to show ALL groups in select. For edit we want to only show what is in a group.
                this.m_dtReasonGroupJoin = this.m_oDataAccess.LoadBackOrderReasonGroupsAndReasons().Tables["BackOrderReasonGroupsAndReasons"];
            }
        }

        /// <summary>
        /// Binding needs the columns BackOrderReasonID, Reason and ForSkippedDelivery in reasons,
        /// and BackOrderReasonGroupID and Reason in the join grid.
        /// </summary>
        private void LoadExistingReasons() {
            if (this.m_dtReasons != null) {
                this.dgvReasons.DataSource = this.m_dtReasons;
                this.dgvReasons.Columns["BackOrderReasonID"].Visible = false;
                this.dgvReasons.Columns["Reason"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                this.dgvReasons.Columns["ForSkippedDelivery"].HeaderText = "For Skipped Delivery";
                this.dgvReasons.Columns["ForSkippedDelivery"].AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;
                if (this.m_dtReasonGroups != null && this.m_dtReasonGroupJoin != null) {
                    this.dgvGroups.DataSource = this.m_dtReasonGroupJoin;
                    if (this.Mode == BackOrderReasonEditMode.Edit) {
                        // Edit mode replaces the raw ID column with a combo column named "Reason"
                        // that lists reason text but stores BackOrderReasonID. Later code finds
                        // this column by that name.
                        this.dgvGroups.Columns.Remove("BackOrderReasonID");
                        DataGridViewComboBoxColumn clm = new DataGridViewComboBoxColumn();
                        clm.DataPropertyName = "BackOrderReasonID";
                        clm.HeaderText = "Reason";
                        clm.DataSource = this.dgvReasons.DataSource;
                        clm.DisplayMember = "Reason";
                        clm.ValueMember = "BackOrderReasonID";
                        clm.Name = "Reason";
                        clm.MinimumWidth = 150;
                        this.dgvGroups.Columns.Add(clm);
                    } else {
                        if (this.m_mode == BackOrderReasonEditMode.Select) {
                            dgvGroups.Columns["BackOrderReasonID"].Visible = false; // xml treats a null int as 0 and then FKs to a row in the db with id 0 and we get mysterious exceptions.
                        }
                    }
                    this.dgvGroups.Columns["BackOrderReasonGroupID"].Visible = false;
                    this.dgvGroups.Columns["Reason"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                }
            }
        }

        /// <summary>
        /// Rebuilds the whole tree from the group rows. DataTable.Select skips deleted rows, so
        /// deleted groups disappear here.
        /// </summary>
        private void LoadGroups() {
            this.tvGroups.BeginUpdate();
            this.tvGroups.Nodes.Clear();
            foreach (DataRow row in this.m_dtReasonGroups.Select("ParentGroupID IS NULL")) {
                TreeNode node = this.tvGroups.Nodes.Add(row["ID"].ToString(), row["GroupName"].ToString());
                node.Tag = row["ID"].ToString();
                this.GetChildNodes(node);
            }
            if (this.tvGroups.Nodes.Count > 0) {
                // Selecting the first node fires BeforeSelect and AfterSelect, which set the join
                // grid's filter and dgvGroups.Tag.
                this.tvGroups.SelectedNode = this.tvGroups.Nodes[0];
            }
            this.tvGroups.ExpandAll();
            this.tvGroups.EndUpdate();
            // Hiding dgvGroups when there are no groups also shows label1 through
            // dgvGroups_VisibleChanged.
            bool nodes = this.tvGroups.Nodes.Count > 0;
            this.dgvGroups.Visible = nodes;
            this.tsbDeleteGroup.Enabled = nodes;
            this.tsbRename.Enabled = nodes;
            if (this.Mode == BackOrderReasonEditMode.Select && !nodes) {
                // If there are no groups to select they will get the message that nthere are 
                // no reason groups, so we remove the tab.
                this.tcContainer.TabPages.Remove(this.tpGroups);
            } 
        }

        /// <summary>
        /// Adds child groups depth-first, using each node's Tag parsed as the parent ID. This
        /// relies on ParentGroupID links having no cycle, which tvGroups_DragDrop keeps by refusing
        /// drops into a node's own subtree.
        /// </summary>
        private void GetChildNodes(TreeNode Current) {
            int parent;
            if (Current.Tag.GetType() == typeof(string) && int.TryParse(Current.Tag.ToString(), out parent)) {
                DataRow[] children = this.m_dtReasonGroups.Select("ParentGroupID = " + parent.ToString());
                foreach (DataRow child in children) {
                    TreeNode childnode = Current.Nodes.Add(child["ID"].ToString(), child["GroupName"].ToString());
                    childnode.Tag = child["ID"].ToString();
                    this.GetChildNodes(childnode);
                }
            }
        }

        /// <summary>
        /// Searches the whole subtree under target. For A&gt;B&gt;C, HasNodeInTree(A, C) fails on
        /// A's direct children, then finds C among B's children and returns true.
        /// </summary>
        private bool HasNodeInTree(TreeNode target, TreeNode match) {
            if (target.Nodes.Contains(match)) {
                return true;
            }
            foreach (TreeNode node in target.Nodes) {
                if (node.Nodes.Contains(match)) {
                    return true;
                }
                if (this.HasNodeInTree(node, match)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Fills a new assignment row with the group ID that tvGroups_AfterSelect stored in
        /// dgvGroups.Tag, and clears Reason so the combo starts empty.
        /// </summary>
        private void dgGroups_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e) {
            if (this.dgvGroups.Tag != null) {
                e.Row.Cells["BackOrderReasonGroupID"].Value = (int)this.dgvGroups.Tag;
            }
            e.Row.Cells["Reason"].Value = DBNull.Value;
        }

        /// <summary>
        /// In Edit mode the "Reason" combo cell holds the reason ID (its ValueMember); in Select
        /// mode the ID is read from BackOrderReasonID. For example, a value of 7 looks up
        /// "BackOrderReasonID = 7".
        /// </summary>
        private void dgGroups_SelectionChanged(object sender, EventArgs e) {
            if (this.dgvGroups.SelectedRows.Count > 0) {
                string reason = null;
                if (this.Mode == BackOrderReasonEditMode.Edit && this.dgvGroups.Columns.Contains("Reason") && this.dgvGroups.SelectedRows[0].Cells["Reason"].Value != null) {
                    reason = this.dgvGroups.SelectedRows[0].Cells["Reason"].Value.ToString();
                } else {
                    if (this.Mode == BackOrderReasonEditMode.Select && this.dgvGroups.Columns.Contains("BackOrderReasonID") && this.dgvGroups.SelectedRows[0].Cells["BackOrderReasonID"].Value != null) {
                        reason = this.dgvGroups.SelectedRows[0].Cells["BackOrderReasonID"].Value.ToString();
                    }
                }
                if (reason != null && reason != string.Empty) {
                    DataRow[] rows = this.m_dtReasons.Select("BackOrderReasonID = " + reason);
                    if (rows.Length > 0) {
                        this.m_SelectedReason = rows[0];
                    }
                }
            }
        }

        /// <summary>
        /// Adds a top-level group. If the name is left empty it is "New Group".
        /// </summary>
        private void tsbNewGroup_Click(object sender, EventArgs e) {
            using (WTSIBox dlg = new WTSIBox("Please enter a name for the new group.", "New Group", string.Empty)) {
                dlg.StartPosition = FormStartPosition.CenterParent;
                if (dlg.ShowDialog(this) == DialogResult.OK) {
                    string name = "New Group";
                    if (dlg.InputText != string.Empty) {
                        name = dlg.InputText;
                    }
                    // A null ID lets auto-increment assign the next negative key, so the first new
                    // group gets -1. DBNull makes it a root group.
                    DataRow row = this.m_dtReasonGroups.LoadDataRow(new object[] { null, name, DBNull.Value }, LoadOption.Upsert);
                    this.LoadGroups();
                    // Node keys are the ID strings, so Find("-1") locates the new node after the
                    // rebuild.
                    TreeNode[] newNode = this.tvGroups.Nodes.Find(row["ID"].ToString(), true);
                    if (newNode.Length > 0) {
                        this.tvGroups.SelectedNode = newNode[0];
                    }
                }
            }
        }

        /// <summary>
        /// Renames the selected group's row, keeping the current name if the input is empty. It
        /// then rebuilds the tree and reselects the node by its key.
        /// </summary>
        private void tsbRename_Click(object sender, EventArgs e) {
            if (this.tvGroups.SelectedNode != null) {
                TreeNode node = this.tvGroups.SelectedNode;
                string currentname = this.m_dtReasonGroups.Rows.Find(node.Tag)["GroupName"].ToString();
                using (WTSIBox dlg = new WTSIBox("Please enter a new name for the group.", "Rename Group", currentname)) {
                    dlg.StartPosition = FormStartPosition.CenterParent;
                    if (dlg.ShowDialog(this) == DialogResult.OK) {
                        string name = currentname;
                        if (dlg.InputText != string.Empty) {
                            name = dlg.InputText;
                        }
                        this.m_dtReasonGroups.Rows.Find(node.Tag)["GroupName"] = name;
                        this.LoadGroups();
                        TreeNode[] nodes = this.tvGroups.Nodes.Find(node.Tag.ToString(), true);
                        if (nodes.Length > 0) {
                            this.tvGroups.SelectedNode = nodes[0];
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Needs a selected node. LoadGroups disables this button when the tree is empty and
        /// otherwise selects the first node.
        /// </summary>
        private void tsbDeleteGroup_Click(object sender, EventArgs e) {
            int iGroup;
            if (int.TryParse(this.tvGroups.SelectedNode.Tag.ToString(), out iGroup)) {
                // Through the relations from LoadData, this delete also removes child groups and,
                // in Edit mode, their join rows before the tree is rebuilt.
                this.m_dtReasonGroups.Rows.Find(iGroup).Delete();
                foreach (DataRow group in this.m_dtReasonGroups.Select("ParentGroupID = " + iGroup.ToString())) {
                    group.Delete();
                }
            }
            this.LoadGroups();
        }

        /// <summary>
        /// Deletes rows flagged as duplicates before the filter changes, so they do not stay behind
        /// in the join table out of view.
        /// </summary>
        private void tvGroups_BeforeSelect(object sender, TreeViewCancelEventArgs e) {
            for (int i = 0; i < this.dgvGroups.Rows.Count; i++) {
                if (this.dgvGroups.Rows[i].ErrorText != "" && this.dgvGroups.Rows[i].IsNewRow == false) {
                    ((DataRowView)this.dgvGroups.Rows[i].DataBoundItem).Delete();
                    i--;
                }
            }
            // Paints the old node back to the tree's colours and the new node in highlight
            // colours, so the current group stays marked.
            if (this.tvGroups.SelectedNode != null) {
                this.tvGroups.SelectedNode.BackColor = this.tvGroups.BackColor;
                this.tvGroups.SelectedNode.ForeColor = this.tvGroups.ForeColor;
            }
            e.Node.BackColor = SystemColors.Highlight;
            e.Node.ForeColor = SystemColors.HighlightText;
        }

        /// <summary>
        /// dgvGroups.Tag feeds dgGroups_DefaultValuesNeeded. The RowFilter on the default view
        /// limits the bound grid to one group; for example, Tag "-2" gives "BackOrderReasonGroupID
        /// = -2".
        /// </summary>
        private void tvGroups_AfterSelect(object sender, TreeViewEventArgs e) {
            this.dgvGroups.Enabled = this.tvGroups.Nodes.Count > 0;
            int iGroup;
            if (e.Node.Tag != null && e.Node.Tag.GetType() == typeof(string) && int.TryParse(e.Node.Tag.ToString(), out iGroup)) {
                this.dgvGroups.Tag = iGroup;
                if (this.m_dtReasonGroupJoin != null) {
                    this.m_dtReasonGroupJoin.DefaultView.RowFilter = "BackOrderReasonGroupID = " + iGroup.ToString();
                    dgvGroups.Columns["BackOrderReasonGroupID"].Visible = false;
                    if (m_mode == BackOrderReasonEditMode.Select) {
                        dgvGroups.Columns["BackOrderReasonID"].Visible = false; // xml treats a null int as 0 and then FKs to a row in the db with id 0 and we get mysterious exceptions.
                    }
                }
            }
        }

        /// <summary>
        /// Only Edit mode starts a drag, and tvGroups_DragEnter accepts only TreeNode data.
        /// </summary>
        private void tvGroups_ItemDrag(object sender, ItemDragEventArgs e) {
            if (this.Mode == BackOrderReasonEditMode.Edit) {
                this.DoDragDrop(e.Item, DragDropEffects.Move);
            }
        }

        private void tvGroups_DragEnter(object sender, DragEventArgs e) {
            if (this.Mode == BackOrderReasonEditMode.Edit && e.Data.GetDataPresent(typeof(TreeNode))) {
                e.Effect = DragDropEffects.Move;
            } else {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        /// Dropping on empty space gives a null target, so the group becomes a root. Drops onto the
        /// dragged node itself, its current parent, or anything in its subtree are ignored, which
        /// keeps the group tree free of cycles.
        /// </summary>
        private void tvGroups_DragDrop(object sender, DragEventArgs e) {
            TreeNode target = this.tvGroups.GetNodeAt(this.tvGroups.PointToClient(new Point(e.X, e.Y)));
            TreeNode dragged = (TreeNode)e.Data.GetData(typeof(TreeNode));
            if (!ReferenceEquals(target, dragged) && !ReferenceEquals(target, dragged.Parent) && !this.HasNodeInTree(dragged, target)) {
                dragged.Remove();
                DataRow row = this.m_dtReasonGroups.Rows.Find(dragged.Tag);
                if (target != null) {
                    target.Nodes.Add(dragged);
                    row["ParentGroupID"] = target.Tag;
                } else {
                    this.tvGroups.Nodes.Add(dragged);
                    row["ParentGroupID"] = DBNull.Value;
                }
            }
            // Reselecting the dragged node, even after a refused drop, refreshes the join grid's
            // filter for that group.
            this.tvGroups.SelectedNode = dragged;
        }

        /// <summary>
        /// Concatenating a DBNull ID adds nothing, which leaves "BackOrderReasonID = " and is
        /// skipped. An ID of 5 gives "BackOrderReasonID = 5".
        /// </summary>
        private void dgvReasons_SelectionChanged(object sender, EventArgs e) {
            if (this.dgvReasons.SelectedRows.Count > 0 && this.dgvReasons.SelectedRows[0].Cells["BackOrderReasonID"].Value != null) {
                string filter = "BackOrderReasonID = " + this.dgvReasons.SelectedRows[0].Cells["BackOrderReasonID"].Value;
                if (!filter.EndsWith("= ")) {
                    DataRow[] rows = this.m_dtReasons.Select(filter);
                    if (rows.Length > 0) {
                        this.m_SelectedReason = rows[0];
                    }
                }
            }
        }

        /// <summary>
        /// Compares the edited Reason text with every other visible row. Because the filter shows
        /// only one group, a reason may be assigned to each group only once. A duplicate gets
        /// ErrorText, which BeforeSelect or CommitChanges later turns into a delete.
        /// </summary>
        private void dgvGroups_CellValidating(object sender, DataGridViewCellValidatingEventArgs e) {
            if (this.dgvGroups.IsCurrentCellInEditMode && this.dgvGroups.Columns[e.ColumnIndex].Name == "Reason") {
                foreach (DataGridViewRow dgvr in this.dgvGroups.Rows) {
                    if (dgvr.Index != e.RowIndex && dgvr.Cells[e.ColumnIndex].FormattedValue.ToString() == e.FormattedValue.ToString()) {
                        this.dgvGroups.Rows[e.RowIndex].ErrorText = "You may add a backorder reason to each group only once.";
                        this.dgvGroups.EndEdit();
                    }
                }
            }
        }

        private void dgvGroups_VisibleChanged(object sender, EventArgs e) {
            this.label1.Visible = !this.dgvGroups.Visible;
        }

        /// <summary>
        /// In Edit mode the grid's add row counts as one row, so a count of 1 or less means no
        /// reasons exist.
        /// </summary>
        private void tcContainer_Selecting(object sender, TabControlCancelEventArgs e) {
            if (e.TabPage == this.tpGroups && this.Mode == BackOrderReasonEditMode.Edit && this.dgvReasons.Rows.Count <= 1) {
                this.scGroupContainer.Enabled = false;
                this.scGroupContainer.Visible = false;
                this.lblNoCodes.Visible = true;
            }
        }

        /// <summary>
        /// A single click on a combo cell starts the edit and opens the list. The bounds checks
        /// exclude header clicks, which report index -1.
        /// </summary>
        private void dgvGroups_CellClick(object sender, DataGridViewCellEventArgs e) {
            if (e.ColumnIndex >= 0 && e.ColumnIndex < this.dgvGroups.ColumnCount 
                && e.RowIndex >= 0 && e.RowIndex < this.dgvGroups.RowCount 
                && this.dgvGroups.Columns[e.ColumnIndex] is DataGridViewComboBoxColumn) {
                DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)this.dgvGroups[e.ColumnIndex, e.RowIndex];
                this.dgvGroups.CurrentCell = cell;
                this.dgvGroups.BeginEdit(true);
                ((DataGridViewComboBoxEditingControl)this.dgvGroups.EditingControl).DroppedDown = true;
            }
        }

        /// <summary>
        /// A null value rejected by the column becomes a single space so the row is accepted;
        /// CommitChanges trims it and deletes such rows before saving.
        /// </summary>
        private void dgvReasons_DataError(object sender, DataGridViewDataErrorEventArgs e) {
            if (e.Exception.GetType() == typeof(NoNullAllowedException)) {
                this.dgvReasons.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = " "; // set to space
            }
        }

        /// <summary>
        /// Disposes the designer components container along with the control.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Builds and wires every control used above. tpGroups holds both scGroupContainer and
        /// lblNoCodes, docked to fill, so their Visible flags decide which one appears.
        /// </summary>
        private void InitializeComponent() {
            this.tcContainer = new System.Windows.Forms.TabControl();
            this.tpReasons = new System.Windows.Forms.TabPage();
            this.dgvReasons = new System.Windows.Forms.DataGridView();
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
            ((System.ComponentModel.ISupportInitialize)(this.dgvReasons)).BeginInit();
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
            this.tcContainer.Size = new System.Drawing.Size(532, 325);
            this.tcContainer.TabIndex = 0;
            this.tcContainer.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tcContainer_Selecting);
            // 
            // tpReasons
            // 
            this.tpReasons.Controls.Add(this.dgvReasons);
            this.tpReasons.Location = new System.Drawing.Point(4, 22);
            this.tpReasons.Name = "tpReasons";
            this.tpReasons.Padding = new System.Windows.Forms.Padding(3);
            this.tpReasons.Size = new System.Drawing.Size(524, 299);
            this.tpReasons.TabIndex = 0;
            this.tpReasons.Text = "Reasons";
            this.tpReasons.UseVisualStyleBackColor = true;
            // 
            // dgvReasons
            // 
            this.dgvReasons.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvReasons.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvReasons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvReasons.Location = new System.Drawing.Point(3, 3);
            this.dgvReasons.MultiSelect = false;
            this.dgvReasons.Name = "dgvReasons";
            this.dgvReasons.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvReasons.Size = new System.Drawing.Size(518, 293);
            this.dgvReasons.TabIndex = 0;
            this.dgvReasons.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvReasons_DataError);
            this.dgvReasons.SelectionChanged += new System.EventHandler(this.dgvReasons_SelectionChanged);
            // 
            // tpGroups
            // 
            this.tpGroups.Controls.Add(this.scGroupContainer);
            this.tpGroups.Controls.Add(this.lblNoCodes);
            this.tpGroups.Location = new System.Drawing.Point(4, 22);
            this.tpGroups.Name = "tpGroups";
            this.tpGroups.Padding = new System.Windows.Forms.Padding(3);
            this.tpGroups.Size = new System.Drawing.Size(524, 299);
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
            this.scGroupContainer.Size = new System.Drawing.Size(518, 293);
            this.scGroupContainer.SplitterDistance = 250;
            this.scGroupContainer.TabIndex = 0;
            // 
            // tvGroups
            // 
            this.tvGroups.AllowDrop = true;
            this.tvGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvGroups.Location = new System.Drawing.Point(0, 25);
            this.tvGroups.Name = "tvGroups";
            this.tvGroups.Size = new System.Drawing.Size(250, 268);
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
            this.label1.Location = new System.Drawing.Point(58, 143);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(153, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "No Backorder Reason Groups.";
            // 
            // dgvGroups
            // 
            this.dgvGroups.AllowUserToResizeRows = false;
            this.dgvGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvGroups.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvGroups.Location = new System.Drawing.Point(0, 0);
            this.dgvGroups.MultiSelect = false;
            this.dgvGroups.Name = "dgvGroups";
            this.dgvGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvGroups.Size = new System.Drawing.Size(264, 293);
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
            this.lblNoCodes.Size = new System.Drawing.Size(518, 293);
            this.lblNoCodes.TabIndex = 1;
            this.lblNoCodes.Text = "Please create and save back order reasons before defining reason groups.";
            this.lblNoCodes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // BackOrderReasonSelectEditControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tcContainer);
            this.DoubleBuffered = true;
            this.Name = "BackOrderReasonSelectEditControl";
            this.Size = new System.Drawing.Size(532, 325);
            this.tcContainer.ResumeLayout(false);
            this.tpReasons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvReasons)).EndInit();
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
    }
}
