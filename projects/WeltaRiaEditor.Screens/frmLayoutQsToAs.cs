/*
 * A modal dialog that links answers to one question within one window set, keyed by the window set
 * ID and the question's QuestionID. Initialize reads every LayoutAnswers row into the available
 * list and the answers already linked for this pair into the assigned list, then strips the linked
 * ones from the available list by ID. The move buttons shift Answer objects between the two
 * in-memory lists, redraw both boxes through DisplayLists and mark the form dirty. Nothing reaches
 * the database until save, which replaces all links for the pair. Opening the answer editor first
 * offers to save pending moves, then reloads everything.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	public class frmLayoutQsToAs : Form
	{
		/// <summary>
		/// Used together with the question's QuestionID as the key for loading, deleting and
		/// inserting links.
		/// </summary>
		private int iWindowSetID;
		private Question iWindowQuestion;
        private EditorAppObject m_AO;
		/// <summary>
		/// Available answers: every LayoutAnswers row except those currently assigned. The field
		/// shares its name with its type, so "new AnswerList()" means the type and
		/// "AnswerList.Count" means this field.
		/// </summary>
		private AnswerList AnswerList;
		/// <summary>
		/// Assigned answers; this list alone decides which rows SaveLayoutQsToAs inserts.
		/// </summary>
		private AnswerList Answers;
		/// <summary>
		/// Receives the same Answer instances as Answers when loading, so it records the assignment
		/// as it was read.
		/// </summary>
		private AnswerList AOrig;
		/// <summary>
		/// Set by every move button; cleared by a save, or when the user declines the save prompt
		/// in CheckDirty.
		/// </summary>
		private bool bDirty;

        #region private windows forms controls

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
		private Button button1;

        private System.ComponentModel.Container components = null;
        #endregion

        /// <summary>
        /// The fields must be set before Initialize runs, because its queries use the window set,
        /// the question and the connection from m_AO.
        /// </summary>
        public frmLayoutQsToAs(Question oWQ, int WindowSetID, EditorAppObject AO)
		{
			InitializeComponent();

			iWindowQuestion		= oWQ;
			iWindowSetID		= WindowSetID;
            m_AO = AO;
            if ( (m_AO != null) && (m_AO.AppIcon != null) )
            {
                this.Icon = m_AO.AppIcon;
            }


			Initialize();

			// Set after loading, so the freshly read state counts as unchanged.
			bDirty = false;
		}




		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// This method is required for Forms Designer support.
		/// Do not change the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLayoutQsToAs));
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
            this.button1 = new System.Windows.Forms.Button();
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
            // button1
            // 
            resources.ApplyResources(this.button1, "button1");
            this.button1.Name = "button1";
            this.button1.Click += new System.EventHandler(this.butEdit1_Click);
            // 
            // frmLayoutQsToAs
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lstAnswers);
            this.Controls.Add(this.lstAnswerList);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEdit1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmLayoutQsToAs";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}

        #region forms code
        /// <summary>
        /// Each entry's text is built as "DisplayName - FloatValue - StringValue", with "null" for
        /// a missing column. For example, name "Width", float 2.5 and no string give "Width - 2.5 -
        /// null".
        /// </summary>
        private void Initialize()
		{
			lstAnswerList.Items.Clear();
			lstAnswers.Items.Clear();

			AnswerList							= new AnswerList();

			string SQL							= "select AnswerID, DisplayName, FloatValue, StringValue from LayoutAnswers";
			Answer answer;
			string displayString, sFV;

            using (SqlConnection cnn = m_AO.GetOpenBrandPPConnection())
            {

                using (SqlCommand cmd = new SqlCommand(SQL, cnn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            if (dr.IsDBNull(2))
                            {
                                sFV = "null";
                            }
                            else
                            {
                                // GetDouble only succeeds if FloatValue is stored as a SQL float.
                                double iTemp = dr.GetDouble(2);
                                sFV = iTemp.ToString();
                            }
                            if (dr.IsDBNull(3))
                            {
                                displayString = "null";
                            }
                            else
                            {
                                displayString = dr.GetString(3);
                            }

                            answer = new Answer();
                            answer.AnswerID = dr.GetGuid(0);
                            answer.DisplayName = dr.GetString(1) + " - " + sFV + " - " + displayString;

                            AnswerList.Add(answer);
                        }
                        dr.Close();
                    }
                }

                SQL = "select LayoutQuestionsToAnswers.AnswerID, LayoutAnswers.DisplayName, LayoutAnswers.FloatValue, LayoutAnswers.StringValue from LayoutQuestionsToAnswers inner join LayoutAnswers on LayoutQuestionsToAnswers.AnswerID = LayoutAnswers.AnswerID where LayoutQuestionsToAnswers.WindowSetID = @WindowSetID and LayoutQuestionsToAnswers.QuestionID = @QuestionID";

                using (SqlCommand cmd = new SqlCommand(SQL, cnn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    cmd.Parameters.AddWithValue("@QuestionID", iWindowQuestion.QuestionID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        // Sized to the total answer count, which is an upper bound on how many can
                        // be linked.
                        Answers = new AnswerList(AnswerList.Count);
                        AOrig = new AnswerList(AnswerList.Count);

                        while (dr.Read())
                        {
                            if (dr.IsDBNull(2))
                            {
                                sFV = "null";
                            }
                            else
                            {
                                double iTemp = dr.GetDouble(2);
                                sFV = iTemp.ToString();
                            }
                            if (dr.IsDBNull(3))
                            {
                                displayString = "null";
                            }
                            else
                            {
                                displayString = dr.GetString(3);
                            }

                            answer = new Answer();
                            answer.AnswerID = dr.GetGuid(0);
                            answer.DisplayName = dr.GetString(1) + " - " + sFV + " - " + displayString;

                            Answers.Add(answer);
                            AOrig.Add(answer);
                        }
                        dr.Close();
                    }
                }
            }

			// The second query builds new Answer objects, so they are not the instances in
			// AnswerList. Removal must match on AnswerID rather than on reference.
			foreach(Answer ans in Answers)
			{
				AnswerList.RemoveByID(ans.AnswerID);
			}

			DisplayLists();
		}


		/// <summary>
		/// Each box is cleared and refilled in list order, which also drops any selection it had.
		/// </summary>
		private void DisplayLists()
		{
			lstAnswerList.Items.Clear();
			lstAnswerList.BeginUpdate();
			foreach(Answer ans in AnswerList)
			{
				lstAnswerList.Items.Add(ans);
			}
			lstAnswerList.EndUpdate();

			lstAnswers.Items.Clear();
			lstAnswers.BeginUpdate();
			foreach(Answer ans in Answers)
			{
				lstAnswers.Items.Add(ans);
			}
			lstAnswers.EndUpdate();
		}


		/// <summary>
		/// Also handles button1. CheckDirty runs first because Initialize below reloads from the
		/// database and would otherwise silently lose unsaved moves. With no selection, an Answer
		/// with Guid.Empty is passed to the editor.
		/// </summary>
		private void butEdit1_Click(object sender, EventArgs e)
		{
			CheckDirty();
			
			Answer ans;
			if (lstAnswers.SelectedItem != null)
				ans							= (Answer)lstAnswers.SelectedItem;
			else
			{
				ans							= new Answer();
				ans.AnswerID				= Guid.Empty;
			}

			using (frmLayoutAnswers f		= new frmLayoutAnswers(iWindowSetID, iWindowQuestion.QuestionID, ans, m_AO))
				f.ShowDialog(this);
			// The editor adds, renames and deletes answers, so both lists are read again.
			Initialize();
		}


		/// <summary>
		/// Moved answers are appended after those already assigned.
		/// </summary>
		private void butAddAll_Click(object sender, EventArgs e)
		{
			bDirty							= true;
			foreach(Answer ans in AnswerList)
			{
				Answers.Add(ans);
			}
			AnswerList.Clear();
			DisplayLists();

			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;
		}


		/// <summary>
		/// The moved items are kept in a separate list because DisplayLists clears the selection.
		/// They are then reselected in the assigned box so the user sees where they went.
		/// </summary>
		private void butAdd_Click(object sender, EventArgs e)
		{
			if (lstAnswerList.SelectedItems.Count != 0)
			{
				List<Answer> answers = new List<Answer>(lstAnswerList.SelectedItems.Count);
				foreach (Answer ans in lstAnswerList.SelectedItems)
				{
					Answers.Add(ans);
					AnswerList.Remove(ans);
					answers.Add(ans);
				}
				DisplayLists();
				bDirty = true;
				lstAnswerList.SelectedIndex = -1;
				lstAnswers.SelectedIndex = -1;
				foreach (Answer ans in answers)
				{
					lstAnswers.SelectedItems.Add(ans);
				}
			}
		}


		/// <summary>
		/// Mirrors butAdd_Click: returns the selected answers to the available list and reselects
		/// them there.
		/// </summary>
		private void butRemove_Click(object sender, EventArgs e)
		{
			if (lstAnswers.SelectedItems.Count != 0)
			{
				List<Answer> answers = new List<Answer>(lstAnswers.SelectedItems.Count);
				foreach (Answer ans in lstAnswers.SelectedItems)
				{
					AnswerList.Add(ans);
					Answers.Remove(ans);
					answers.Add(ans);
				}
				DisplayLists();
				bDirty = true;
				lstAnswerList.SelectedIndex = -1;
				lstAnswers.SelectedIndex = -1;
				foreach (Answer ans in answers)
				{
					lstAnswerList.SelectedItems.Add(ans);
				}
			}
		}


		/// <summary>
		/// Returns every assigned answer to the available list, so a save after this deletes all
		/// links for the pair.
		/// </summary>
		private void butRemoveAll_Click(object sender, EventArgs e)
		{
			bDirty							= true;
			foreach(Answer ans in Answers)
			{
				AnswerList.Add(ans);
			}
			Answers.Clear();
			DisplayLists();

			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;

		}


		/// <summary>
		/// Replaces rather than diffs: all links for this window set and question are deleted, then
		/// one row is inserted per assigned answer. If Answers is empty, only the delete runs.
		/// </summary>
		private void SaveLayoutQsToAs()
		{
			string SQL						= "delete from LayoutQuestionsToAnswers where WindowSetID = @WindowSetID and QuestionID = @QuestionID";

            using (SqlConnection cnn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(SQL, cnn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    cmd.Parameters.AddWithValue("@QuestionID", iWindowQuestion.QuestionID);
                    cmd.ExecuteNonQuery();
                }

                // The insert has no column list, so the values must follow the table's column
                // order: WindowSetID, QuestionID, AnswerID.
                SQL = "insert into LayoutQuestionsToAnswers  values(@WindowSetID, @QuestionID, @AnswerID)";
                foreach (Answer ans in Answers)
                {
                    using (SqlCommand cmd = new SqlCommand(SQL, cnn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                        cmd.Parameters.AddWithValue("@QuestionID", iWindowQuestion.QuestionID);
                        cmd.Parameters.AddWithValue("@AnswerID", ans.AnswerID);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
			// Only reached if every command succeeded. An exception leaves bDirty true.
			bDirty							= false;
			MessageBox.Show("Answers Saved", "Saved");
		}


		private void butSave_Click(object sender, EventArgs e)
		{
			SaveLayoutQsToAs();

		}


		private void butCancel_Click(object sender, EventArgs e)
		{
			// Setting DialogResult closes the modal form without prompting, so unsaved moves are
			// dropped.
			DialogResult = DialogResult.Cancel;
		}


		/// <summary>
		/// Answering No only clears the flag. The moves stay in memory until the next Initialize
		/// replaces them.
		/// </summary>
		private void CheckDirty()
		{
			if ( bDirty )
			{
				if (MessageBox.Show("Save current associations?", "Save",
					MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveLayoutQsToAs();
				}
				else
				{
					bDirty				= false;
				}
			}
		}


		/// <summary>
		/// Only butEdit1 is toggled. button1 shares the click handler, so it stays usable with
		/// nothing selected and opens the editor on a new answer.
		/// </summary>
		private void lstAnswers_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (lstAnswers.SelectedItem != null)
			{
				butEdit1.Enabled		= true;
			}
			else
			{
				butEdit1.Enabled		= false;
			}
		}
        #endregion

    }
}
