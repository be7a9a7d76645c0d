/*
 * Two WinForms dialogs edit many-to-many links by moving items between an available list and a
 * linked list. Moves only change in-memory lists, and the database is written when the user saves.
 * The first dialog reads values through m_AO.DataAccess, and on save it sends only the IDs that
 * differ from the set it loaded. The second dialog runs stored procedures on one open connection,
 * and on save it deletes every link for the mull and question, then writes the whole linked list
 * back in comma-separated batches. In both dialogs a bDirty flag marks unsaved moves, and closing
 * a child editor reloads both lists from the database.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Data.SqlClient;
using ZALDETIA.BusinessLogic;
using TormeVex;
using SortOrder = System.Windows.Forms.SortOrder;
using System.Data; 

namespace WeltaRiaEditor
{
	/// <summary>
	/// Dialog that links one mull option to the mull values of its orientation. The left list holds
	/// unlinked values and the right list holds linked ones. Moves stay in memory until Save.
	/// </summary>
	public class frmMullOptionsToValues : Form
	{
		/// <summary>
		/// Sort state for the column-click handler. m_iColumn and m_eSortOrder hold the last sorted
		/// column and direction. m_oTypes gives the value type for each column index and is passed
		/// to ListViewItemComparer.
		/// </summary>
		private int m_iColumn;
		private SortOrder m_eSortOrder;
		private Type[] m_oTypes;
		private System.Windows.Forms.ListView lstMullValueList;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.Button butAddMull;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ListView lstMullValues;
		private System.Windows.Forms.Button butAddAll;

		/// <summary>
		/// Used only to open frmMullValues, the child editor.
		/// </summary>
		int iWindowSetID;
		/// <summary>
		/// Key for reading the saved links and for both save calls.
		/// </summary>
		int iMullOptionID;
		/// <summary>
		/// Selects which values can appear in either list.
		/// </summary>
		MullOrientations iMullOrientation;
		EditorAppObject m_AO;
		/// <summary>
		/// Set by every move, cleared after a save or when the user declines to save.
		/// </summary>
		bool bDirty;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butEditMullValue;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;

		/// <summary>
		/// Every value of the orientation. It also fixes the row order in both lists.
		/// </summary>
		List<MullValues> _allMullValues;
		/// <summary>
		/// The linked subset. It holds instances taken from _allMullValues, and every move changes
		/// it.
		/// </summary>
		List<MullValues> _currentAssociatedMullValues;
		/// <summary>
		/// Links as read at load. SaveMullsToMullValues compares against this list to find what
		/// changed.
		/// </summary>
		List<MullValues> _savedAssociatedMullValues;

		private System.Windows.Forms.Label lblMullValues;
		private System.Windows.Forms.Label lblMullValueList;
		private System.Windows.Forms.ToolTip toolTip1;
        private System.ComponentModel.IContainer components;

		public frmMullOptionsToValues(int WindowSetID, int MullOptionID, EditorAppObject AO, MullOrientations MullOrientation)
		{
			// Must run before Initialize, which fills the list views this creates.
			InitializeComponent();
			this.iWindowSetID = WindowSetID;
			this.iMullOptionID = MullOptionID;
			this.iMullOrientation = MullOrientation;
			this.m_AO = AO;
			if (this.m_AO != null && this.m_AO.AppIcon != null)
			{
				this.Icon = this.m_AO.AppIcon;
			}
			this.Initialize();
			// The dialog starts clean, so the initial load never counts as a change.
			bDirty = false;
		}
		private void Initialize()
		{
			// Each load resets sorting to column 0, ascending.
			m_iColumn = 0;
			m_eSortOrder = SortOrder.Ascending;
			// One entry, because each list view has a single column.
			m_oTypes = new Type[1];
			m_oTypes[0] = typeof(System.String);

			// Initialize runs again on every reload, so the handlers are detached first to keep
			// one subscription per list.
			this.lstMullValueList.ColumnClick -= new ColumnClickEventHandler(this.listView1_ColumnClick);
			this.lstMullValues.ColumnClick -= new ColumnClickEventHandler(this.listView1_ColumnClick);
			this.lstMullValueList.ColumnClick += new ColumnClickEventHandler(this.listView1_ColumnClick);
			this.lstMullValues.ColumnClick += new ColumnClickEventHandler(this.listView1_ColumnClick);

			this.lstMullValueList.Items.Clear();
			this.lstMullValues.Items.Clear();

			_allMullValues = m_AO.DataAccess.GetMullValuesByOrientation(iMullOrientation);
			_savedAssociatedMullValues = m_AO.DataAccess.GetMullValuesByMullOption(iMullOptionID);
			// A new list on every load, so moves made before a reload are dropped.
			_currentAssociatedMullValues = new List<MullValues>();

			foreach (MullValues mv in _allMullValues)
			{
				// Only saved values that also belong to this orientation are kept, so any other
				// saved link lands in the delete set on the next save.
				if (_savedAssociatedMullValues.Any(x => x.ID == mv.ID))
				{
					// The instance from _allMullValues is stored rather than the saved one,
					// because DisplayLists splits the rows with Contains against _allMullValues
					// items.
					_currentAssociatedMullValues.Add(mv);
				}
			}

			DisplayLists();
		}

		/// <summary>
		/// Rebuilds both lists from scratch. Each value in _allMullValues goes to exactly one list:
		/// the linked list if its instance is in _currentAssociatedMullValues, otherwise the
		/// available list.
		/// </summary>
		private void DisplayLists()
		{
			this.lstMullValueList.Items.Clear();
			this.lstMullValues.Items.Clear();
			// Repainting is suspended while rows are added and resumes at EndUpdate.
			this.lstMullValueList.BeginUpdate();
			this.lstMullValues.BeginUpdate();
			
			// Assigning a sorter sorts the list, so it is cleared before filling. Rows come back
			// in _allMullValues order, and a column sort is lost after every move.
			lstMullValueList.ListViewItemSorter = null;
			lstMullValues.ListViewItemSorter = null;
			
			foreach (MullValues mv in _allMullValues)
			{
				ListViewItem item = new ListViewItem(mv.DisplayName);
				// The move handlers cast Tag back to MullValues, so each row carries the instance
				// that is held in the lists.
				item.Tag = mv;

				if (_currentAssociatedMullValues.Contains(mv))
				{
					lstMullValues.Items.Add(item);
				}
				else
				{
					lstMullValueList.Items.Add(item);
				}
			}

			this.lstMullValueList.EndUpdate();
			this.lstMullValues.EndUpdate();
		}
		
		/// <summary>
		/// Opens the value editor modally for this window set. The reload afterwards shows a new
		/// value if it has this orientation.
		/// </summary>
		private void butAddMull_Click(object sender, EventArgs e)
		{
            using (frmMullValues f = new frmMullValues(iWindowSetID, m_AO))
            {
			    f.ShowDialog(this);
            }
			Refresh();
		}
		/// <summary>
		/// Hides Control.Refresh for calls made inside this form. It reloads everything from the
		/// database, so moves not yet saved are discarded.
		/// </summary>
		private void Refresh()
		{
			Initialize();
		}

		/// <summary>
		/// Marks the form dirty even when the available list is empty and nothing moves.
		/// </summary>
		private void butAddAll_Click(object sender, EventArgs e)
		{
			bDirty = true;
			foreach (ListViewItem li in lstMullValueList.Items)
			{
				// Only unlinked rows are in this list, so no value is added twice.
				_currentAssociatedMullValues.Add((MullValues) li.Tag);
			}
			DisplayLists();
		}

		/// <summary>
		/// Does nothing when no available row is selected.
		/// </summary>
		private void butAdd_Click(object sender, EventArgs e)
		{
			if (lstMullValueList.SelectedItems.Count > 0)
			{
				foreach(ListViewItem li in lstMullValueList.SelectedItems)
				{
					_currentAssociatedMullValues.Add((MullValues) li.Tag);
				}
				bDirty = true;
				// With _allMullValues A, B, C and B already linked, adding A gives the linked list
				// A, B, and the selection below lands on B.
				DisplayLists();
				// Rows follow _allMullValues order, so this selects the last linked row, which
				// need not be one just added. The list holds at least the added items, so the
				// index is never -1.
				lstMullValues.Items[lstMullValues.Items.Count - 1].Selected = true;
				lstMullValues.Items[lstMullValues.Items.Count - 1].EnsureVisible();
			}
		}

		/// <summary>
		/// Each row's Tag is the same instance held in _currentAssociatedMullValues, so Remove
		/// finds it.
		/// </summary>
		private void butRemove_Click(object sender, EventArgs e)
		{
			if (lstMullValues.SelectedItems.Count > 0)
			{
				bDirty = true;
				foreach(ListViewItem li in lstMullValues.SelectedItems)
				{
					_currentAssociatedMullValues.Remove((MullValues) li.Tag);
				}
				DisplayLists();
				// Same rule for the available list, which holds at least the removed items.
				lstMullValueList.Items[lstMullValueList.Items.Count - 1].Selected = true;
				lstMullValueList.Items[lstMullValueList.Items.Count - 1].EnsureVisible();
			}
		}

		/// <summary>
		/// Saving after this deletes every saved link that belongs to the orientation.
		/// </summary>
		private void butRemoveAll_Click(object sender, EventArgs e)
		{
			bDirty = true;
			_currentAssociatedMullValues.Clear();
			DisplayLists();
		}

		/// <summary>
		/// Builds two ID lists by comparing the current links with the loaded ones. If the saved
		/// IDs are a and b and the current IDs are b and c, then c is added, a is deleted and b is
		/// left alone.
		/// </summary>
		private void SaveMullsToMullValues()
		{
			List<Guid> mullValuesIDsToRemove = new List<Guid>();
			List<Guid> mullValuesIdsToAdd = new List<Guid>();

			foreach (MullValues mv in _currentAssociatedMullValues)
			{
				if (!_savedAssociatedMullValues.Any(x => x.ID == mv.ID))
				{
					mullValuesIdsToAdd.Add(mv.ID);
				}
			}
			// IDs are compared rather than references, because the saved list and the current list
			// come from separate reads.
			foreach (MullValues mv in _savedAssociatedMullValues)
			{
				if (!_currentAssociatedMullValues.Any(x => x.ID == mv.ID))
				{
					mullValuesIDsToRemove.Add(mv.ID);
				}
			}

			// Additions are written before removals, and the two ID lists never overlap.
			m_AO.DataAccess.SaveMullValuesForMullOption(iMullOptionID, mullValuesIdsToAdd);
			m_AO.DataAccess.DeleteMullValuesForMullOption(iMullOptionID, mullValuesIDsToRemove);
			
			// If either call throws, these two lines are skipped and the form stays dirty.
			MessageBox.Show(this, Strings.SuccessfullySaved, this.Text);
			bDirty = false;
		}

		private void butSave_Click(object sender, EventArgs e)
		{
			SaveMullsToMullValues();
		}

		/// <summary>
		/// Closes a modal dialog without saving or asking about pending moves.
		/// </summary>
		private void butCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
		}
		#region listview helpers
		private void listView1_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Both lists have a single column and m_oTypes a single entry, so e.Column is 0 here.
			Type type = m_oTypes[e.Column];
			// The column and order are shared by both lists, so a click on one list toggles from
			// the order last set on either.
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

			ListView myListView = (ListView) sender;
			// Setting the sorter sorts that list at once. The other list keeps its order until its
			// own header is clicked.
			myListView.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, type);
		}


		#endregion

		/// <summary>
		/// Asks only when there are unsaved moves. Yes saves, and No clears the flag without
		/// restoring the lists.
		/// </summary>
		private void CheckDirty()
		{
			if(bDirty)
			{
				if(MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					this.SaveMullsToMullValues();
				}
				else
				{
					bDirty = false;
				}
			}
		}


		/// <summary>
		/// Only the linked list is consulted. A selection in the available list is ignored.
		/// </summary>
		private void butEditMullValue_Click(object sender, EventArgs e)
		{
			// Edit opens one value, so any other selection count does nothing.
			if (lstMullValues.SelectedItems.Count == 1)
			{
				MullValues selectedMV = (MullValues) lstMullValues.SelectedItems[0].Tag;
                using (frmMullValues f = new frmMullValues(iWindowSetID, m_AO, selectedMV.ID))
                {
				    f.ShowDialog(this);
                }
				// The reload picks up the edited name from the database.
				Refresh();
			}

		}


		#region Windows Form Designer generated code
		/// <summary>
		/// components owns toolTip1, so disposing it also releases the tooltip.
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
		/// <summary>
		/// Position, size and text of every control come from the form's resources.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMullOptionsToValues));
            this.lstMullValueList = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.butAddMull = new System.Windows.Forms.Button();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.lstMullValues = new System.Windows.Forms.ListView();
            this.butAddAll = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butEditMullValue = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.lblMullValues = new System.Windows.Forms.Label();
            this.lblMullValueList = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lstMullValueList
            // 
            resources.ApplyResources(this.lstMullValueList, "lstMullValueList");
            this.lstMullValueList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.lstMullValueList.FullRowSelect = true;
            this.lstMullValueList.Name = "lstMullValueList";
            this.lstMullValueList.UseCompatibleStateImageBehavior = false;
            this.lstMullValueList.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // butAddMull
            // 
            resources.ApplyResources(this.butAddMull, "butAddMull");
            this.butAddMull.Name = "butAddMull";
            this.butAddMull.Click += new System.EventHandler(this.butAddMull_Click);
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // lstMullValues
            // 
            resources.ApplyResources(this.lstMullValues, "lstMullValues");
            this.lstMullValues.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3});
            this.lstMullValues.FullRowSelect = true;
            this.lstMullValues.Name = "lstMullValues";
            this.lstMullValues.UseCompatibleStateImageBehavior = false;
            this.lstMullValues.View = System.Windows.Forms.View.Details;
            // 
            // butAddAll
            // 
            resources.ApplyResources(this.butAddAll, "butAddAll");
            this.butAddAll.Name = "butAddAll";
            this.toolTip1.SetToolTip(this.butAddAll, resources.GetString("butAddAll.ToolTip"));
            this.butAddAll.Click += new System.EventHandler(this.butAddAll_Click);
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
            // butEditMullValue
            // 
            resources.ApplyResources(this.butEditMullValue, "butEditMullValue");
            this.butEditMullValue.Name = "butEditMullValue";
            this.butEditMullValue.Click += new System.EventHandler(this.butEditMullValue_Click);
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
            this.toolTip1.SetToolTip(this.butRemoveAll, resources.GetString("butRemoveAll.ToolTip"));
            this.butRemoveAll.Click += new System.EventHandler(this.butRemoveAll_Click);
            // 
            // butRemove
            // 
            resources.ApplyResources(this.butRemove, "butRemove");
            this.butRemove.Name = "butRemove";
            this.toolTip1.SetToolTip(this.butRemove, resources.GetString("butRemove.ToolTip"));
            this.butRemove.Click += new System.EventHandler(this.butRemove_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.toolTip1.SetToolTip(this.butAdd, resources.GetString("butAdd.ToolTip"));
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // lblMullValues
            // 
            resources.ApplyResources(this.lblMullValues, "lblMullValues");
            this.lblMullValues.Name = "lblMullValues";
            // 
            // lblMullValueList
            // 
            resources.ApplyResources(this.lblMullValueList, "lblMullValueList");
            this.lblMullValueList.Name = "lblMullValueList";
            // 
            // frmMullOptionsToValues
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lstMullValueList);
            this.Controls.Add(this.butAddMull);
            this.Controls.Add(this.lstMullValues);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEditMullValue);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.lblMullValues);
            this.Controls.Add(this.lblMullValueList);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMullOptionsToValues";
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

	}

    // -----
	// This form is used for tying a question to answers.
    // -----
    public class frmMullQsToAs : Form
    {

        #region private
        private int iWindowSetID;
        private int iMullID;
        /// <summary>
        /// Only its QuestionID is read, for the queries and the child editor.
        /// </summary>
        private MullQuestion iWindowQuestion;

        private EditorAppObject m_AO;

        /// <summary>
        /// Answers not linked, shown in lstAnswerList.
        /// </summary>
        private System.Collections.ArrayList AnswerList;
        /// <summary>
        /// Linked answers, shown in lstAnswers and written by save.
        /// </summary>
        private System.Collections.ArrayList Answers;
        /// <summary>
        /// Filled with the same instances as Answers at load.
        /// </summary>
        private System.Collections.ArrayList AOrig;
        private bool bDirty;

        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Button butEdit1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button butRemoveAll;
        private System.Windows.Forms.Button butRemove;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butAddAll;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ListBox lstAnswers;
        private System.Windows.Forms.ListBox lstAnswerList;
        private System.Windows.Forms.Button btnAddAnswer;
        /// <summary>
        /// InitializeComponent here never assigns it, so Dispose finds it null.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #endregion

        #region constructors/destructor
        public frmMullQsToAs(MullQuestion oWQ, int WindowSetID, int MullID, EditorAppObject AO)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            this.iMullID = MullID;
            this.iWindowQuestion = oWQ;
            this.iWindowSetID = WindowSetID;

            // Set application icon
            this.m_AO = AO;
            if (this.m_AO != null && this.m_AO.AppIcon != null)
            {
                this.Icon = this.m_AO.AppIcon;
            }

            // Runs both queries on the UI thread while the constructor is still running.
            Initialize();
            this.bDirty = false;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMullQsToAs));
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butEdit1 = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstAnswers = new System.Windows.Forms.ListBox();
            this.lstAnswerList = new System.Windows.Forms.ListBox();
            this.btnAddAnswer = new System.Windows.Forms.Button();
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
            // butEdit1
            // 
            resources.ApplyResources(this.butEdit1, "butEdit1");
            this.butEdit1.Name = "butEdit1";
            this.butEdit1.Click += new System.EventHandler(this.butEdit1_Click);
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
            // lstAnswers
            // 
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
            // 
            // lstAnswerList
            // 
            resources.ApplyResources(this.lstAnswerList, "lstAnswerList");
            this.lstAnswerList.Name = "lstAnswerList";
            this.lstAnswerList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // btnAddAnswer
            // 
            resources.ApplyResources(this.btnAddAnswer, "btnAddAnswer");
            this.btnAddAnswer.Name = "btnAddAnswer";
            this.btnAddAnswer.Click += new System.EventHandler(this.btnAddAnswer_Click);
            // 
            // frmMullQsToAs
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnAddAnswer);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEdit1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstAnswers);
            this.Controls.Add(this.lstAnswerList);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMullQsToAs";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #region clDatabase
        /// <summary>
        /// Loads all answers and the ones linked to this window set, mull and question, then takes
        /// the linked ones out of the available list.
        /// </summary>
        private void Initialize()
        {

            this.lstAnswerList.Items.Clear();
            this.lstAnswers.Items.Clear();

            AnswerList = new ArrayList();
            Answers = new ArrayList();
            AOrig = new ArrayList();

            MullAnswer ma;
            string sDim;
            string sValue;
            double dDim;

            // Each reader is closed by its using block before the next command runs. A connection
            // without multiple active result sets requires this.
            using (SqlConnection conn = this.m_AO.GetOpenBrandPPConnection())
            {
                // Get All Mull Answers
                using (SqlCommand comm = new SqlCommand("GetAllMullAnswers", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    // The timeout is in seconds, so each call may wait up to 15 minutes.
                    comm.CommandTimeout = 900;

                    using (SqlDataReader dr = comm.ExecuteReader())
                    {
                        while (dr.Read())
                        {

                            // Columns are read by position: 0 the id, 1 the name, 2 a nullable
                            // double, 3 a nullable string. A missing value shows as the text
                            // "null", so name "Steel", 2.5 and no value display as "Steel - 2.5 -
                            // null".
                            if (dr.IsDBNull(2))
                            {
                                sDim = "null";
                            }
                            else
                            {
                                dDim = dr.GetDouble(2);
                                // Formatting uses the current culture, so 2.5 may show as "2,5".
                                sDim = dDim.ToString();
                            }

                            if (dr.IsDBNull(3))
                            {
                                sValue = "null";
                            }
                            else
                            {
                                sValue = dr.GetString(3);
                            }

                            ma = new MullAnswer();
                            ma.AnswerID = dr.GetInt32(0);
                            // The name column is read with GetString, so a null name throws here.
                            ma.DisplayName = dr.GetString(1) + " - " + sDim + " - " + sValue;

                            AnswerList.Add(ma);
                        }
                    }
                }

                // Get MullAnswers by WS, Mull, and Question
                using (SqlCommand comm = new SqlCommand("GetMullAnswersByWindowSetAndMullAndQuestion", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.CommandTimeout = 900;

                    // Parameters are matched by name, so the order in which they are added does
                    // not matter.
                    CreateParams(comm, "@WindowSetID", SqlDbType.Int, this.iWindowSetID);
                    CreateParams(comm, "@MullID", SqlDbType.Int, this.iMullID);
                    CreateParams(comm, "@QuestionID", SqlDbType.Int, this.iWindowQuestion.QuestionID);

                    using (SqlDataReader dr = comm.ExecuteReader())
                    {

                        while (dr.Read())
                        {
                            // The same formatting as the first read, so a linked answer shows the
                            // same text in both lists.
                            if (dr.IsDBNull(2))
                            {
                                sDim = "null";
                            }
                            else
                            {
                                dDim = dr.GetDouble(2);
                                sDim = dDim.ToString();
                            }

                            if (dr.IsDBNull(3))
                            {
                                sValue = "null";
                            }
                            else
                            {
                                sValue = dr.GetString(3);
                            }

                            ma = new MullAnswer();
                            ma.AnswerID = dr.GetInt32(0);
                            ma.DisplayName = dr.GetString(1) + " - " + sDim + " - " + sValue;

                            Answers.Add(ma);
                            AOrig.Add(ma);

                        }
                    }
                }
            } // end using(SqlConnection conn = this.m_AO.GetOpenBrandPPConnection())

            // ArrayList.Remove matches by MullAnswer.Equals, and the two reads build separate
            // objects. An associated answer therefore leaves the available list only if that
            // equality compares by value.
            foreach (MullAnswer ma1 in Answers)
            {
                this.AnswerList.Remove(ma1);
            }

            DisplayLists();
        }

        /// <summary>
        /// Adds the parameter by name and type, then sets its value through the same name.
        /// </summary>
        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        /// <summary>
        /// Refills both list boxes from the two ArrayLists in their current order. Moves append, so
        /// a moved answer appears at the end of its new list.
        /// </summary>
        private void DisplayLists()
        {
            this.lstAnswerList.Items.Clear();
            this.lstAnswerList.BeginUpdate();

            foreach (MullAnswer ma in AnswerList)
            {
                this.lstAnswerList.Items.Add(ma);
            }
            this.lstAnswerList.EndUpdate();

            this.lstAnswers.Items.Clear();
            this.lstAnswers.BeginUpdate();

            foreach (MullAnswer ma in Answers)
            {
                this.lstAnswers.Items.Add(ma);
            }
            this.lstAnswers.EndUpdate();
        }
        #endregion

        #region Events
        private void btnAddAnswer_Click(object sender, System.EventArgs e)
        {
            // Offers to save pending moves first, since Initialize below reloads both lists from
            // the database and drops them.
            this.CheckDirty();

            MullAnswer ma;
            ma = new MullAnswer();
            // The same -1 id is passed when butEdit1 is clicked with nothing selected.
            ma.AnswerID = -1;

            using (frmMullAnswers frmMullA = new frmMullAnswers(iWindowSetID, iMullID, iWindowQuestion.QuestionID, ma, m_AO))
            {
                frmMullA.ShowDialog(this);
            }
            // Reloading after the child form closes shows any answer it created or changed.
            this.Initialize();
        }

        private void butEdit1_Click(object sender, System.EventArgs e)
        {
            // Runs before the selection is read. A No answer leaves the moved items on screen, so
            // the selected answer is still the one the user chose.
            this.CheckDirty();

            MullAnswer ma;
            // In a multi-select list box, SelectedItem is the first selected answer.
            if (this.lstAnswers.SelectedItem != null)
            {
                // Use existing Mull Answer
                ma = (MullAnswer)this.lstAnswers.SelectedItem;
            }
            else
            {
                // Add new Mull Answer
                ma = new MullAnswer();
                // With nothing selected, the answer form opens the same way btnAddAnswer opens it,
                // with id -1.
                ma.AnswerID = -1;
            }

            using (frmMullAnswers frmMullA = new frmMullAnswers(iWindowSetID, iMullID, iWindowQuestion.QuestionID, ma, m_AO))
            {
                frmMullA.ShowDialog(this);
            }
            this.Initialize();
        }

        private void butAddAll_Click(object sender, System.EventArgs e)
        {
            bDirty = true;
            // Appending keeps the existing linked answers first and the moved ones after them, in
            // their available-list order.
            foreach (MullAnswer ma in this.AnswerList)
            {
                this.Answers.Add(ma);
            }
            // A new empty list replaces AnswerList, and the foreach above has already finished
            // with the old one.
            this.AnswerList = new System.Collections.ArrayList();
            this.DisplayLists();
            // Setting -1 clears every selection, also in the multi-select lists.
            this.lstAnswerList.SelectedIndex = -1;
            this.lstAnswers.SelectedIndex = -1;
        }

        private void butAdd_Click(object sender, System.EventArgs e)
        {
            if (this.lstAnswerList.SelectedItems.Count != 0)
            {
                // The moved answers are buffered because DisplayLists clears both list boxes and
                // their selections.
                List<MullAnswer> reselect = new List<MullAnswer>(this.lstAnswerList.SelectedItems.Count);
                foreach (MullAnswer ma in this.lstAnswerList.SelectedItems)
                {
                    this.Answers.Add(ma);
                    // Only the ArrayList is changed inside the loop. The list box and its
                    // selection stay intact until DisplayLists.
                    this.AnswerList.Remove(ma);
                    reselect.Add(ma);
                }
                this.DisplayLists();
                this.bDirty = true;
                this.lstAnswerList.SelectedIndex = -1;
                this.lstAnswers.SelectedIndex = -1;

                // The moved answers are reselected as the same instances just moved, so they stay
                // highlighted in their new list.
                foreach (MullAnswer ma in reselect)
                {
                    this.lstAnswers.SelectedItems.Add(ma);
                }
            }
        }

        /// <summary>
        /// Mirrors butAdd_Click in the other direction: the selected linked answers return to the
        /// available list.
        /// </summary>
        private void butRemove_Click(object sender, System.EventArgs e)
        {
            if (this.lstAnswers.SelectedItems.Count != 0)
            {
                List<MullAnswer> reselect = new List<MullAnswer>(this.lstAnswers.SelectedItems.Count);
                foreach (MullAnswer ma in this.lstAnswers.SelectedItems)
                {
                    this.AnswerList.Add(ma);
                    this.Answers.Remove(ma);
                    reselect.Add(ma);
                }
                this.DisplayLists();
                this.bDirty = true;
                this.lstAnswerList.SelectedIndex = -1;
                this.lstAnswers.SelectedIndex = -1;

                foreach (MullAnswer ma in reselect)
                {
                    this.lstAnswerList.SelectedItems.Add(ma);
                }
            }
        }

        /// <summary>
        /// Saving after this sends only the removal call, because no IDs are left to add.
        /// </summary>
        private void butRemoveAll_Click(object sender, System.EventArgs e)
        {
            bDirty = true;
            foreach (MullAnswer ma in this.Answers)
            {
                this.AnswerList.Add(ma);
            }
            this.Answers = new System.Collections.ArrayList();
            this.DisplayLists();
            this.lstAnswerList.SelectedIndex = -1;
            this.lstAnswers.SelectedIndex = -1;
        }

        /// <summary>
        /// Replaces the links instead of comparing them. The removal call is always made, and the
        /// add calls follow only when Answers is not empty.
        /// </summary>
        private void SaveMullQuestionsToMullAnswers()
        {
            using (SqlConnection conn = this.m_AO.GetOpenBrandPPConnection())
            {
                // First delete previous Mull Question/Mull Answer associations for this Mull and Question
                using (SqlCommand comm = new SqlCommand("RemoveMullQuestionsToMullAnswers", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.CommandTimeout = 900;

                    CreateParams(comm, "@MullID", SqlDbType.Int, this.iMullID); 
                    CreateParams(comm, "@QuestionID", SqlDbType.Int, this.iWindowQuestion.QuestionID);

                    comm.ExecuteNonQuery();
                }
                
                // Then add answers to Mull Question/Mull Answer associations for this Mull and Question
                string strAnswerIDs = "";

                foreach (MullAnswer ma in Answers)
                {
                    // Every id is followed by a comma, the last one too, so answers 12 and 15 send
                    // "12,15,".
                    strAnswerIDs = strAnswerIDs + ma.AnswerID.ToString() + ",";

                    // The check runs after appending, so a batch sent here is just over 7500
                    // characters: at most 7500 plus one id and its comma. That stays under the
                    // 8000-character limit of a non-max varchar.
                    if (strAnswerIDs.Length > 7500)
                    {
                        using (SqlCommand comm = new SqlCommand("AddMullQuestionsToMullAnswers", conn))
                        {
                            comm.CommandType = CommandType.StoredProcedure;
                            comm.CommandTimeout = 900;

                            CreateParams(comm, "@MullID", SqlDbType.Int, this.iMullID);
                            CreateParams(comm, "@QuestionID", SqlDbType.Int, this.iWindowQuestion.QuestionID);
                            CreateParams(comm, "@AnswerIDs", SqlDbType.VarChar, strAnswerIDs);
                            comm.ExecuteNonQuery();
                        }
                        // The string starts over after each flush, so no ID is sent twice.
                        strAnswerIDs = "";
                    }
                }
                // Sends whatever is left after the last full batch. This is skipped when the list
                // ended exactly on a flush or was empty.
                if (strAnswerIDs.Length > 0)
                {
                    using (SqlCommand comm = new SqlCommand("AddMullQuestionsToMullAnswers", conn))
                    {
                        comm.CommandType = CommandType.StoredProcedure;
                        comm.CommandTimeout = 900;

                        CreateParams(comm, "@MullID", SqlDbType.Int, this.iMullID);
                        CreateParams(comm, "@QuestionID", SqlDbType.Int, this.iWindowQuestion.QuestionID);
                        CreateParams(comm, "@AnswerIDs", SqlDbType.VarChar, strAnswerIDs);
                        comm.ExecuteNonQuery();
                    }
                    strAnswerIDs = "";
                }
            } // end using (SqlConnection conn = this.m_AO.GetOpenBrandPPConnection())

            // Reached only if every call succeeded. An exception skips this and leaves bDirty set.
            MessageBox.Show("Answers Saved", "Saved");
            bDirty = false;
        }

        private void butSave_Click(object sender, System.EventArgs e)
        {
            this.SaveMullQuestionsToMullAnswers();
        }

        private void butCancel_Click(object sender, System.EventArgs e)
        {
            // Closes a modal dialog without saving or asking about pending moves.
            this.DialogResult = DialogResult.Cancel;
        }
        #endregion

        #region methods
        private void CheckDirty()
        {
            if (this.bDirty)
            {
                // Answering No only clears the flag. The moved items stay on screen until the next
                // Initialize.
                if (MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    this.SaveMullQuestionsToMullAnswers();
                }
                else
                {
                    this.bDirty = false;
                }
            }
        }
        #endregion

        private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Edit works on one answer, so it is enabled only for a single selection.
            this.butEdit1.Enabled = this.lstAnswers.SelectedItems.Count == 1;
        }

	}
}
