/*
 * Lets the user move questions between a list of questions not yet linked to one window and a list
 * of those linked to it, then writes the difference to the WindowsToQuestions table. Initialize
 * reads both lists from the database, DisplayLists rebuilds the two list views from the in-memory
 * lists, and the add and remove handlers move Question objects between QList and Questions and set
 * bDirty. SaveWindowQuestions compares Questions with QOrig, the linked set as loaded or last
 * saved, then deletes dropped links and inserts new ones. CheckDirty offers to save pending moves
 * before the answer editor opens or the form closes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using SortOrder = System.Windows.Forms.SortOrder;
using ZALDETIA.Data;
using ZALDETIA.ApplicationObject;
using TormeVex;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Assigns questions to a window.
	/// </summary>
	public class frmWindowQuestions : System.Windows.Forms.Form
	{
        #region Private member Variables

        /// <summary>
        /// Column last clicked for sorting; the two list views share this field and m_eSortOrder,
        /// so a click in one list can flip the order for the other.
        /// </summary>
        private int m_iColumn;
        private SortOrder m_eSortOrder;
        /// <summary>
        /// Key type per list column, indexed by the clicked column number; it has two entries for
        /// the two columns, display name and group name.
        /// </summary>
        private Type[] m_oTypes;
        private int iWindowID;
        private EditorAppObject m_AO;
        /// <summary>
        /// Questions not linked to the window; these fill lstQList.
        /// </summary>
        private ArrayList QList;
        /// <summary>
        /// Working set of questions linked to the window; these fill lstQuestions and are what a
        /// save writes.
        /// </summary>
        private ArrayList Questions;
        /// <summary>
        /// Linked questions as read from the database or as of the last save; the save compares
        /// Questions with it to find rows to delete and rows to insert.
        /// </summary>
        private ArrayList QOrig;
        /// <summary>
        /// Set by every add or remove and cleared by a save or by declining the prompt in
        /// CheckDirty.
        /// </summary>
        bool bDirty;
       
        #endregion Private member Variables    

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butEdit2;
		private System.Windows.Forms.Button butAddQuestion;
		private System.Windows.Forms.ListView lstQuestions;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ListView lstQList;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        #region Constructors
        
		/// <summary>
        /// Constructor.
		/// </summary>
		/// <param name="WindowID">Current window.</param>
		/// <param name="AO">Editor Application object.</param>
		public frmWindowQuestions(int WindowID, EditorAppObject AO)
		{

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            iWindowID = WindowID;
            m_AO = AO;

            if (m_AO != null && m_AO.AppIcon != null)
            {
                Icon = m_AO.AppIcon;
            }

			// Initialize runs after m_AO is set, because it opens its connection through m_AO.
			Initialize();

            m_iColumn = 0;
            m_eSortOrder = SortOrder.Ascending;
            m_oTypes = new Type[2];
            m_oTypes[0] = typeof(string);
            m_oTypes[1] = typeof(string);

            bDirty = false;
        }

        #endregion Constructors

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowQuestions));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.butAddAll = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butEdit2 = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.butAddQuestion = new System.Windows.Forms.Button();
            this.lstQuestions = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.lstQList = new System.Windows.Forms.ListView();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // butAddAll
            // 
            resources.ApplyResources(this.butAddAll, "butAddAll");
            this.butAddAll.Name = "butAddAll";
            this.butAddAll.Click += new System.EventHandler(this.butAddAll_Click);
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
            // butEdit2
            // 
            resources.ApplyResources(this.butEdit2, "butEdit2");
            this.butEdit2.Name = "butEdit2";
            this.butEdit2.Click += new System.EventHandler(this.butEdit2_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butAddQuestion
            // 
            resources.ApplyResources(this.butAddQuestion, "butAddQuestion");
            this.butAddQuestion.Name = "butAddQuestion";
            this.butAddQuestion.Click += new System.EventHandler(this.butAddQuestion_Click);
            // 
            // lstQuestions
            // 
            resources.ApplyResources(this.lstQuestions, "lstQuestions");
            this.lstQuestions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lstQuestions.FullRowSelect = true;
            this.lstQuestions.HideSelection = false;
            this.lstQuestions.Name = "lstQuestions";
            this.lstQuestions.UseCompatibleStateImageBehavior = false;
            this.lstQuestions.View = System.Windows.Forms.View.Details;
            this.lstQuestions.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstQuestions_ColumnClick);
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // lstQList
            // 
            resources.ApplyResources(this.lstQList, "lstQList");
            this.lstQList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3,
            this.columnHeader4});
            this.lstQList.FullRowSelect = true;
            this.lstQList.HideSelection = false;
            this.lstQList.Name = "lstQList";
            this.lstQList.UseCompatibleStateImageBehavior = false;
            this.lstQList.View = System.Windows.Forms.View.Details;
            this.lstQList.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstQList_ColumnClick);
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // frmWindowQuestions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lstQList);
            this.Controls.Add(this.lstQuestions);
            this.Controls.Add(this.butAddQuestion);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEdit2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindowQuestions";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

        #region Implementation

        /// <summary>
        /// Reloads both lists from the database, which discards any unsaved moves. The first query
        /// fills QList with every question ordered by display name; the second fills Questions and
        /// QOrig with the same Question instances for this window, so later Contains checks between
        /// the two lists match. Each linked question is then taken out of QList, so a question
        /// appears in only one list view. That removal goes through ArrayList.Remove, which uses
        /// the equality of Question, because QList holds objects from a different read.
        /// </summary>
        private void Initialize()
        {
			IDbConnection dbConn;
			string sqlText;
			IDbCommand dbCmd;
			SqlDataReader reader;
			Question Q;

			lstQList.Items.Clear();
			lstQuestions.Items.Clear();

			sqlText = "SELECT Questions.QuestionID, " +
				"Questions.DisplayName, QuestionGroups.GroupName " +
				"FROM Questions INNER JOIN QuestionGroups " +
				"ON Questions.GroupID = QuestionGroups.GroupID " +
				"ORDER BY Questions.DisplayName";

			using(dbConn = m_AO.GetOpenBrandPPConnection())
			{			
				using (dbCmd = new SqlCommand(sqlText, (SqlConnection)dbConn))
				{
					dbCmd.CommandType = System.Data.CommandType.Text;
					using (reader = (SqlDataReader)dbCmd.ExecuteReader())
					{
						QList = new ArrayList();
						QOrig = new ArrayList();

						while (reader.Read())
						{
							Q = new Question();
							Q.QuestionID = reader.GetGuid(0);
							Q.DisplayName = reader.GetString(1);
							Q.GroupName = reader.GetString(2);
							QList.Add(Q);
						}
						reader.Close();
					}
				}

				sqlText = "SELECT WindowsToQuestions.QuestionID, " +
					"Questions.DisplayName, QuestionGroups.GroupName " +
					"FROM WindowsToQuestions, Questions, QuestionGroups " +
					"WHERE WindowsToQuestions.WindowID = " + 
					iWindowID.ToString() +
					" AND WindowsToQuestions.QuestionID = Questions.QuestionID " +
					"AND Questions.GroupID = QuestionGroups.GroupID " +
					"ORDER BY Questions.DisplayName";

				using (dbCmd = new SqlCommand(sqlText, (SqlConnection)dbConn))
				{
					dbCmd.CommandType = System.Data.CommandType.Text;
					using (reader = (SqlDataReader)dbCmd.ExecuteReader())
					{
						Questions = new ArrayList();

						while (reader.Read())
						{
							Q = new Question();
							Q.QuestionID = reader.GetGuid(0);
							Q.DisplayName = reader.GetString(1);
							Q.GroupName = reader.GetString(2);
							Questions.Add(Q);
							QOrig.Add(Q);
						}
						reader.Close();
					}
				}
			}
			// For example, if the window links question B and all questions are A, B, C, QList
			// ends as A, C.
			foreach(Question q in Questions)
			{
				QList.Remove(q);
			}

			DisplayLists();
        }

        /// <summary>
        /// Rebuilds both list views from QList and Questions, storing each Question in the item Tag
        /// so the handlers can map selected rows back to objects. A ListViewItemSorter still set on
        /// a view orders the items as they are added.
        /// </summary>
        private void DisplayLists()
        {
			lstQList.BeginUpdate();
			lstQList.Items.Clear();
		
			ListViewItem item;
			foreach(Question q in QList)
			{
				item = new ListViewItem(q.DisplayName);
				item.SubItems.Add(q.GroupName);
				item.Tag = q;
				lstQList.Items.Add(item);
			}
			lstQList.EndUpdate();

			lstQuestions.BeginUpdate();
			lstQuestions.Items.Clear();
		
			foreach(Question q in Questions)
			{
				item = new ListViewItem(q.DisplayName);
				item.SubItems.Add(q.GroupName);
				item.Tag = q;
				lstQuestions.Items.Add(item);
			}
			lstQuestions.EndUpdate();
		}

		#endregion

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach(Question q in QList)
			{
				Questions.Add(q);
			}
			// QList gets a new empty list instead of being cleared, which leaves the Question
			// objects now held by Questions untouched.
			QList = new ArrayList();
			DisplayLists();
			lstQList.SelectedItems.Clear();
			lstQuestions.SelectedItems.Clear();
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if(lstQList.SelectedItems!=null&&lstQList.SelectedItems.Count!=0)
			{
				// Collects the moved questions so the matching rows can be selected again after
				// DisplayLists rebuilds the view.
				List<Question> AddedQ = new List<Question>(lstQList.SelectedItems.Count);
                foreach (ListViewItem I in lstQList.SelectedItems)
				{
					Question q = (Question)I.Tag;
					Questions.Add(q);
					QList.Remove(q);
					//Lets me keep track of what was added to select it after
					AddedQ.Add(q);
				}
				DisplayLists();
				bDirty = true;
				//User may have sorted list, put it back to the list order
				lstQuestions.ListViewItemSorter = null;
				lstQuestions.SelectedItems.Clear();
				lstQList.SelectedItems.Clear();
				ListViewItem Found = null;
				// Selects each rebuilt row whose question was just moved; Found ends on the last
				// such row in view order, and the view scrolls to it.
				foreach(ListViewItem I in lstQuestions.Items)
				{
					if (AddedQ.Contains((Question)I.Tag))
					{
						I.Selected = true;
						Found = I;
					}
				}
				if(Found != null)
				{
					Found.EnsureVisible();
				}
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if(lstQuestions.SelectedItems!=null&&lstQuestions.SelectedItems.Count!=0)
			{
				// Mirrors butAdd_Click in the other direction, with the moved questions selected
				// in lstQList afterwards.
				List<Question> RemoveQ = new List<Question>(lstQuestions.SelectedItems.Count);
				foreach(ListViewItem I in lstQuestions.SelectedItems)
				{
					Question Q = (Question)I.Tag;
					QList.Add(Q);
					Questions.Remove(Q);
					RemoveQ.Add(Q);
				}
				DisplayLists();
				bDirty = true;
				lstQList.ListViewItemSorter = null;
				lstQuestions.SelectedItems.Clear();
				lstQList.SelectedItems.Clear();
				ListViewItem Found = null;
				foreach(ListViewItem I in lstQList.Items)
				{
					if (RemoveQ.Contains((Question)I.Tag))
					{
						I.Selected = true;
						Found = I;
					}
				}
				if(Found != null)
				{
					Found.EnsureVisible();
				}
			}
		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach(Question q in Questions)
			{
				QList.Add(q);
			}
			Questions = new ArrayList();
			DisplayLists();
			lstQList.SelectedItems.Clear();
			lstQuestions.SelectedItems.Clear();
		}

		private void butEdit2_Click(object sender, System.EventArgs e)
		{
			// The save prompt comes before the selection check, so it shows even when the edit
			// does not go ahead.
			CheckDirty();
			// The answer editor opens only when exactly one linked question is selected.
			if(lstQuestions.SelectedItems!=null&& lstQuestions.SelectedItems.Count == 1)
			{
				Question Q = (Question)lstQuestions.SelectedItems[0].Tag;
				frmAnswers F = new frmAnswers(iWindowID, Q.QuestionID, new Answer(), m_AO);
				F.ShowDialog(this);
				// Reload after the dialog so questions it may have changed appear; declined moves
				// are dropped here.
				Initialize();
			}
        }

		private void butAddQuestion_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			Question Q = new Question();
			// Passes the ID of a new Question object, with the window ID and a new Answer, to open
			// the answer editor.
			frmAnswers F = new frmAnswers(iWindowID, Q.QuestionID, new Answer(), m_AO);
			F.ShowDialog(this);
			Initialize();
		}

		private void SaveWindowQuestions()
		{
			string sql;
			bool bDelete = false;
			 
			IDbCommand dbCmd;
			IDbConnection dbConn;

			// Builds one DELETE for every question in QOrig that is no longer in Questions. Each
			// ID is appended as " 'id', ", so two IDs a and b give "in ( 'a',  'b', ".
			sql = "delete from WindowsToQuestions where WindowID = " + 
				iWindowID.ToString() + " and QuestionId in (";
			foreach(Question q in QOrig)
			{
				if(!Questions.Contains(q))
				{
					bDelete = true;
					sql += " '" + q.QuestionID.ToString() + "', ";
				}
			}
			using(dbConn = m_AO.GetOpenBrandPPConnection())
			{
				if(bDelete)
				{
			        // The last two characters, ", ", are cut and ")" is added, so the example
			        // becomes "in ( 'a',  'b')". The statement runs only when at least one ID was
			        // added.
			        using (dbCmd = new SqlCommand(sql.Remove(sql.Length-2,2)+")",(SqlConnection)dbConn))
			        {
				        dbCmd.CommandType = CommandType.Text;
				        dbCmd.ExecuteNonQuery();
			        }
				}

				// Each newly linked question gets its own INSERT with an empty DefaultAnswer and
				// DefinesStandard set to 0.
				sql = "insert into WindowsToQuestions (WindowID, " +
					"DefaultAnswer, DefinesStandard, QuestionID) " +
					"values (" + iWindowID.ToString() + ",'',0,'";
				foreach(Question q in Questions)
				{
					if(!QOrig.Contains(q))
					{
                        using (dbCmd = new SqlCommand(sql + q.QuestionID.ToString() + "')", (SqlConnection)dbConn))
                        {
							dbCmd.CommandType = CommandType.Text;
							dbCmd.ExecuteNonQuery();
						}
					}
				}
			}
			bDirty = false;
			// The saved set becomes the new baseline, so a second save with no moves deletes and
			// inserts nothing.
			QOrig = new ArrayList(Questions);
			MessageBox.Show("Window Questions saved", "Saved");
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveWindowQuestions();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Setting DialogResult closes a form shown with ShowDialog.
			DialogResult = DialogResult.OK;
		}

		private void CheckDirty()
		{
			if(bDirty)
			{
                // Answering No clears the flag but keeps the moved lists on screen; the callers
                // that reload then show the database state.
                if (MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveWindowQuestions();
				}
				else
				{
					bDirty = false;
				}
			}
		}

		private void lstQList_ColumnClick(object sender, ColumnClickEventArgs e)
		{

			// The comparer receives the column, direction and key type; clicking the same column
			// again flips the direction, and a new column starts ascending.
			Type type = m_oTypes[e.Column];

			// Determine whether the column is the same as the last column clicked.
			if (e.Column != m_iColumn)
			{
				// Set the sort column to the new column.
				m_iColumn = e.Column;
				// Set the sort order to ascending by default.
				m_eSortOrder = SortOrder.Ascending;
			}
			else
			{
				// Determine what the last sort order was and change it.
				if (m_eSortOrder == SortOrder.Ascending)
					m_eSortOrder = SortOrder.Descending;
				else
					m_eSortOrder = SortOrder.Ascending;
			}

			// Call the sort method to manually sort.
			lstQList.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, type);
		}

		/// <summary>
		/// Same logic as lstQList_ColumnClick, using the same shared sort fields.
		/// </summary>
		private void lstQuestions_ColumnClick(object sender, ColumnClickEventArgs e)
		{

			Type type = m_oTypes[e.Column];

			// Determine whether the column is the same as the last column clicked.
			if (e.Column != m_iColumn)
			{
				// Set the sort column to the new column.
				m_iColumn = e.Column;
				// Set the sort order to ascending by default.
				m_eSortOrder = SortOrder.Ascending;
			}
			else
			{
				// Determine what the last sort order was and change it.
				if (m_eSortOrder == SortOrder.Ascending)
					m_eSortOrder = SortOrder.Descending;
				else
					m_eSortOrder = SortOrder.Ascending;
			}

			// Call the sort method to manually sort.
			lstQuestions.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, type);
		}
	}
}
