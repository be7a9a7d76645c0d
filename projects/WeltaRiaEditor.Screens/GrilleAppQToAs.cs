/*
 * Lets the user choose which answers belong to one question under a given iGAI value. Initialize
 * reads every answer from GrilleAppAnswer and the answers already linked to the question, then
 * takes the linked ones out of the available list, so each answer appears in only one of the two
 * list boxes. The move buttons shift Answer objects between the in-memory lists and redraw both
 * boxes. Save replaces the question's stored links inside one transaction. Creating or editing an
 * answer opens GrilleAppAnswer and then reloads everything from the database, so moves not yet
 * saved are rebuilt from stored data.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;

using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.EditorClassLibrary;

using CommonUI;
using WebServicesCommon;

namespace WeltaRiaEditor
{
	public class GrilleAppQToAs : System.Windows.Forms.Form
	{
		private int iGAI;
		private Question oQuestion;
		private EditorAppObject m_AO;

		/// <summary>
		/// Answers still available to assign; fills lstAnswerList.
		/// </summary>
		private AnswerList AnswerList;
		/// <summary>
		/// Answers currently assigned to the question; fills lstAnswers and is what gets saved.
		/// </summary>
		private AnswerList Answers;
		/// <summary>
		/// Filled at load with the same Answer objects as Answers.
		/// </summary>
		private AnswerList AOrig;

		/// <summary>
		/// Set by any move between lists and cleared after a save or when the user declines to save
		/// in CheckDirty.
		/// </summary>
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
		private System.Windows.Forms.Button butAddAnswer;
		private System.Windows.Forms.ListBox lstAnswerList;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GrilleAppQToAs(Question oQ, int gai, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			oQuestion = oQ;
			iGAI = gai;
			m_AO = AO;
			if (m_AO != null && m_AO.AppIcon != null)
			{
				this.Icon = m_AO.AppIcon;
			}
			// Initialize uses m_AO and oQuestion, so they must be assigned before this call.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrilleAppQToAs));
			this.butAddAnswer = new System.Windows.Forms.Button();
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
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// butAddAnswer
			// 
			resources.ApplyResources(this.butAddAnswer, "butAddAnswer");
			this.butAddAnswer.Name = "butAddAnswer";
			this.butAddAnswer.Click += new System.EventHandler(this.butAddAnswer_Click);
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
			// 
			// lstAnswerList
			// 
			resources.ApplyResources(this.lstAnswerList, "lstAnswerList");
			this.lstAnswerList.Name = "lstAnswerList";
			this.lstAnswerList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			// 
			// GrilleAppQToAs
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butAddAnswer);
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
			this.Name = "GrilleAppQToAs";
			this.ShowInTaskbar = false;
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Runs at construction and again after the answer editor closes, each time rebuilding both
		/// lists from the database.
		/// </summary>
		private void Initialize()
		{
			AnswerList = new AnswerList();

			lstAnswerList.Items.Clear();
			lstAnswers.Items.Clear();

			string strQ = "select AnswerID, DisplayName from GrilleAppAnswer order by DisplayName";
			using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand cmd = new SqlCommand(strQ, conn))
				{
					cmd.CommandType = CommandType.Text;
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						while (rdr.Read())
						{
							Answer A = new Answer();
							A.AnswerID = rdr.GetGuid(0);
							A.DisplayName = rdr.GetString(1);
							AnswerList.Add(A);
						}
						rdr.Close();
					}
				}
				// Sized to the full answer count, since the linked answers are a subset of all
				// answers.
				Answers = new AnswerList(AnswerList.Count);
				AOrig = new AnswerList(AnswerList.Count);

				strQ = "select GrilleAppQuestionToAnswer.AnswerID, GrilleAppAnswer.DisplayName from GrilleAppQuestionToAnswer"
					+ " inner join GrilleAppAnswer on GrilleAppQuestionToAnswer.AnswerID = GrilleAppAnswer.AnswerID where GAI = @GAI"
					+ " and GrilleAppQuestionToAnswer.QuestionID = @QuestionID"
					+ " order by GrilleAppAnswer.DisplayName";
				using (SqlCommand cmd = new SqlCommand(strQ, conn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@GAI", iGAI);
					cmd.Parameters.AddWithValue("@QuestionID", oQuestion.QuestionID.ToString());
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						while (rdr.Read())
						{
							Answer A = new Answer();
							A.AnswerID = rdr.GetGuid(0);
							A.DisplayName = rdr.GetString(1);
						    Answers.Add(A);
							AOrig.Add(A);
						}
						rdr.Close();
					}
				}
			}

			// Linked answers are separate Answer instances from those read by the first query, so
			// they are removed from the available list by ID rather than by reference.
			foreach (Answer A in Answers)
			{
				AnswerList.RemoveByID(A.AnswerID);
			}

			DisplayLists();
		}

		/// <summary>
		/// The list boxes hold the Answer objects themselves, which is what lets the move handlers
		/// cast selected items back to Answer and reselect them.
		/// </summary>
		private void DisplayLists()
		{
			lstAnswerList.Items.Clear();
			lstAnswers.Items.Clear();
			
			lstAnswerList.BeginUpdate();
			foreach (Answer A in AnswerList)
			{
				lstAnswerList.Items.Add(A);
			}
			lstAnswerList.EndUpdate();

			lstAnswers.BeginUpdate();
			foreach (Answer A in Answers)
			{
				lstAnswers.Items.Add(A);
			}
			lstAnswers.EndUpdate();
		}

		private void CheckDirty()
		{
			if (bDirty == true)
			{
				if (MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveGrilleAppQuestionToAnswer();
				}
				else
				{
					bDirty = false;
				}
			}
		}

		private void MakeDirty()
		{
			bDirty = true;
		}

		/// <summary>
		/// Deletes every stored link for this iGAI and question, then inserts one row per assigned
		/// answer. For example, with three stored links and one answer moved back, three rows are
		/// deleted and two inserted. If any statement throws, Commit is not reached and disposing
		/// the transaction rolls the delete back.
		/// </summary>
		private void SaveGrilleAppQuestionToAnswer()
		{
			string strQ = "delete from GrilleAppQuestionToAnswer where GAI = @GAI"
				+ " and QuestionID = @QuestionID";
			using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
			using (SqlTransaction tran = conn.BeginTransaction())
			{
				using (SqlCommand cmd = new SqlCommand(strQ, conn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@GAI", iGAI);
					cmd.Parameters.AddWithValue("@QuestionID", oQuestion.QuestionID.ToString());
					cmd.Transaction = tran;
					cmd.ExecuteNonQuery();
				}
				strQ = "insert into GrilleAppQuestionToAnswer (GAI,QuestionID,AnswerID) values("
					+ "@GAI,@QuestionID,@AnswerID)";
				foreach (Answer A in Answers)
				{
					using (SqlCommand cmd = new SqlCommand(strQ, conn))
					{
						cmd.CommandType = CommandType.Text;
						cmd.Parameters.AddWithValue("@GAI", iGAI);
						cmd.Parameters.AddWithValue("@QuestionID", oQuestion.QuestionID.ToString());
						cmd.Parameters.AddWithValue("@AnswerID", A.AnswerID.ToString());
						cmd.Transaction = tran;
						cmd.ExecuteNonQuery();
					}
				}
				tran.Commit();
			}
			bDirty = false;
		}

		/// <summary>
		/// Moves every available answer to the assigned list, leaving the available list empty.
		/// </summary>
		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			MakeDirty();
			foreach (Answer A in AnswerList)
			{								
				Answers.Add(A);
			}
			AnswerList.Clear();
			DisplayLists();
			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (lstAnswerList.SelectedItems.Count > 0)
			{
				List<Answer> selectedAnswers = new List<Answer>(lstAnswerList.SelectedItems.Count);
				// The loop enumerates the list box selection but changes only the backing lists,
				// so the collection being enumerated stays unchanged until DisplayLists rebuilds
				// the boxes.
				foreach (Answer A in lstAnswerList.SelectedItems)
				{
					Answers.Add(A);
					AnswerList.Remove(A);
					selectedAnswers.Add(A);
				}
				DisplayLists();
				bDirty = true;
				// Clears the selection left over from the rebuild, then selects the moved answers
				// in the target box. This works because the same objects were added to it.
				lstAnswerList.SelectedIndex = -1;
				lstAnswers.SelectedIndex = -1;
				foreach (Answer A in selectedAnswers)
				{
					lstAnswers.SelectedItems.Add(A);
				}
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if (lstAnswers.SelectedItems.Count > 0)
			{
				List<Answer> selectedAnswers = new List<Answer>(lstAnswers.SelectedItems.Count);
				// The same pattern as butAdd_Click, in the opposite direction.
				foreach (Answer A in lstAnswers.SelectedItems)
				{
					AnswerList.Add(A);
					Answers.Remove(A);
					selectedAnswers.Add(A);
				}
				DisplayLists();
				bDirty = true;
				lstAnswerList.SelectedIndex = -1;
				lstAnswers.SelectedIndex = -1;
				foreach (Answer A in selectedAnswers)
				{
					lstAnswerList.SelectedItems.Add(A);
				}
			}
		}

		/// <summary>
		/// Returns every assigned answer to the available list.
		/// </summary>
		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			MakeDirty();
			foreach (Answer A in Answers)
			{
				AnswerList.Add(A);
			}
			Answers.Clear();
			DisplayLists();
			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;
		}

		private void butAddAnswer_Click(object sender, System.EventArgs e)
		{
			Answer A = new Answer();
			// Guid.Empty marks the answer as new for the editor dialog.
			A.AnswerID = Guid.Empty;
			GrilleAppAnswer A1 = new GrilleAppAnswer(iGAI, oQuestion.QuestionID, A, m_AO);
			A1.ShowDialog(this);
			// Reloading picks up the new answer but rebuilds both lists from stored data.
			Initialize();
		}

		private void butEdit1_Click(object sender, System.EventArgs e)
		{
			Answer A;
			// With no assigned answer selected, this behaves like butAddAnswer_Click.
			if (lstAnswers.SelectedItem != null)
			{
				A = (Answer)lstAnswers.SelectedItem;
			}
			else
			{
				A = new Answer();
				A.AnswerID = Guid.Empty;
			}
			GrilleAppAnswer A1 = new GrilleAppAnswer(iGAI, oQuestion.QuestionID, A, m_AO);
			A1.ShowDialog(this);
			Initialize();
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
			SaveGrilleAppQuestionToAnswer();
			this.Cursor = System.Windows.Forms.Cursors.Default;
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes a modally shown form, and nothing is saved.
			this.DialogResult = DialogResult.OK;
		}
	}
}
