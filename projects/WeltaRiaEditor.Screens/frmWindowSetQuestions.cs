/*
 * Lets the user choose which layout questions belong to one window set by moving them between an
 * available list and an assigned list, then writes only the difference back to the database.
 * Initialize loads every question into QList and the window set's current assignments into both
 * Questions and QOrig, then strips the assigned ones out of QList. The move buttons shift Question
 * objects between QList and Questions, redraw both list boxes and set bDirty. Saving deletes rows
 * for questions in QOrig that are gone from Questions, inserts rows for new ones, and then makes
 * QOrig match Questions. The child dialogs are each followed by a reload, so the question editors
 * offer to save first through CheckDirty.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Collections.Generic;
namespace WeltaRiaEditor
{
	public class frmWindowSetQuestions : System.Windows.Forms.Form
	{

		/// <summary>
		/// Window set being edited; it filters the assignment queries and is passed to both child
		/// dialogs.
		/// </summary>
		private int iWindowSetID;
		WeltaRiaEditor.EditorAppObject m_AO;
		/// <summary>
		/// Questions not assigned to the window set, shown in lstQList.
		/// </summary>
		private System.Collections.ArrayList QList;
		/// <summary>
		/// Assigned questions as currently edited, shown in lstQuestions.
		/// </summary>
		private System.Collections.ArrayList Questions;
		/// <summary>
		/// Assignments as last loaded or saved; the save diffs Questions against this list.
		/// </summary>
		private System.Collections.ArrayList QOrig;
		/// <summary>
		/// Set by every move button and cleared by a save or by answering No in CheckDirty.
		/// </summary>
		private bool bDirty;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstQuestions;
		private System.Windows.Forms.ListBox lstQList;
		private System.Windows.Forms.Button butEdit2;
		private System.Windows.Forms.Button butAddQuestion;
        private Button btnCopy;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

		public frmWindowSetQuestions(int WindowSetID, WeltaRiaEditor.EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			iWindowSetID = WindowSetID;
			m_AO = AO;
			if(null != m_AO && null != m_AO.AppIcon)
			{
				this.Icon = m_AO.AppIcon;
			}
			Initialize();
			// Cleared after loading so that a freshly opened form has nothing to save.
			bDirty = false;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowSetQuestions));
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
            this.lstQuestions = new System.Windows.Forms.ListBox();
            this.lstQList = new System.Windows.Forms.ListBox();
            this.butAddQuestion = new System.Windows.Forms.Button();
            this.btnCopy = new System.Windows.Forms.Button();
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
            // lstQuestions
            // 
            resources.ApplyResources(this.lstQuestions, "lstQuestions");
            this.lstQuestions.Name = "lstQuestions";
            this.lstQuestions.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // lstQList
            // 
            resources.ApplyResources(this.lstQList, "lstQList");
            this.lstQList.Name = "lstQList";
            this.lstQList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // butAddQuestion
            // 
            resources.ApplyResources(this.butAddQuestion, "butAddQuestion");
            this.butAddQuestion.Name = "butAddQuestion";
            this.butAddQuestion.Click += new System.EventHandler(this.butAddQuestion_Click);
            // 
            // btnCopy
            // 
            resources.ApplyResources(this.btnCopy, "btnCopy");
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.UseVisualStyleBackColor = true;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // frmWindowSetQuestions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnCopy);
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
            this.Name = "frmWindowSetQuestions";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Rebuilds all three lists from the database and redraws them, which discards any unsaved
		/// moves. It runs from the constructor and after each child dialog.
		/// </summary>
		private void Initialize()
		{
			Question Q;
			
			lstQList.Items.Clear();
			lstQuestions.Items.Clear();
			String SqlString = "select QuestionID, DisplayName from LayoutQuestions";
			using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())			
			{
				using (SqlCommand pplusCmd = new SqlCommand(SqlString, pplusConn))
				{
					pplusCmd.CommandType = System.Data.CommandType.Text;
					using (SqlDataReader pplusRdr = pplusCmd.ExecuteReader())
					{
						QList = new System.Collections.ArrayList();
						QOrig = new System.Collections.ArrayList();
						while (pplusRdr.Read()) 
						{
							Q = new Question();
							Q.QuestionID = pplusRdr.GetGuid(0);
							Q.DisplayName = pplusRdr.GetString(1);
							QList.Add(Q);
						}
						// Both queries share one connection, so the first reader must be finished
						// before the second command executes.
						pplusRdr.Close();
					}
				}
				SqlString = "select WindowSetsToLayoutQuestions.QuestionID, LayoutQuestions.DisplayName from WindowSetsToLayoutQuestions inner join LayoutQuestions on WindowSetsToLayoutQuestions.QuestionID = LayoutQuestions.QuestionID where WindowSetsToLayoutQuestions.WindowSetID = @WindowSetID";
				using (SqlCommand pplusCmd = new SqlCommand(SqlString, pplusConn))
				{
					pplusCmd.CommandType = System.Data.CommandType.Text;
					pplusCmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
					using (SqlDataReader pplusRdr = pplusCmd.ExecuteReader())
					{
						Questions = new System.Collections.ArrayList();
						while (pplusRdr.Read()) 
						{
							Q = new Question();
							Q.QuestionID = pplusRdr.GetGuid(0);
							Q.DisplayName = pplusRdr.GetString(1);
							Questions.Add(Q);
							// The same instance goes into Questions and QOrig, so the Contains
							// checks in the save match it until the next reload.
							QOrig.Add(Q);
						}
						pplusRdr.Close();
					}
				}
			}
			

			// ArrayList.Remove matches with Equals and removes only the first match. The assigned
			// objects come from a separate query and are different instances from those in QList,
			// so this relies on how Question compares.
			foreach (Question question in Questions)
			{
				QList.Remove(question);
			}

			DisplayLists();

		}

		/// <summary>
		/// Both boxes are refilled from the arrays on every change, with BeginUpdate/EndUpdate
		/// suppressing repaints while items are added.
		/// </summary>
		private void DisplayLists()
		{
			lstQList.Items.Clear();
			lstQList.BeginUpdate();
			foreach (Question q in QList)
			{
				lstQList.Items.Add(q);
			}
			lstQList.EndUpdate();
			lstQuestions.Items.Clear();
			lstQuestions.BeginUpdate();
			foreach (Question q in Questions)
			{
				lstQuestions.Items.Add(q);
			}
			lstQuestions.EndUpdate();
		}

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			foreach (Question q in QList)
			{
				Questions.Add(q);
			}
			// The list is replaced after the loop because changing QList inside its own foreach
			// would throw.
			QList = new System.Collections.ArrayList();
			DisplayLists();
			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;
			MakeDirty();
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if(lstQList.SelectedItems.Count != 0)
			{
                // Remembers the moved items so they can be reselected in the destination box after
                // the redraw.
                List<Question> questionsSelected = new List<Question>(lstQList.SelectedItems.Count);
				foreach (Question q in lstQList.SelectedItems)
				{
					Questions.Add(q);
					// Only QList changes here; SelectedItems stays stable because the list box is
					// not refilled until DisplayLists.
					QList.Remove(q);
                    questionsSelected.Add(q);
				}
				DisplayLists();
				MakeDirty();
                // Clears both selections and then highlights the moved items; moving two questions
                // leaves those two selected on the right.
                lstQList.SelectedIndex = -1;
                lstQuestions.SelectedIndex = -1;
                foreach (var q in questionsSelected)
                {
                    this.lstQuestions.SelectedItems.Add(q);
                }              

			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if(lstQuestions.SelectedItems.Count != 0)
			{
                // Mirror of butAdd_Click: the moved items end up selected in lstQList.
                List<Question> questionsSelected = new List<Question>(lstQuestions.SelectedItems.Count);
                foreach (Question q in lstQuestions.SelectedItems)
				{
					QList.Add(q);
					Questions.Remove(q);
					questionsSelected.Add(q);
				}
				DisplayLists();
				MakeDirty();
                lstQuestions.SelectedIndex = -1;
                lstQList.SelectedIndex = -1;
                foreach (var q in questionsSelected)
                {
                    this.lstQList.SelectedItems.Add(q);
                }              

			}
		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			foreach (Question q in Questions)
			{
				QList.Add(q);
			}
			// Emptied after the loop for the same reason as in butAddAll_Click.
			Questions = new System.Collections.ArrayList();
			DisplayLists();
			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;
			MakeDirty();
		}

		private void butEdit2_Click(object sender, System.EventArgs e)
		{
			// Offered before the editor opens because Initialize afterwards reloads from the
			// database.
			CheckDirty();
			if(lstQuestions.SelectedItems.Count != 0)
			{
				// When several questions are selected, only the first one is edited.
				frmLayoutQsToAs f2=new frmLayoutQsToAs((Question)lstQuestions.SelectedItems[0], iWindowSetID, m_AO);
				f2.ShowDialog(this);
				Initialize();
			}
		}

		private void butAddQuestion_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Passes a new, empty Question to create a question in the same editor.
			frmLayoutQsToAs f2=new frmLayoutQsToAs(new Question(), iWindowSetID, m_AO);
			f2.ShowDialog(this);
			Initialize();
		}

		private void SaveWindowSetQuestions()
		{
			String SqlString;
			Boolean DeleteRows = false;
			List<Guid> deleteIDs = new List<Guid>();

			// The IN list gets one numbered parameter per question that was removed since the last
			// load or save.
			SqlString = "delete from WindowSetsToLayoutQuestions where WindowSetID = @WindowSetID and QuestionId in (";
			foreach (Question q in QOrig)
			{
				if (!Questions.Contains(q))
				{
					DeleteRows = true;
					// With two removed questions the text ends "in ( @QuestionID0,  @QuestionID1,
					// ", and the numbers line up with the indexes in deleteIDs.
					SqlString = SqlString + " @QuestionID" + deleteIDs.Count.ToString() + ", ";
					deleteIDs.Add(q.QuestionID);
				}
			}

			
			using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection()) 
			{
				// With nothing removed, the delete is skipped entirely, so no empty "in ()" list
				// is ever sent.
				if (DeleteRows) 
				{
					// Drops the trailing ", " and closes the list with ")".
					using (SqlCommand pplusCmd = new SqlCommand(SqlString.Remove(SqlString.Length - 2,2) + ")", pplusConn)) 
					{
						pplusCmd.CommandType = System.Data.CommandType.Text;
						pplusCmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
						for (int i = 0; i < deleteIDs.Count; i++)
						{
							pplusCmd.Parameters.AddWithValue("@QuestionID" + i.ToString(), deleteIDs[i]);
						}
						pplusCmd.ExecuteNonQuery();
					}
				}

				SqlString = "insert into WindowSetsToLayoutQuestions (WindowSetID, DefaultAnswer, QuestionID) values(@WindowSetID,'',@QuestionID)";


				// One insert is issued per added question, with an empty DefaultAnswer. Questions
				// present in both lists are left untouched.
				foreach (Question q in Questions)
				{
					if (!QOrig.Contains(q))
					{
						using (SqlCommand pplusCmd = new SqlCommand(SqlString, pplusConn))
						{
							pplusCmd.CommandType = System.Data.CommandType.Text;
							pplusCmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
							pplusCmd.Parameters.AddWithValue("@QuestionID", q.QuestionID);
							pplusCmd.ExecuteNonQuery();
						}
					}
				}
			}
			
			// A copy, so later moves in Questions do not alter the baseline for the next save.
			QOrig = new System.Collections.ArrayList(Questions);
			bDirty = false;
			MessageBox.Show("Windowset Questions saved", "Saved");

		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveWindowSetQuestions();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Returns OK even when the user declined to save.
			this.DialogResult = DialogResult.OK;
		}

		private void MakeDirty()
		{
			bDirty = true;
		}

		private void CheckDirty()
		{
			if(bDirty)
			{
				// Yes saves. No only clears the flag, so the unsaved moves stay on screen until
				// the next Initialize.
				if(MessageBox.Show ("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveWindowSetQuestions();
				}
				else
				{
					bDirty = false;
				}
			}
		}

        private void btnCopy_Click(object sender, EventArgs e)
        {
            // The copy dialog changes data on its own; the lists are reloaded only when it returns
            // OK.
            frmCopyWindowsetLayoutQA Copy = new frmCopyWindowsetLayoutQA(iWindowSetID, m_AO);
            if (Copy.ShowDialog() == DialogResult.OK)
            {
                // Re-initialize
                Initialize();
            }
        }

    }
}
