/*
 * Links answers from WindowGroupDimensionAnswers to one window group and dimension, using two list
 * boxes: the available pool (AnswerList, lstAnswerList) and the linked set (Answers, lstAnswers).
 * Initialize reads every answer and the currently linked ones, passes each linked ID to RemoveByID
 * on the pool, then DisplayLists rebuilds both boxes. The move buttons shift the same Answer
 * objects between the two collections and set bDirty. Saving rewrites the stored links from
 * Answers. CheckDirty runs before any reload or close, because Initialize reloads from the
 * database and would drop unsaved moves.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;


namespace WeltaRiaEditor
{
	public class frmWindowGroupDimensionQsToAs : System.Windows.Forms.Form
	{
		private int iWindowGroupID;
		private Dimension iDimension;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private EditorAppObject m_AO;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		/// <summary>
		/// AnswerList backs the left list box and Answers the right one; AOrig receives the same
		/// loaded linked answers as Answers.
		/// </summary>
		private AnswerList AnswerList;
		private AnswerList Answers;
		private AnswerList AOrig;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		/// <summary>
		/// Set by every move button; cleared after a save or when the user declines to save in
		/// CheckDirty.
		/// </summary>
		private bool bDirty;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstAnswers;
		private System.Windows.Forms.ListBox lstAnswerList;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butAddAnswer;
		private System.ComponentModel.Container components = null;

		public frmWindowGroupDimensionQsToAs(Dimension oD, int WindowGroupID, EditorAppObject AO)
		{
			InitializeComponent();
			iDimension = oD;
			iWindowGroupID = WindowGroupID;
			m_AO = AO;
			if (m_AO != null)
				if (m_AO.AppIcon != null)
				{
					this.Icon = m_AO.AppIcon;
				}
			// Initialize queries the database as soon as the form is built, so m_AO must already
			// supply a working connection.
			Initialize();
			bDirty = false;
		}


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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowGroupDimensionQsToAs));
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
			this.lstAnswers = new System.Windows.Forms.ListBox();
			this.lstAnswerList = new System.Windows.Forms.ListBox();
			this.butAddAnswer = new System.Windows.Forms.Button();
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
			// butAddAnswer
			// 
			resources.ApplyResources(this.butAddAnswer, "butAddAnswer");
			this.butAddAnswer.Name = "butAddAnswer";
			this.butAddAnswer.Click += new System.EventHandler(this.butAddAnswer_Click);
			// 
			// frmWindowGroupDimensionQsToAs
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butAddAnswer);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSave);
			this.Controls.Add(this.butEdit);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lstAnswers);
			this.Controls.Add(this.lstAnswerList);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmWindowGroupDimensionQsToAs";
			this.ShowInTaskbar = false;
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion


		private void Initialize()
		{
			lstAnswerList.Items.Clear();
			lstAnswers.Items.Clear();
			string sqlstr;
			sqlstr = "select AnswerID, DisplayName, FloatValue from WindowGroupDimensionAnswers order by DisplayName";
			Answer i;
			using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand oCommand = new SqlCommand(sqlstr, conn))
				{
					oCommand.CommandType = CommandType.Text;
					using (SqlDataReader sqlDataReader = oCommand.ExecuteReader())
					{
						AnswerList = new AnswerList();
						while (sqlDataReader.Read())
						{
							string sValue;
							// A NULL FloatValue is shown as the text "null"; for example,
							// DisplayName "Wide" with 1.5 gives "Wide - 1.5". The number is
							// formatted with the current culture.
							if (sqlDataReader.IsDBNull(2)) sValue = "null";
							else
							{
								double dTemp;
								dTemp = sqlDataReader.GetDouble(2);
								sValue = dTemp.ToString();
							}
							i = new Answer();
							i.AnswerID = sqlDataReader.GetGuid(0);
							i.DisplayName = sqlDataReader.GetString(1) + " - " + sValue;
							AnswerList.Add(i);
						}
						sqlDataReader.Close();
					}
				}

				sqlstr = "select WGDToDAs.AnswerID, WGDAs.DisplayName, WGDAs.FloatValue from WindowGroupDimensionsToDimensionAnswers WGDToDAs";
				sqlstr = sqlstr + " inner join WindowGroupDimensionAnswers WGDAs";
				sqlstr = sqlstr + " on WGDToDAs.AnswerID = WGDAs.AnswerID";
				sqlstr = sqlstr + " where WGDToDAs.WindowGroupID = @WindowGroupID and WGDToDAs.DimensionID = @DimensionID";
				using (SqlCommand oCommand = new SqlCommand(sqlstr, conn))
				{
					oCommand.CommandType = CommandType.Text;
					oCommand.Parameters.AddWithValue("@WindowGroupID", iWindowGroupID);
					oCommand.Parameters.AddWithValue("@DimensionID", iDimension.DimensionID);
					using (SqlDataReader sqlDataReader = oCommand.ExecuteReader())
					{
						// The total answer count is used as the starting capacity, because the
						// linked set is drawn from the same answers.
						Answers = new AnswerList(AnswerList.Count);
						AOrig = new AnswerList(AnswerList.Count);

						while (sqlDataReader.Read())
						{
							string sValue;
							if (sqlDataReader.IsDBNull(2)) sValue = "null";
							else
							{
								double dTemp;
								dTemp = sqlDataReader.GetDouble(2);
								sValue = dTemp.ToString();
							}

							i = new Answer();
							i.AnswerID = sqlDataReader.GetGuid(0);
							i.DisplayName = sqlDataReader.GetString(1) + " - " + sValue;
							Answers.Add(i);
							AOrig.Add(i);
						}
						sqlDataReader.Close();
					}
				}
			}

			// Runs after the connection is disposed and works only on the in-memory lists, so each
			// answer is meant to appear in just one box.
			foreach (Answer i1 in Answers)
			{
				this.AnswerList.RemoveByID(i1.AnswerID);
			}
			DisplayLists();
		}

		private void DisplayLists()
		{
			// Both boxes are rebuilt from the collections, so after any change to AnswerList or
			// Answers this must be called before the boxes match them.
			lstAnswerList.Items.Clear();
			lstAnswerList.BeginUpdate();
			foreach (Answer i in AnswerList)
			{
				lstAnswerList.Items.Add(i);
			}
			lstAnswerList.EndUpdate();
			lstAnswers.Items.Clear();
			lstAnswers.BeginUpdate();
			foreach (Answer i in Answers)
			{
				lstAnswers.Items.Add(i);
			}
			lstAnswers.EndUpdate();
		}


		private void butEdit_Click(object sender, System.EventArgs e)
		{
			// Saving or discarding first matters, because the Initialize call below reloads both
			// lists from the database.
			CheckDirty();
			// Passes the selected linked answer's ID, or Guid.Empty when nothing is selected,
			// which is the same value the Add Answer button passes.
			Guid GUIDTemp = Guid.Empty;
			if (lstAnswers.SelectedItem != null)
			{
				GUIDTemp = ((Answer)lstAnswers.SelectedItem).AnswerID;
			}
			frmWindowGroupDimensionAnswers oA = new frmWindowGroupDimensionAnswers(iWindowGroupID, iDimension.DimensionID, m_AO, GUIDTemp);
			oA.ShowDialog(this);

			Initialize();
		}

		private void butAddAnswer_Click(object sender, System.EventArgs e)
		{
			// Same save prompt as Edit, for the same reason: the lists are reloaded afterwards.
			CheckDirty();
			frmWindowGroupDimensionAnswers oA = new frmWindowGroupDimensionAnswers(iWindowGroupID, iDimension.DimensionID, m_AO, Guid.Empty);
			oA.ShowDialog(this);

			Initialize();
		}

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			// Every pool item goes to the linked set, and then the pool is emptied in one step
			// rather than item by item.
			foreach (Answer i in AnswerList)
			{
				Answers.Add(i);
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
				// The moved items are remembered because DisplayLists clears the boxes, which
				// loses the selection.
				List<Answer> oselList = new List<Answer>(lstAnswerList.SelectedItems.Count);
				foreach (Answer i in lstAnswerList.SelectedItems)
				{
					Answers.Add(i);
					AnswerList.Remove(i);
					oselList.Add(i);
				}
				DisplayLists();
				bDirty = true;
				lstAnswerList.SelectedIndex = -1;
				lstAnswers.SelectedIndex = -1;
				// DisplayLists added these same object references to lstAnswers, so they can be
				// selected there again; the moved items stay highlighted on their new side.
				foreach (Answer i in oselList)
				{
					lstAnswers.SelectedItems.Add(i);
				}
			}

		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if (lstAnswers.SelectedItems.Count > 0)
			{
				// Mirror of butAdd_Click: the moved items are reselected in the pool box after the
				// rebuild.
				List<Answer> oselList = new List<Answer>(lstAnswers.SelectedItems.Count);
				foreach (Answer i in lstAnswers.SelectedItems)
				{
					AnswerList.Add(i);
					Answers.Remove(i);
					oselList.Add(i);
				}
				DisplayLists();
				bDirty = true;
				lstAnswerList.SelectedIndex = -1;
				lstAnswers.SelectedIndex = -1;
				foreach (Answer i in oselList)
				{
					lstAnswerList.SelectedItems.Add(i);
				}
			}

		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			// Every linked item returns to the pool, and then Answers is emptied.
			foreach (Answer i in Answers)
			{
				AnswerList.Add(i);
			}
			Answers.Clear();
			DisplayLists();
			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;
		}


		/// <summary>
		/// Replaces the stored links for this group and dimension. It deletes every row for the
		/// pair, then inserts one row per item in Answers. For example, 3 linked answers give one
		/// delete and 3 inserts; an empty Answers leaves no rows.
		/// </summary>
		private void SaveDimensionQsToAs()
		{
			string sqlstr;
			sqlstr = "delete from WindowGroupDimensionsToDimensionAnswers where WindowGroupID = @WindowGroupID and DimensionID = @DimensionID";
			using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand oCommand = new SqlCommand(sqlstr, conn))
				{
					oCommand.CommandType = CommandType.Text;
					oCommand.Parameters.AddWithValue("@WindowGroupID", iWindowGroupID);
					oCommand.Parameters.AddWithValue("@DimensionID", iDimension.DimensionID);
					oCommand.ExecuteNonQuery();
				}
				sqlstr = "insert into WindowGroupDimensionsToDimensionAnswers(DimensionID, WindowGroupID, AnswerID) values(@DimensionID, @WindowGroupID, @AnswerID)";

				foreach (Answer i in Answers)
				{
					using (SqlCommand oCommand = new SqlCommand(sqlstr, conn))
					{
						oCommand.CommandType = CommandType.Text;
						oCommand.Parameters.AddWithValue("@DimensionID", iDimension.DimensionID);
						oCommand.Parameters.AddWithValue("@WindowGroupID", iWindowGroupID);
						oCommand.Parameters.AddWithValue("@AnswerID", i.AnswerID);
						oCommand.ExecuteNonQuery();
					}
				}
			}
			// Reached only if every statement succeeded; an exception leaves bDirty set, so the
			// prompt appears again later.
			bDirty = false;
		}

		/// <summary>
		/// Save writes the links but keeps the form open.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveDimensionQsToAs();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// The form closes with OK whether or not the user chose to save.
			DialogResult = DialogResult.OK;
		}

		private void CheckDirty()
		{
			if (bDirty)
			{
				//Save or Not ?
				if (MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveDimensionQsToAs();
				}
				else
				{
					// Answering No clears the flag without restoring the lists, so the moves stay
					// visible until the next Initialize reloads from the database.
					bDirty = false;
				}
			}
		}

    }
}
