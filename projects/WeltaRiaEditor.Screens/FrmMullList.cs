/*
 * Lets the user choose which mull values belong to one window set, with lstMullList showing values
 * not assigned and lstMulls the assigned ones. Initialize loads both lists from the data access
 * layer and drops from the unassigned list every value whose ID is already assigned. The add and
 * remove buttons move MullValues objects between the two in-memory lists and redraw both views
 * through DisplayLists, each row's Tag pointing back to its object. Nothing reaches the database
 * until SaveMulls, which clears the window set's assignments and writes the working list again;
 * column clicks in either view sort it through one shared sort state.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Linq; 
using CommonUI;
using PKToolsDataAccess;
using PKToolsDataAccess.RemoteDataAccessSQL;
using TormeVex;
using WawLib;

namespace WeltaRiaEditor
{
	public class frmMullList : System.Windows.Forms.Form
	{
		#region declaration.

		/// <summary>
		/// Last sorted column and its direction; both list views share these, so a click on the
		/// same column index in either view toggles the direction.
		/// </summary>
		private int m_iColumn;
		private System.Windows.Forms.SortOrder m_eSortOrder;
		/// <summary>
		/// Column type for each column index, passed to the comparer; it has one entry for each of
		/// the two columns the list views show.
		/// </summary>
		private System.Type[] m_oTypes;

        private int iWindowSetID;
		private EditorAppObject m_AO = null;

        /// <summary>
        /// Values not assigned to the window set, shown in lstMullList.
        /// </summary>
        private List<MullValues> MullList;
        /// <summary>
        /// Working set of assigned values, shown in lstMulls and written by SaveMulls.
        /// </summary>
        private List<MullValues> Mulls;
        /// <summary>
        /// Assigned values as loaded; Mulls starts as a copy of this list.
        /// </summary>
        private List<MullValues> MOrig;
        private bool bDirty;

        private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butEdit2;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button butAddMull;
        private System.Windows.Forms.ListView lstMullList;
        private System.Windows.Forms.ListView lstMulls;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;

        #endregion
        #region Components

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #endregion 
        #region Constructor, Dispose, Initialize & InitializeComponent.

        /// <summary>
        /// The window set ID is stored before Initialize because Initialize loads that set's
        /// assignments; although the icon line checks AO for null, Initialize reads
        /// m_AO.DataAccess, so AO must be non-null.
        /// </summary>
        public frmMullList(int WindowSetID, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			iWindowSetID = WindowSetID;
			m_AO = AO;
			if (m_AO != null && m_AO.AppIcon != null)
				this.Icon = m_AO.AppIcon;
			
			Initialize();

			bDirty = false;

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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMullList));
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butEdit2 = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.butAddMull = new System.Windows.Forms.Button();
            this.lstMullList = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.lstMulls = new System.Windows.Forms.ListView();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butEdit2
            // 
            resources.ApplyResources(this.butEdit2, "butEdit2");
            this.butEdit2.Name = "butEdit2";
            this.butEdit2.Click += new System.EventHandler(this.butEdit2_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.butRemoveAll);
            this.panel1.Controls.Add(this.butRemove);
            this.panel1.Controls.Add(this.butAdd);
            this.panel1.Controls.Add(this.butAddAll);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // butRemoveAll
            // 
            resources.ApplyResources(this.butRemoveAll, "butRemoveAll");
            this.butRemoveAll.Name = "butRemoveAll";
            this.butRemoveAll.Click += new System.EventHandler(this.butRemoveAll_Click);
            // 
            // butRemove
            // 
            resources.ApplyResources(this.butRemove, "butRemove");
            this.butRemove.Name = "butRemove";
            this.butRemove.Click += new System.EventHandler(this.butRemove_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butAddAll
            // 
            resources.ApplyResources(this.butAddAll, "butAddAll");
            this.butAddAll.Name = "butAddAll";
            this.butAddAll.Click += new System.EventHandler(this.butAddAll_Click);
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
            // butAddMull
            // 
            resources.ApplyResources(this.butAddMull, "butAddMull");
            this.butAddMull.Name = "butAddMull";
            this.butAddMull.Click += new System.EventHandler(this.butAddMull_Click);
            // 
            // lstMullList
            // 
            resources.ApplyResources(this.lstMullList, "lstMullList");
            this.lstMullList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lstMullList.FullRowSelect = true;
            this.lstMullList.Name = "lstMullList";
            this.lstMullList.UseCompatibleStateImageBehavior = false;
            this.lstMullList.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // lstMulls
            // 
            resources.ApplyResources(this.lstMulls, "lstMulls");
            this.lstMulls.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3,
            this.columnHeader4});
            this.lstMulls.FullRowSelect = true;
            this.lstMulls.Name = "lstMulls";
            this.lstMulls.UseCompatibleStateImageBehavior = false;
            this.lstMulls.View = System.Windows.Forms.View.Details;
            this.lstMulls.SelectedIndexChanged += new System.EventHandler(this.lstMulls_SelectedIndexChanged);
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // frmMullList
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lstMulls);
            this.Controls.Add(this.lstMullList);
            this.Controls.Add(this.butAddMull);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEdit2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMullList";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

		private void Initialize() 
		{
			m_iColumn = 0;
			m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;

			m_oTypes = new System.Type[2];
			m_oTypes[0] = typeof(System.String);
			m_oTypes[1] = typeof(System.String);

            // Both views use one handler and therefore the one sort state above.
            this.lstMullList.ColumnClick += new ColumnClickEventHandler(this.listView1_ColumnClick);
            this.lstMulls.ColumnClick += new ColumnClickEventHandler(this.listView1_ColumnClick);

            this.lstMullList.Items.Clear();
            this.lstMulls.Items.Clear();

            MullList = m_AO.DataAccess.GetMullValues(-1);
            MOrig = m_AO.DataAccess.GetMullValues(iWindowSetID);

            // A new list, so adding and removing change Mulls but not MOrig; the MullValues
            // objects themselves are shared by both lists.
            Mulls = new List<MullValues>(MOrig);
            // Matching is by ID, not by object: if the set holds IDs A and B, every unassigned
            // entry with ID A or B is removed.
            foreach (MullValues oM1 in Mulls)
                MullList.RemoveAll(oM => oM.ID == oM1.ID);
            
            DisplayLists();
		}
        /// <summary>
        /// Rebuilds both views from the lists; the sorter is cleared before filling so rows appear
        /// in list order, and BeginUpdate and EndUpdate hold off repainting while rows are added.
        /// </summary>
        private void DisplayLists()
        {
            this.lstMullList.Items.Clear();
            lstMullList.BeginUpdate();
            lstMullList.ListViewItemSorter = null;
            foreach (MullValues m in MullList)
            {
                ListViewItem oListItem = new ListViewItem(m.DisplayName);
                oListItem.SubItems.Add(EnumUIStaticLibrary.GetLocalizedName(m.MullOrientation, PKToolsBusinessLogic.Strings.ResourceManager));

                // The Tag lets the button handlers map a selected row back to its MullValues
                // object.
                oListItem.Tag = m;
                this.lstMullList.Items.Add(oListItem);
            }
            lstMullList.EndUpdate();

            this.lstMulls.Items.Clear();
            lstMulls.BeginUpdate();
            lstMulls.ListViewItemSorter = null;
            foreach (MullValues m in Mulls)
            {
                ListViewItem oListItem = new ListViewItem(m.DisplayName);
                oListItem.SubItems.Add(EnumUIStaticLibrary.GetLocalizedName(m.MullOrientation, PKToolsBusinessLogic.Strings.ResourceManager));

                oListItem.Tag = m;
                this.lstMulls.Items.Add(oListItem);
            }
            lstMulls.EndUpdate();

        }

		private void butEdit2_Click(object sender, System.EventArgs e)
        {
            if (lstMulls.SelectedItems.Count > 0)
            {
                // Only the first selected row is edited; the button is enabled only when exactly
                // one row is selected.
                MullValues oMull = (MullValues)lstMulls.SelectedItems[0].Tag;

                using (frmMullValues dlg = new frmMullValues(iWindowSetID, m_AO, oMull.ID))
                {
                    dlg.ShowDialog(this);
                }
            }
        }

        private void butAddMull_Click(object sender, System.EventArgs e)
        {
            using (frmMullValues dlg = new frmMullValues(iWindowSetID, m_AO))
            {
                dlg.ShowDialog(this);
            }
        }

		/// <summary>
		/// MullList is cleared after the loop rather than inside it, since removing from a list
		/// during its foreach would break the enumeration.
		/// </summary>
		private void butAddAll_Click(object sender, System.EventArgs e)
        {
            bDirty = true;
            foreach (MullValues s in MullList)
               Mulls.Add(s);

            MullList.Clear();
            DisplayLists();
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
            
			if (lstMullList.SelectedItems == null || lstMullList.SelectedItems.Count == 0) return;

            List<MullValues> addedItems = new List<MullValues>(lstMullList.SelectedItems.Count);

            // Remove and the later Contains are given the same objects that were stored in the
            // Tags, so they find them in the lists.
            foreach (ListViewItem lvi in this.lstMullList.SelectedItems)
            {
                MullValues s = (MullValues)lvi.Tag;
                Mulls.Add(s);
                MullList.Remove(s);
                addedItems.Add(s);
            }
            DisplayLists();
            bDirty = true;
            lstMulls.ListViewItemSorter = null;
            // Select added items. 
            this.lstMulls.SelectedItems.Clear();
            this.lstMullList.SelectedItems.Clear();

            ListViewItem first = null;
            // DisplayLists built new rows, so the moved values are found again by their Tag; first
            // ends as the last matching row in list order, and that row is scrolled into view.
            foreach (ListViewItem lvi in this.lstMulls.Items)
            {
                if (addedItems.Contains((MullValues)lvi.Tag))
                {
                    lvi.Selected = true;
                    first = lvi;
                }
            }

            if (first != null)
                first.EnsureVisible();

		}
			
		private void butRemove_Click(object sender, System.EventArgs e) 
		{
			if (lstMulls.SelectedItems == null || lstMulls.SelectedItems.Count == 0) return;
            List<MullValues> addedItems = new List<MullValues>(lstMulls.SelectedItems.Count);

			// Same steps as butAdd_Click with the lists swapped; addedItems here holds the values
			// going back to the unassigned list.
			foreach (ListViewItem lvi in this.lstMulls.SelectedItems)
			{
				MullValues s = (MullValues)lvi.Tag;
                MullList.Add(s);
                Mulls.Remove(s);
                addedItems.Add(s);
			}
            DisplayLists();
            bDirty = true;
            lstMullList.ListViewItemSorter = null;
            // Select added items. 
            this.lstMulls.SelectedItems.Clear();
            this.lstMullList.SelectedItems.Clear();

            ListViewItem first = null;
            foreach (ListViewItem lvi in this.lstMullList.Items)
            {
                if (addedItems.Contains((MullValues)lvi.Tag))
                {
                    lvi.Selected = true;
                    first = lvi;
                }
            }

            if (first != null)
                first.EnsureVisible();
        }

		private void butRemoveAll_Click(object sender, System.EventArgs e)
        {
            bDirty = true;
            // As with add all, the working list is cleared only after the loop has copied every
            // value across.
            foreach (MullValues s in Mulls)
                MullList.Add(s);

            Mulls.Clear();
            DisplayLists();
		}
        
        /// <summary>
        /// Replaces the window set's assignments: one clear call, then one add call per value, each
        /// with a single-entry dictionary from the value's ID to this window set. With three values
        /// in Mulls that is one clear and three add calls; with none, the set is left with no
        /// assignments.
        /// </summary>
        private void SaveMulls()
        {
            m_AO.DataAccess.ClearMullValueToWindowSet(new List<int>() { iWindowSetID });
            foreach (MullValues s in Mulls)
            {
                Dictionary<Guid, List<int>> m = new Dictionary<Guid, List<int>>();
                m.Add(s.ID, new List<int>() { iWindowSetID });
                m_AO.DataAccess.AddMullValueToWindowSet(m);
            }

            bDirty = false;
            MessageBox.Show(this, Strings.SuccessfullySaved, this.Text);
        }

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveMulls();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
            // Closes with OK without calling CheckDirty or SaveMulls, so moves made since the last
            // save are not written.
            DialogResult = DialogResult.OK;


		}

        /// <summary>
        /// Example: starting at column 0 ascending, a click on column 1 sorts it ascending, a
        /// second click on column 1 sorts it descending, and a click back on column 0 sorts
        /// ascending again.
        /// </summary>
        private void listView1_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            System.Type sortType = m_oTypes[e.Column];

            if (e.Column != m_iColumn)
            {
                m_iColumn = e.Column;
                m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            }
            else
            {

                if (m_eSortOrder == System.Windows.Forms.SortOrder.Ascending)
                    m_eSortOrder = System.Windows.Forms.SortOrder.Descending;
                else
                    m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            }

            ((ListView)sender).ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, sortType);

        }


        /// <summary>
        /// Answering No clears the flag, so the question is not asked again until another change
        /// sets it.
        /// </summary>
        private void CheckDirty()
        {
            // Check to see if the current record needs to be saved.
            if (bDirty)
            {
                if (MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                    SaveMulls();
                else bDirty = false;
            }
        }
        #endregion
        private void lstMulls_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Editing needs exactly one selected value, so the button is disabled when none or
            // several are selected.
            butEdit2.Enabled = lstMulls.SelectedItems.Count == 1;
        }
	}
}
