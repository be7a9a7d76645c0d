/*
 * Lets the user assign questions to one grille pattern, identified by the integer passed to the
 * constructor, by moving them between two lists. Initialize loads every question and the pattern's
 * current links from the database. It fills the QList pool and the Questions assignment list, and
 * DisplayLists copies both into the list boxes. The add and remove handlers move entries between
 * the two ArrayLists, redraw, and set bDirty, which SaveGrilleAppQuestions clears after rewriting
 * the link rows. Opening the question editor first offers to save pending moves, then reloads
 * everything from the database.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;

namespace WeltaRiaEditor
{
	public class GrillePatternToQuestions : System.Windows.Forms.Form
	{
		/// <summary>
		/// Pattern key used in every WHERE clause and INSERT against GrillePatternToQuestion; fixed
		/// for the life of the form.
		/// </summary>
		int			iGAI;
		EditorAppObject m_AO;
		/// <summary>
		/// Questions not linked to the pattern, shown in lstQList; Questions holds the linked ones
		/// shown in lstQuestions, and the move handlers keep each moved entry in only one of the
		/// two.
		/// </summary>
		ArrayList	QList;
		ArrayList	Questions;

		ArrayList	QOrig;

		/// <summary>
		/// Set by each of the four move handlers and cleared by a save or by answering No to the
		/// prompt in CheckDirty.
		/// </summary>
		bool		bDirty;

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

		public GrillePatternToQuestions(int gpi, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			iGAI = gpi;
			m_AO = AO;

			if(m_AO != null && m_AO.AppIcon != null)
				this.Icon = m_AO.AppIcon;

			// Initialize opens its connection through m_AO, so it must run after the assignment
			// above.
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrillePatternToQuestions));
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
            this.lstQuestions.DoubleClick += new System.EventHandler(this.butRemove_Click);
            // 
            // lstQList
            // 
            resources.ApplyResources(this.lstQList, "lstQList");
            this.lstQList.Name = "lstQList";
            this.lstQList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstQList.DoubleClick += new System.EventHandler(this.butAdd_Click);
            // 
            // GrillePatternToQuestions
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
            this.Name = "GrillePatternToQuestions";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		private void Initialize()
		{
			SqlConnection	Conn = null;
			SqlCommand		Command = null;
			SqlDataReader	Reader = null;

			string			strSQL;

			// Fresh lists on each call, so reloading after the editor dialog discards any unsaved
			// moves.
			QList = new ArrayList();
			QOrig = new ArrayList();
			Questions = new ArrayList();

			lstQList.Items.Clear();
			lstQuestions.Items.Clear();


			strSQL = "select QuestionID, DisplayName from GrillePatternQuestion order by DisplayName";

			Question q;

			// Both queries share one connection; the first reader is closed before the second
			// command runs because a connection without multiple active result sets allows only
			// one open reader.
			using (Conn = m_AO.GetOpenBrandPPConnection())
			{
				Command = new SqlCommand(strSQL,Conn);
				Command.CommandType = System.Data.CommandType.Text;

				Reader = Command.ExecuteReader();

				while(Reader.Read())
				{
					q = new Question();
					q.QuestionID = Reader.GetGuid(0);
					q.DisplayName = Reader.GetString(1);
					QList.Add(q);
				}
				Reader.Close();

				// Returns only the questions linked to this pattern, taking names from the
				// question table, sorted by name.
				strSQL = "select GrillePatternToQuestion.QuestionID, GrillePatternQuestion.DisplayName " +
					"from GrillePatternToQuestion inner join GrillePatternQuestion on " +
					"GrillePatternToQuestion.QuestionID = GrillePatternQuestion.QuestionID " +
					"where GrillePatternToQuestion.GPI = " + iGAI.ToString() + " order by GrillePatternQuestion.DisplayName";


				Command = new SqlCommand(strSQL, Conn);
				Command.CommandType = System.Data.CommandType.Text;

				Reader = Command.ExecuteReader();

				while (Reader.Read())
				{
					q = new Question();
					q.QuestionID = Reader.GetGuid(0);
					q.DisplayName = Reader.GetString(1);
					Questions.Add(q);
					QOrig.Add(q);
				}
				Reader.Close();
			}

			// Takes assigned questions out of the pool; ArrayList.Remove matches with Equals, and
			// these Question objects are separate instances from those read by the first query.
			foreach (Question item in Questions)
			{
				QList.Remove(item);
			}

			DisplayLists();

		}

		/// <summary>
		/// Rebuilds both list boxes from the ArrayLists, which also drops any selection;
		/// BeginUpdate and EndUpdate hold off repainting while items are added.
		/// </summary>
		private void DisplayLists()
		{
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
		#region private methods
		/// <summary>
		///	Check to see if the user has made changes to the record and save current record before proceeding 
		/// </summary>
		private void CheckDirty()
		{
			// Answering No only clears the flag; the moves stay in memory until the next
			// Initialize reloads from the database.
			if(bDirty)
			{
				if(MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
					SaveGrilleAppQuestions();
				else
					bDirty = false;
			}
		}

		/// <summary>
		/// called whenever user makes a change so we can check if they want to save when continuing on.
		/// </summary>
		private void MakeDirty()
		{
			bDirty = true;
		}

		private void SaveGrilleAppQuestions()
		{
			SqlConnection Conn = null;
			SqlCommand Command = null;

			string strSQL;

			// Replaces the pattern's links wholesale: delete every row for the pattern, then
			// insert one row per entry in Questions, all in one transaction.
			strSQL = "delete from GrillePatternToQuestion where GPI = " + (iGAI).ToString();

			using (Conn = m_AO.GetOpenBrandPPConnection())
			using (SqlTransaction Trans = Conn.BeginTransaction())
			{
				Command = new SqlCommand(strSQL, Conn, Trans);
				Command.CommandType = CommandType.Text;
				Command.ExecuteNonQuery();

				strSQL = "insert into GrillePatternToQuestion (GPI,QuestionID) values(" + (iGAI).ToString() + ",'";

				foreach (Question q in Questions)
				{
					Command = new SqlCommand(strSQL + q.QuestionID.ToString() + "')", Conn, Trans);
					Command.CommandType = CommandType.Text;
					Command.ExecuteNonQuery();
				}
				// If any insert throws, Commit is never reached, disposing the transaction rolls
				// back the delete as well, and bDirty stays set.
				Trans.Commit();
			}

			bDirty = false;
		}
		#endregion

		#region events
		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			foreach (Question q in QList)
			{
				Questions.Add(q);
			}

			// Every pool entry now sits in Questions, so the pool starts over empty.
			QList = new ArrayList();

			DisplayLists();

			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;

			MakeDirty();
		}

		/// <summary>
		/// Also runs on a double-click in lstQList.
		/// </summary>
		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if(lstQList.SelectedItems.Count == 0)
				return;

			// Remembers the moved items because DisplayLists clears the list boxes and their
			// selection; they are selected again in the target list below.
			System.Collections.Generic.List<Question> objList = new System.Collections.Generic.List<Question>(lstQList.SelectedItems.Count); 

			foreach (Question q in lstQList.SelectedItems)
			{
				Questions.Add(q);
				QList.Remove(q);
				objList.Add(q);
			}

			DisplayLists();
			MakeDirty();

			lstQList.SelectedIndex = -1;
			lstQuestions.SelectedIndex = -1;

			// With MultiExtended selection, adding to SelectedItems highlights each moved question
			// in the assigned list.
			foreach (var item in objList)
			{
				lstQuestions.SelectedItems.Add(item);
			}
		}

		/// <summary>
		/// Mirror of butAdd_Click that moves selected assigned questions back to the pool; also
		/// runs on a double-click in lstQuestions.
		/// </summary>
		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if (lstQuestions.SelectedItems.Count == 0)
				return;

			System.Collections.Generic.List<Question> objList = new System.Collections.Generic.List<Question>(lstQuestions.SelectedItems.Count); 

			foreach (Question q in lstQuestions.SelectedItems)
			{
				QList.Add(q);
				Questions.Remove(q);
				objList.Add(q);
			}

			DisplayLists();
			MakeDirty();

			lstQuestions.SelectedIndex = -1;
			lstQList.SelectedIndex = -1;

			foreach (var item in objList)
			{
				lstQList.SelectedItems.Add(item);
			}
		}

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

		private void butEdit2_Click(object sender, System.EventArgs e)
		{
			// Offers to save first because Initialize below reloads both lists from the database
			// and would drop unsaved moves.
			CheckDirty();
			if (this.lstQuestions.SelectedItem == null)
				return;

			// The editor gets the selected question and the pattern key; after it closes, the
			// lists are reloaded to show its changes.
			GrillePatternQuestion frmGPQ = new GrillePatternQuestion((Question)this.lstQuestions.SelectedItem,iGAI, m_AO);
			frmGPQ.ShowDialog(this);

			Initialize();
		}

		private void butAddQuestion_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Starts the editor with a Question whose QuestionID is Guid.Empty instead of a
			// selected one, then reloads the lists.
			GrillePatternQuestion frmGPQ = new GrillePatternQuestion(new Question() { QuestionID = Guid.Empty }, iGAI, m_AO);

			frmGPQ.ShowDialog(this);
			Initialize();
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			SaveGrilleAppQuestions();
			this.Cursor = Cursors.Default;
		}
		#endregion

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the modal dialog; nothing is saved and CheckDirty is not
			// consulted, so unsaved moves are dropped.
			this.DialogResult = DialogResult.OK;
		}
	}
}
