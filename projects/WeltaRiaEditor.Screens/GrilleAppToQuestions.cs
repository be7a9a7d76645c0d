/*
 * Lets the user pick which questions are attached to one grille app, identified by an integer id.
 * Initialize loads every question and the attached ones from the database, then drops the attached
 * ones from the full list, giving two lists: available and attached. The add and remove buttons
 * move Question objects between these two in-memory lists, redraw both list boxes through
 * DisplayLists, and set bDirty. Only SaveGrilleAppQuestions writes the database; it replaces the
 * grille's link rows with the current attached list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Form to retrieve all grille app questions and choose which ones will be added/removed to the chosen
	/// grille app
	/// </summary>
	public class GrilleAppToQuestions : System.Windows.Forms.Form
	{
		private WeltaRiaEditor.EditorAppObject m_AO;
		private int iGAI;
		/// <summary>
		/// Questions not attached to the grille, shown in lstQList; the add buttons move items out
		/// of it and the remove buttons move them back.
		/// </summary>
		private System.Collections.ArrayList QList;
		private System.Collections.ArrayList Questions;  // this is the current list of questions attached to the grille
		private System.Collections.ArrayList QOrig;// this is the original list of questions attached to the grille
		/// <summary>
		/// Set by the add and remove buttons; cleared by a save, or when the user declines to save
		/// in CheckDirty.
		/// </summary>
		private bool bDirty;
		private System.Windows.Forms.Button butAddQuestion;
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
		private System.Windows.Forms.ListBox lstQuestions;
		private System.Windows.Forms.ListBox lstQList;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GrilleAppToQuestions(int gai, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this.iGAI = gai;
			this.m_AO = AO;

			if(this.m_AO != null && this.m_AO.AppIcon != null)
			{
				this.Icon = this.m_AO.AppIcon;
			}
			// m_AO must already be set here, because Initialize opens its connection through m_AO.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrilleAppToQuestions));
			this.butAddQuestion = new System.Windows.Forms.Button();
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
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// butAddQuestion
			// 
			resources.ApplyResources(this.butAddQuestion, "butAddQuestion");
			this.butAddQuestion.Name = "butAddQuestion";
			this.butAddQuestion.Click += new System.EventHandler(this.butAddQuestion_Click);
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
			// GrilleAppToQuestions
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butAddQuestion);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSave);
			this.Controls.Add(this.butEdit2);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lstQuestions);
			this.Controls.Add(this.lstQList);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "GrilleAppToQuestions";
			this.ShowInTaskbar = false;
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
		/// <summary>
		/// Set up the lists of questions.
		/// </summary>
		private void Initialize()
		{
			// Both queries share one connection. GetGuid and GetString require the first column to
			// be a uniqueidentifier and the second a non-null string, or the read throws.
			this.QList = new System.Collections.ArrayList();
			this.QOrig = new System.Collections.ArrayList();
			this.Questions = new System.Collections.ArrayList();

			this.lstQList.Items.Clear();
			this.lstQuestions.Items.Clear();

			string sQuery = "select QuestionID, DisplayName from GrilleAppQuestion order by DisplayName";
			Question ques;

			using (var con = this.m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand cmd = new SqlCommand(sQuery, con))
				{
					cmd.CommandType = CommandType.Text;
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							ques = new Question();
							ques.QuestionID = dr.GetGuid(0);
							ques.DisplayName = dr.GetString(1);
							this.QList.Add(ques);
						}
						dr.Close();
					}
				}
				sQuery = "select GrilleAppToQuestion.QuestionID, GrilleAppQuestion.DisplayName "
					+ "from GrilleAppToQuestion inner join GrilleAppQuestion on GrilleAppToQuestion.QuestionID = GrilleAppQuestion.QuestionID "
					+ "where GrilleAppToQuestion.GAI = @GAI order by GrilleAppQuestion.DisplayName";
				using (SqlCommand cmd = new SqlCommand(sQuery, con))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@GAI", this.iGAI);
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							ques = new Question();
							ques.QuestionID = dr.GetGuid(0);
							ques.DisplayName = dr.GetString(1);
							this.Questions.Add(ques);
							// The same object goes into both Questions and QOrig, so the two lists
							// hold shared references, not copies.
							this.QOrig.Add(ques);
						}
						dr.Close();
					}
				}
			}

			foreach (Question q in Questions)
			{
				// ArrayList.Remove matches with Equals, removes only the first match and ignores a
				// question it does not find.
				this.QList.Remove(q);
			}

			DisplayLists();
		}

		/// <summary>
		/// Display current lists in respective list boxes.
		/// </summary>
		private void DisplayLists()
		{
			// Both boxes are cleared and refilled on every call, so any selection is lost; callers
			// that want to keep a selection must save it before calling and set it again after.
			this.lstQList.Items.Clear();
			this.lstQuestions.Items.Clear();

			this.lstQList.BeginUpdate();
			foreach (Question q in QList)
			{
				this.lstQList.Items.Add(q);
			}
			this.lstQList.EndUpdate();

			this.lstQuestions.BeginUpdate();
			foreach (Question q in Questions)
			{
				this.lstQuestions.Items.Add(q);
			}
			this.lstQuestions.EndUpdate();
		}

		/// <summary>
		/// Check whether the attached lists need to be updated.
		/// </summary>
		private void CheckDirty()
		{
			if (this.bDirty == true)
			{
				// On No the flag is cleared, but the lists keep the unsaved moves until something
				// reloads them.
				if (MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveGrilleAppQuestions();
				}
				else
				{
					this.bDirty = false;
				}
			}
		}

		/// <summary>
		/// Set the lists to dirty so we can check when exiting form
		/// </summary>
		private void MakeDirty()
		{
			this.bDirty = true;
		}

		/// <summary>
		/// Save the list of questions that are assigned to that specific grille app.
		/// </summary>
		private void SaveGrilleAppQuestions()
		{
			// Deletes every link row for the grille, then inserts one row per attached question.
			// If Questions is empty, the grille is left with no rows.
			string sSQL = "delete from GrilleAppToQuestion where GAI = @GAI";
			using (SqlConnection con = this.m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand cmd = new SqlCommand(sSQL, con))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@GAI", this.iGAI);
					cmd.ExecuteNonQuery();
				}

				sSQL = "insert into GrilleAppToQuestion (GAI,QuestionID) values(@GAI,@QuestionID)";
				foreach (Question q in this.Questions)
				{
					using (SqlCommand cmd = new SqlCommand(sSQL, con))
					{
						cmd.CommandType = CommandType.Text;
						cmd.Parameters.AddWithValue("@GAI", this.iGAI);
						cmd.Parameters.AddWithValue("@QuestionID", q.QuestionID);
						cmd.ExecuteNonQuery();
					}
				}
			}
			this.bDirty = false;
		}

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			foreach (Question q in QList)
			{
				Questions.Add(q);
			}
			// The list is replaced after the loop rather than cleared during it, because changing
			// an ArrayList while enumerating it throws.
			this.QList = new System.Collections.ArrayList();
			DisplayLists();

			this.lstQList.SelectedIndex = -1;
			this.lstQuestions.SelectedIndex = -1;
			MakeDirty();
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (this.lstQList.SelectedItems.Count > 0)
			{
				// The selected questions are copied first, because DisplayLists clears lstQList
				// and its selection. After the move they are selected again in lstQuestions.
				List<Question> oSelected = new List<Question>(this.lstQList.SelectedItems.Count);
				foreach (Question q in this.lstQList.SelectedItems)
				{
					Questions.Add(q);
					QList.Remove(q);
					oSelected.Add(q);
				}
				DisplayLists();

				MakeDirty();
				// With MultiExtended selection, an index of -1 clears every selection before the
				// moved items are selected again.
				this.lstQList.SelectedIndex = -1;
				this.lstQuestions.SelectedIndex = -1;
				foreach (Question q in oSelected)
				{
					this.lstQuestions.SelectedItems.Add(q);
				}
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if (this.lstQuestions.SelectedItems.Count > 0)
			{
				// Same pattern as butAdd_Click, in the other direction: the moved items end up
				// selected in lstQList.
				List<Question> oSelected = new List<Question>(this.lstQuestions.SelectedItems.Count);
				foreach (Question q in this.lstQuestions.SelectedItems)
				{
					QList.Add(q);
					Questions.Remove(q);
					oSelected.Add(q);
				}
				DisplayLists();

				MakeDirty();
				this.lstQuestions.SelectedIndex = -1;
				this.lstQList.SelectedIndex = -1;
				foreach (Question q in oSelected)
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
			this.Questions = new System.Collections.ArrayList();
			DisplayLists();

			this.lstQList.SelectedIndex = -1;
			this.lstQuestions.SelectedIndex = -1;
			MakeDirty();
		}

		private void butEdit2_Click(object sender, System.EventArgs e)
		{
			// Runs before the editor opens. Initialize reloads both lists from the database
			// afterwards, so moves the user chose not to save are lost. For example, if three
			// questions were added and the user answers No, they reappear as available.
			CheckDirty();
			if (this.lstQuestions.SelectedItem != null)
			{
				GrilleAppQToAs gaq = new GrilleAppQToAs((Question)this.lstQuestions.SelectedItem, this.iGAI, this.m_AO);
				gaq.ShowDialog(this);
				Initialize(); // refresh list
			}
		}

		private void butAddQuestion_Click(object sender, System.EventArgs e)
		{
			// Opens the editor with a Question whose ID is Guid.Empty. The lists here are not
			// reloaded afterwards.
			GrilleAppQToAs frmGrilleAppQuestion = new GrilleAppQToAs(new Question() { QuestionID = Guid.Empty }, this.iGAI, this.m_AO);
			frmGrilleAppQuestion.ShowDialog(this);
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			// The wait cursor is shown only for the duration of the synchronous save.
			this.Cursor = Cursors.WaitCursor;
			SaveGrilleAppQuestions();

			this.Cursor = Cursors.Default;
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes a modal form. It does not check bDirty, so unsaved moves
			// are dropped.
			this.DialogResult = DialogResult.OK;
		}
	}
}
