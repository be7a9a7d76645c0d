/*
 * A WinForms user control that lists trailers (Truck records) for a chosen shipping branch and
 * lets the user add, edit or delete them. Initialize must be called after construction: it stores
 * the application object and data access, fills the branch combo, loads the trucks for the
 * selected branch, resets sort state and applies the user's rights to the toolbar buttons.
 * Changing the branch, or confirming the add/edit dialog, reloads the list through RefreshControl,
 * while delete drops the record from both the data layer and the in-memory list. Clicking a column
 * header sorts by that column, and clicking it again flips the direction.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public class TrailerControl : UserControl
    {
        /// <summary>
        /// The permission flags start false, so the buttons stay disabled until SetUserSecurity
        /// reads the user's rights.
        /// </summary>
        private bool m_bbtnAdd = false;
        private bool m_bbtnEdit = false;
        private bool m_bbtnDelete = false;
        private clsApplicationObject m_clsAppObject = null;
        private BaseDataAccess m_oDataAccess = null;
        /// <summary>
        /// Trucks for the currently selected branch; PopulateListView renders this list, and
        /// DeleteTrailer removes from it directly.
        /// </summary>
        private TruckList m_alTrucks;
        /// <summary>
        /// The last sorted column and its direction, kept so that a repeated header click can
        /// toggle the order.
        /// </summary>
        private int m_iColumn = 0;
        private SortOrder m_eSortOrder = SortOrder.Ascending;
        /// <summary>
        /// One type per list column, indexed by column number and handed to the comparer; Weight
        /// Capacity is double and Area Capacity is decimal.
        /// </summary>
        private Type[] m_oTypes = null;
        /// <summary>
        /// These positions match the order in which PopulateListView adds the cell text.
        /// </summary>
        private const int NAME_COL = 0;
        private const int VIN_NUMBER_COL = 1;
        private const int PLATE_NUMBER_COL = 2;
        private const int SIZE_COL = 3;
        private const int TYPE_COL = 4;
        private const int CAPACITY_COL = 5;
        private const int AREA_CAPACITY_COL = 6;
        private const int BRANCH_COL = 7;
        private ToolStrip ToolStrip1;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader5;
        private ColumnHeader columnHeader6;
        private ListView lvTrailers;
        private ToolStripButton btnAdd;
        private ToolStripButton btnEdit;
        private ToolStripButton btnDelete;
        private ColumnHeader columnHeader7;
        private ColumnHeader columnHeader8;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripLabel tslblBranch;
        private ToolStripComboBox tscboBranch;
        private System.ComponentModel.IContainer components = null;

        public TrailerControl()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Order matters here: PopulateBranches must bind and select a branch before GetAllTrucks
        /// reads the combo's SelectedValue. PopulateBranches dereferences the application object
        /// without a null check.
        /// </summary>
        public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess dataAccess)
        {
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;

            PopulateBranches();

            // The filter is the selected BranchID as text, so the inserted <All> row passes "0".
            m_alTrucks = m_oDataAccess.GetAllTrucks(tscboBranch.ComboBox.SelectedValue.ToString());
            InitializeListView();
            PopulateListView();
            SetUserSecurity();
        }

        private void SetUserSecurity()
        {
            // The first call applies the current flags (false at first) and the second applies the
            // looked-up rights; with a null application object the flags keep their previous
            // values.
            SetSecurityToControl();

            if (m_clsAppObject != null)
            {
                m_bbtnAdd = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpAddTrail");
                m_bbtnEdit = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpEditTrail");
                m_bbtnDelete = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpDeleteTrail");
            }
            SetSecurityToControl();
        }

        private void SetSecurityToControl()
        {
            btnAdd.Enabled = m_bbtnAdd;
            btnEdit.Enabled = m_bbtnEdit;
            btnDelete.Enabled = m_bbtnDelete;
        }

        public void RefreshControl()
        {
            m_alTrucks = m_oDataAccess.GetAllTrucks(tscboBranch.ComboBox.SelectedValue.ToString());
            PopulateListView();
        }

        /// <summary>
        /// Resets sorting to the first column ascending and empties the list, but leaves any
        /// comparer already assigned to the ListView in place.
        /// </summary>
        private void InitializeListView()
        {
            m_iColumn = 0;
            m_eSortOrder = SortOrder.Ascending;
            m_oTypes =
                new Type[]{
                    typeof(string),
                    typeof(string),
                    typeof(string),
                    typeof(string),
                    typeof(string),
                    typeof(double),
                    typeof(decimal),
                    typeof(string)
                    };
            lvTrailers.BeginUpdate();
            lvTrailers.Items.Clear();
            lvTrailers.EndUpdate();
        }

        private void PopulateListView()
        {
            lvTrailers.BeginUpdate();
            lvTrailers.Items.Clear();
            // With no trucks the ListView is simply left empty.
            if (m_alTrucks.Count > 0)
            {
                ListViewItem oItem;
                Truck oTruck;
                for (int iTruck = 0; iTruck < m_alTrucks.Count; iTruck++)
                {
                    oTruck = m_alTrucks[iTruck];
                    oItem = new ListViewItem(oTruck.Name);
                    oItem.SubItems.Add(oTruck.VinNumber);
                    oItem.SubItems.Add(oTruck.PlateNumber);
                    oItem.SubItems.Add(oTruck.Size);
                    oItem.SubItems.Add(oTruck.Type);
                    // The ".##" format keeps at most two decimals and prints no leading zero, so
                    // 1234.567 shows as "1234.57" and 0.5 as ".5".
                    oItem.SubItems.Add(oTruck.Capacity.ToString(".##"));
                    oItem.SubItems.Add(oTruck.AreaCapacity.ToString(".##"));
                    oItem.SubItems.Add(oTruck.BranchName);
                    // The Truck object is kept on the item so edit and delete work on the record
                    // itself rather than the displayed text.
                    oItem.Tag = oTruck;
                    lvTrailers.Items.Add(oItem);
                } 
            }
            lvTrailers.EndUpdate();
        }

        private void PopulateBranches()
        {
            DataSet oBranches = m_oDataAccess.GetUserParentBranches(m_clsAppObject.User.UserID);
            // Only users whose default parent branch is 0 get an extra "<All>" row with BranchID 0
            // at the top of the list; other users start on their default branch.
            if (m_clsAppObject.User.ParentBranchDefault == 0)
            {
                DataRow oRow = oBranches.Tables[0].NewRow();
                oRow["Name"] = "<All>";
                oRow["BranchID"] = 0;
                oBranches.Tables[0].Rows.InsertAt(oRow, 0);
            }
            tscboBranch.ComboBox.DataSource = oBranches.Tables[0];
            tscboBranch.ComboBox.DisplayMember = "Name";
            tscboBranch.ComboBox.ValueMember = "BranchID";

            if (m_clsAppObject.User.ParentBranchDefault > 0)
            {
                tscboBranch.ComboBox.SelectedValue = m_clsAppObject.User.ParentBranchDefault;
            }

            // The handler is attached only after binding and the default selection, so those steps
            // do not call RefreshControl before the trucks are first loaded.
            tscboBranch.SelectedIndexChanged += new EventHandler(tscboBranch_SelectedIndexChanged);

            // If none are selected, select the first index
            if (tscboBranch.ComboBox.SelectedValue == null)
            {
                // Covers a default ID that matched no row or no default at all; this assumes the
                // table has at least one row.
                tscboBranch.ComboBox.SelectedIndex = 0;
            }
        }

        private void AddTrailer()
        {
            // Create a blank trailer here
            Truck oTruck = new Truck();
            // The same object given to the dialog is saved afterwards, so the dialog's edits must
            // be written onto it.
            oTruck.ID = 0;
            AddEditTrailer oForm = new AddEditTrailer();
            oForm.Initialize(oTruck, false, m_oDataAccess.GetUserParentBranches(m_clsAppObject.User.UserID),
                m_clsAppObject.User.ParentBranchDefault);
            if (oForm.ShowDialog(this) == DialogResult.OK)
            {
                // The user selected okay on the form....Now
                // we need to update the database....
                m_oDataAccess.AddSmartTruck(oTruck);
                RefreshControl();
            }
        }

        private void EditTrailer()
        {
            if (lvTrailers.SelectedItems.Count > 0)
            {
                // User has selected something ?
                Truck oTruck = ((Truck)lvTrailers.SelectedItems[0].Tag).CloneMe();
                AddEditTrailer oForm = new AddEditTrailer();
                oForm.Initialize(oTruck, true, m_oDataAccess.GetUserParentBranches(m_clsAppObject.User.UserID),
                    m_clsAppObject.User.ParentBranchDefault);
                if (oForm.ShowDialog(this) == DialogResult.OK)
                {
                    // The user selected okay on the form....Now
                    // we need to update the database....
                    m_oDataAccess.AddSmartTruck(oTruck);
                    RefreshControl();
                }
            }
        }

        private void DeleteTrailer()
        {
            if (lvTrailers.SelectedItems.Count > 0)
            {
                Truck oTruck = (Truck)lvTrailers.SelectedItems[0].Tag;
                if (ZALDETIABox.Show("Do you want to delete Trailer - " + oTruck.Name + " ?", "Warning", System.Windows.Forms.MessageBoxButtons.YesNo) ==
                        DialogResult.Yes)
                {
                    // After confirmation the record is deleted, then removed from the cached list
                    // and redrawn without a new query.
                    m_oDataAccess.DeleteTruck(oTruck);
                    m_alTrucks.Remove(oTruck);
                    PopulateListView();
                }
            }
        }

        private void InitializeComponent()
        {
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.btnAdd = new System.Windows.Forms.ToolStripButton();
            this.btnEdit = new System.Windows.Forms.ToolStripButton();
            this.btnDelete = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tslblBranch = new System.Windows.Forms.ToolStripLabel();
            this.tscboBranch = new System.Windows.Forms.ToolStripComboBox();
            this.lvTrailers = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
            this.ToolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ToolStrip1
            // 
            this.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAdd,
            this.btnEdit,
            this.btnDelete,
            this.toolStripSeparator1,
            this.tslblBranch,
            this.tscboBranch});
            this.ToolStrip1.Location = new System.Drawing.Point(0, 0);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new System.Drawing.Size(711, 25);
            this.ToolStrip1.TabIndex = 4;
            // 
            // btnAdd
            // 
            this.btnAdd.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPNew;
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(49, 22);
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPEdit;
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(47, 22);
            this.btnEdit.Text = "Edit";
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPDelete;
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(60, 22);
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // tslblBranch
            // 
            this.tslblBranch.Name = "tslblBranch";
            this.tslblBranch.Size = new System.Drawing.Size(103, 22);
            this.tslblBranch.Text = "  Shipping Branch:";
            // 
            // tscboBranch
            // 
            this.tscboBranch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscboBranch.Name = "tscboBranch";
            this.tscboBranch.Size = new System.Drawing.Size(121, 25);
            // 
            // lvTrailers
            // 
            this.lvTrailers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader8});
            this.lvTrailers.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvTrailers.FullRowSelect = true;
            this.lvTrailers.Location = new System.Drawing.Point(0, 25);
            this.lvTrailers.Name = "lvTrailers";
            this.lvTrailers.Size = new System.Drawing.Size(711, 495);
            this.lvTrailers.TabIndex = 5;
            this.lvTrailers.UseCompatibleStateImageBehavior = false;
            this.lvTrailers.View = System.Windows.Forms.View.Details;
            this.lvTrailers.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvTrailers_ColumnClick);
            this.lvTrailers.ItemActivate += new System.EventHandler(this.lvTrailers_ItemActivate);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Name";
            this.columnHeader1.Width = 100;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "VIN #";
            this.columnHeader2.Width = 100;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Plate #";
            this.columnHeader3.Width = 80;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Size";
            this.columnHeader4.Width = 80;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Type";
            this.columnHeader5.Width = 80;
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Weight Capacity";
            this.columnHeader6.Width = 100;
            // 
            // columnHeader7
            // 
            this.columnHeader7.Text = "Area Capacity";
            this.columnHeader7.Width = 90;
            // 
            // columnHeader8
            // 
            this.columnHeader8.Text = "Shipping Branch";
            this.columnHeader8.Width = 90;
            // 
            // TrailerControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lvTrailers);
            this.Controls.Add(this.ToolStrip1);
            this.Name = "TrailerControl";
            this.Size = new System.Drawing.Size(711, 520);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void lvTrailers_ItemActivate(object sender, EventArgs e)
        {
            // Activating an item (for example by double-clicking) bypasses the toolbar button, so
            // the edit right is checked again here.
            if (m_bbtnEdit)
            {
                EditTrailer();
            }
        }

        private void lvTrailers_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // A new column starts ascending and the same column toggles: clicking Weight Capacity
            // twice sorts it ascending, then descending. Assigning a new comparer makes the
            // ListView re-sort.
            Type oType = m_oTypes[e.Column];

            if (e.Column != m_iColumn)
            {
                m_iColumn = e.Column;
                m_eSortOrder = SortOrder.Ascending;
            }
            else if (m_eSortOrder == SortOrder.Ascending)
            {
                m_eSortOrder = SortOrder.Descending;
            }
            else
            {
                m_eSortOrder = SortOrder.Ascending;
            }

            this.lvTrailers.ListViewItemSorter =
                new ListViewItemComparer(e.Column, m_eSortOrder, oType);
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            AddTrailer();
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            EditTrailer();
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            DeleteTrailer();
        }

        private void tscboBranch_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Each branch change re-queries the trucks for the newly selected BranchID.
            RefreshControl();
        }


    }
}
