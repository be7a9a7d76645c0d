/*
 * Lets a user choose which wrapping questions are linked to one wrap ID, using two multi-select
 * lists: one of questions not linked and one of questions linked. Initialize reads both sets from
 * the database into ArrayLists. The move buttons shift Question objects between those ArrayLists,
 * mark the form dirty, and call DisplayLists to redraw both list boxes. Saving compares the
 * current linked set with the snapshot taken at load and issues only the deletes and inserts
 * needed. Opening the answers editor reloads everything, so unsaved moves are offered for saving
 * first.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	public class AssignWrappingQuestions : System.Windows.Forms.Form
	{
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
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butAddQuestion;
		private System.ComponentModel.Container components = null;

		private int iWrapID = 0;
		private EditorAppObject m_AO = null;
		/// <summary>
		/// QList holds questions not linked to the wrap and Questions holds those linked;
		/// DisplayLists copies both into the list boxes.
		/// </summary>
		private ArrayList QList = null;
		private ArrayList Questions = null;
		/// <summary>
		/// Linked questions as last loaded or saved, kept so SaveWrappingQuestions can work out
		/// what changed.
		/// </summary>
		private ArrayList	QOrig = null;
		/// <summary>
		/// Set by any move between the lists and cleared by a save or by declining the save prompt.
		/// </summary>
		private bool bDirty;

		//---------------------------------------
		public AssignWrappingQuestions(int WrapID, EditorAppObject AO)
		{

			InitializeComponent();
			iWrapID = WrapID;
			m_AO = AO;
			if (m_AO != null)
			{
				if (m_AO.AppIcon != null)
					this.Icon = m_AO.AppIcon;
			}
			// Initialize runs before the flag is cleared, so loading never counts as an unsaved
			// change.
			Initialize();
			bDirty = false;
		}

		//---------------------------------------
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AssignWrappingQuestions));
			this.butCancel = new System.Windows.Forms.Button();
			this.butSave = new System.Windows.Forms.Button();
			this.butEdit = new System.Windows.Forms.Button();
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
			// butEdit
			// 
			resources.ApplyResources(this.butEdit, "butEdit");
			this.butEdit.Name = "butEdit";
			this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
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
			// AssignWrappingQuestions
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butAddQuestion);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSave);
			this.Controls.Add(this.butEdit);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lstQuestions);
			this.Controls.Add(this.lstQList);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AssignWrappingQuestions";
			this.ShowInTaskbar = false;
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		//---------------------------------------
		private void Initialize()
		{
			lstQList.Items.Clear();
			lstQuestions.Items.Clear();
			// Every wrapping question is loaded first; the linked ones are then taken back out so
			// each question shows in one list only.
			String sSQL = "select QuestionID, DisplayName from WrappingQuestions";
			Question q = new Question();
			using (SqlConnection sqlConnection = m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand sqlCmd = new SqlCommand(sSQL, sqlConnection))
				{
					sqlCmd.CommandType = CommandType.Text;
					using (SqlDataReader sqlDR = sqlCmd.ExecuteReader())
					{
						QList = new ArrayList();
						QOrig = new ArrayList();
						while (sqlDR.Read())
						{
							q = new Question();
							q.QuestionID = sqlDR.GetGuid(0);
							q.DisplayName = sqlDR.GetString(1);
							QList.Add(q);
						}
						sqlDR.Close();
					}
				}
				sSQL = "select WrapToQuestions.QuestionID, WrappingQuestions.DisplayName " +
					"from WrapToQuestions inner join WrappingQuestions on " +
					"WrapToQuestions.QuestionID = WrappingQuestions.QuestionID " +
					"where WrapToQuestions.WrapID = @WrapID";
				using (SqlCommand sqlCmd = new SqlCommand(sSQL, sqlConnection))
				{
					sqlCmd.CommandType = CommandType.Text;
					sqlCmd.Parameters.AddWithValue("@WrapID", iWrapID);
					using (SqlDataReader sqlDR = sqlCmd.ExecuteReader())
					{
						Questions = new ArrayList();
						while (sqlDR.Read())
						{
							q = new Question();
							q.QuestionID = sqlDR.GetGuid(0);
							q.DisplayName =  sqlDR.GetString(1);
							Questions.Add(q);
							// The same instance goes into Questions and QOrig, so later Contains
							// checks between the two match by reference.
							QOrig.Add(q);
						}
						sqlDR.Close();
					}
				}
			}
			foreach (Question qu in Questions)
			{
				// These are new objects, not the ones read into QList, so what this removes
				// depends on how Question compares for equality.
				QList.Remove(qu);
			}
			DisplayLists();

		}//Initialize

		//--------------------------------------------
		private void DisplayLists()
		{
			lstQList.Items.Clear();
			// BeginUpdate and EndUpdate hold back redrawing while the list is refilled.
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

		//--------------------------------------------
		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			foreach (Question q in QList)
			{
				Questions.Add(q);
			}
			// Every item has moved, so QList is replaced with an empty list instead of being
			// cleared item by item.
			QList = new ArrayList();
			DisplayLists();
			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;
			MakeDirty();
		}

		//--------------------------------------------
		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (lstQList.SelectedItems.Count == 0)
				return;
			// Moved items are remembered so they can be selected again in the target list after
			// the redraw.
			List<Question> ToSelect = new List<Question>(lstQList.SelectedItems.Count);
			foreach (Question q in lstQList.SelectedItems)
			{
				Questions.Add(q);
				QList.Remove(q);
				ToSelect.Add(q);
			}
			DisplayLists();
			MakeDirty();
			// Setting SelectedIndex to -1 clears any old selection before the moved items are
			// reselected.
			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;
			foreach (Question q in ToSelect)
			{
				lstQuestions.SelectedItems.Add(q);
			}
		}

		//--------------------------------------------
		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if (lstQuestions.SelectedItems.Count == 0)
				return;
			// Same steps as butAdd_Click in the other direction, reselecting the moved items in
			// lstQList.
			List<Question> ToSelect = new List<Question>(lstQuestions.SelectedItems.Count);
			foreach (Question q in lstQuestions.SelectedItems)
			{
				QList.Add(q);
				Questions.Remove(q);
				ToSelect.Add(q);
			}
			DisplayLists();
			MakeDirty();
			lstQuestions.SelectedIndex = -1;
			lstQList.SelectedIndex = -1;
			foreach (Question q in ToSelect)
			{
				lstQList.SelectedItems.Add(q);
			}
		}

		//--------------------------------------------
		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			foreach (Question q in Questions)
			{
				QList.Add(q);
			}
			Questions = new ArrayList();
			DisplayLists();
			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;
			MakeDirty();
		}

		//--------------------------------------------
		private void butEdit_Click(object sender, System.EventArgs e)
		{
			if (lstQuestions.SelectedItem != null)
			{
				// Initialize below rebuilds both lists from the database, so pending moves are
				// either saved here or lost.
				CheckDirty();
				frmWrappingAnswers frm = new frmWrappingAnswers(iWrapID, ((Question)lstQuestions.SelectedItem).QuestionID, m_AO);
				frm.ShowDialog(this);
				frm.Dispose();
				Initialize();
			}

		}

		//--------------------------------------------
		private void butAddQuestion_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			Question q = new Question();
			// A newly constructed Question supplies the ID passed to the answers form, in place of
			// an existing question's ID.
			frmWrappingAnswers frm = new frmWrappingAnswers(iWrapID, q.QuestionID, m_AO);
			frm.ShowDialog(this);
			frm.Dispose();
			Initialize();
	
		}

		//--------------------------------------------
		private void SaveWrappingQuestions()
		{
			//Questions in QOrig but not in Questions need to be deleted
			string sSQL = "";
			// Example: if two original questions were removed, the text ends in " @Q0,  @Q1, ",
			// the trailing ", " is cut and ")" closes the list. If nothing was removed, exe stays
			// false and no delete runs.
			bool exe = false;
			List<Guid> toDelete = new List<Guid>();
			sSQL = "delete from WrapToQuestions where WrapID = @WrapID" +
				" and QuestionID in (";
			foreach (Question q in QOrig)
			{
				if (!Questions.Contains(q))
				{
					exe = true;
					sSQL += " @Q" + toDelete.Count.ToString() + ", ";
					toDelete.Add(q.QuestionID);
				}//if
			}//foreach
			using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
			{
				if (exe) // then we have something to do
				{
					using (SqlCommand disp = new SqlCommand(sSQL.Remove(sSQL.Length - 2, 2) + ")", conn))
					{
						disp.CommandType = System.Data.CommandType.Text;
						disp.Parameters.AddWithValue("@WrapID", iWrapID);
						for (int i = 0; i < toDelete.Count; i++)
							disp.Parameters.AddWithValue("@Q" + i.ToString(), toDelete[i]);
						disp.ExecuteNonQuery();
					}
				}
				sSQL = "insert into WrapToQuestions (WrapID, QuestionID) values (@WrapID, @QuestionID)";
				// Each newly linked question gets its own insert on the shared connection.
				foreach (Question q in Questions)
				{
					if (!QOrig.Contains(q))
					{
						using (SqlCommand disp = new SqlCommand(sSQL, conn))
						{
							disp.CommandType = System.Data.CommandType.Text;
							disp.Parameters.AddWithValue("@WrapID", iWrapID);
							disp.Parameters.AddWithValue("@QuestionID", q.QuestionID);
							disp.ExecuteNonQuery();
						}
					}//if new
				}//foreach
			}
			// The snapshot becomes a copy of the current set, so the next save sends only later
			// changes.
			QOrig = new ArrayList(Questions);
			MessageBox.Show("Wrapping Questions saved", "Saved");
			bDirty = false;

		}//SaveWrappingQuestions

		//--------------------------------------------
		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveWrappingQuestions();
		}//Save

		//--------------------------------------------
		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Setting DialogResult closes the modal form; the result is OK even though this is the
			// Cancel button.
			this.DialogResult = DialogResult.OK;
		}

		//--------------------------------------------
		private void MakeDirty()
		{
			bDirty = true;
		}

		//--------------------------------------------
		private void CheckDirty()
		{
			if (bDirty)
			{
				// Answering No clears the flag, so the moves stay on screen but are not prompted
				// for again.
				if (MessageBox.Show("Save associated wrapping questions?", "Save",
					MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveWrappingQuestions();
				}
				else
					bDirty = false;
			}
		}

	}
}
