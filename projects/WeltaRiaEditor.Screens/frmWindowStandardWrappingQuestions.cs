/*
 * Shows a dialog listing the wrapping questions linked to one wrap, and saves which of them belong
 * to a window standard group. When the form is built, it loads the wrap's questions and checks
 * each one that already has a link row for the group. Each list item is a tag object that keeps
 * its own check state. The ItemCheck handler and the select-all toggle keep that state in step
 * with the list. On OK, one transaction deletes the group's links and inserts one link for every
 * checked question, and then the dialog result is set.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using TormeVex;

namespace WeltaRiaEditor
{
	public class frmWindowStandardWrappingQuestions : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butOK;

		private int iWrapID;
		private EditorAppObject _appObject;
		private System.Windows.Forms.CheckedListBox checkedListBox1;
		
		/// <summary>
		/// The group whose question links are read when loading and replaced when saving.
		/// </summary>
		private System.Guid gGroupID;
		private System.Windows.Forms.Button butSelection;
		private System.ComponentModel.Container components = null;

		public frmWindowStandardWrappingQuestions(int WrapID, EditorAppObject appObject, System.Guid GroupID )
		{
			InitializeComponent();
			
			iWrapID = WrapID;
			_appObject = appObject;
			gGroupID = GroupID;

			// The designer controls must exist before the list is filled, so this call comes after
			// InitializeComponent.
			Initialize();
		}

		private enum CheckBoxEnum
		{
			Question,
			Dimension
		}
		/// <summary>
		/// A list item. ToString supplies the text the CheckedListBox shows, and csChecked is the
		/// state that SaveStandardQuestions reads.
		/// </summary>
		private class CheckBoxTag
		{
			public CheckBoxEnum cbType;
			public System.Guid gID;
			public string sDisplayText;
			public System.Windows.Forms.CheckState csChecked;
			
			public override string ToString()
			{
				return this.sDisplayText;
			}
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowStandardWrappingQuestions));
            this.butCancel = new System.Windows.Forms.Button();
            this.butOK = new System.Windows.Forms.Button();
            this.checkedListBox1 = new System.Windows.Forms.CheckedListBox();
            this.butSelection = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butOK
            // 
            resources.ApplyResources(this.butOK, "butOK");
            this.butOK.Name = "butOK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // checkedListBox1
            // 
            resources.ApplyResources(this.checkedListBox1, "checkedListBox1");
            this.checkedListBox1.CheckOnClick = true;
            this.checkedListBox1.Name = "checkedListBox1";
            this.checkedListBox1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.OnItemChecked);
            // 
            // butSelection
            // 
            resources.ApplyResources(this.butSelection, "butSelection");
            this.butSelection.Name = "butSelection";
            this.butSelection.UseVisualStyleBackColor = true;
            this.butSelection.Click += new System.EventHandler(this.butSelection_Click);
            // 
            // frmWindowStandardWrappingQuestions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butSelection);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butOK);
            this.Controls.Add(this.checkedListBox1);
            this.Name = "frmWindowStandardWrappingQuestions";
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Fills the list with one item per question for the wrap, sorted by display name, and sets
		/// each item's initial state from GetQuestionStatus.
		/// </summary>
		private void Initialize()
		{
			//Questions
			string strSQLCMD;
            strSQLCMD =
                	"select WrapToQuestions.QuestionID as QuestionID, WrappingQuestions.DisplayName as DisplayName " +
					"from WrapToQuestions " + 
					"inner join WrappingQuestions on WrappingQuestions.QuestionID = WrapToQuestions.QuestionID " +
					"where WrapToQuestions.WrapID = @WrapID " +
					"order by WrappingQuestions.DisplayName";

			int iSelectedItemCount = 0;
		
			using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
			{
				DataSet thisDS;
				using (SqlCommand sqlCmd = new SqlCommand(strSQLCMD, pplusConn))
				{
					sqlCmd.CommandType = System.Data.CommandType.Text;
					sqlCmd.Parameters.AddWithValue("@WrapID", iWrapID);
					SqlDataAdapter sqlDA = new SqlDataAdapter(sqlCmd);
					thisDS = new DataSet();
					sqlDA.Fill(thisDS, "Questions");
				}
				
				if (thisDS.Tables[0].Rows.Count > 0)
				{
					// add a question row
					foreach (DataRow dr in thisDS.Tables[0].Rows)
					{
						frmWindowStandardWrappingQuestions.CheckBoxTag cbTemp = new CheckBoxTag();
						cbTemp.cbType = CheckBoxEnum.Question;
						// Reuses the open connection, which costs one extra query per question.
						// The adapter fill has already finished with the connection, so the reader
						// can open.
						cbTemp.csChecked = GetQuestionStatus((Guid)dr["QuestionID"], pplusConn);
						cbTemp.gID = (Guid)dr["QuestionID"];
						cbTemp.sDisplayText = (string)dr["DisplayName"];
						checkedListBox1.Items.Add(cbTemp, cbTemp.csChecked);

						if (cbTemp.csChecked == CheckState.Checked)
							iSelectedItemCount++;
					}
				}
			}

			// Counts are compared so that a fully checked list starts with the toggle offering to
			// unselect. For example, with 3 items and 3 checked the caption becomes "Unselect
			// All", but with 2 checked it keeps its designer text. An empty list also matches,
			// since 0 equals 0.
			if (iSelectedItemCount == checkedListBox1.Items.Count)
				butSelection.Text = "Unselect All";
		}
	
		/// <summary>
		/// Replaces the group's links rather than comparing them with the old ones. Only checked
		/// items of type Question are inserted. If anything throws before Commit, disposing the
		/// transaction rolls the delete back. When the method completes, it returns true.
		/// </summary>
		private bool SaveStandardQuestions()
		{
			using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
			{
				using (SqlTransaction pplusTx = pplusConn.BeginTransaction())
				{
					//delete all current wrapping questions for the group
					DeleteWindowStandardWrappingQuestions(this.gGroupID, pplusConn, pplusTx);

					foreach (frmWindowStandardWrappingQuestions.CheckBoxTag cbItem in checkedListBox1.Items)
					{
						if (cbItem.csChecked == CheckState.Checked)
						{
							if (cbItem.cbType == CheckBoxEnum.Question)
								AddQuestion(cbItem.gID, gGroupID, pplusConn, pplusTx);
						}
					}
					pplusTx.Commit();
				}
			}
			return true;
		}

		/// <summary>
		/// Adds a row to the WindowStandardGroupToWrapQuestion table.
		/// </summary>
		/// <param name="QuestionID"></param>
		/// <param name="GroupID"></param>
		private void AddQuestion(System.Guid QuestionID, System.Guid GroupID, SqlConnection pplusConn, SqlTransaction pplusTx)
		{
			// The select is used only to get the table's column layout, so that SqlCommandBuilder
			// can generate the insert that Update runs for the single added row.
			string m_strSQLCMD = "select * from WindowStandardGroupToWrapQuestion where groupid = '";
			using (SqlCommand m_cmdTemp = new SqlCommand(m_strSQLCMD + System.Guid.Empty.ToString() + "'", pplusConn))
			{
				m_cmdTemp.CommandType = System.Data.CommandType.Text;
				// The command must join the open transaction, or SQL Server rejects it on a
				// connection that has a pending transaction.
				m_cmdTemp.Transaction = pplusTx;
				SqlDataAdapter m_DA = new SqlDataAdapter(m_cmdTemp);
				SqlCommandBuilder m_CB = new SqlCommandBuilder(m_DA);
				DataSet m_DS = new DataSet();
				m_DA.Fill(m_DS, "WindowStandardGroupToWrapQuestion");

				DataRow thisDR = m_DS.Tables[0].NewRow();

				thisDR["GroupID"] = GroupID;
				thisDR["QuestionID"] = QuestionID;

				m_DS.Tables[0].Rows.Add(thisDR);

				m_DA.Update(m_DS, "WindowStandardGroupToWrapQuestion");
			}
		}

        /// <summary>
        /// Deletes the wrapping questions from the window standard group
        /// </summary>
        /// <param name="GroupID"></param>
        private void DeleteWindowStandardWrappingQuestions(System.Guid GroupID, SqlConnection pplusConn, SqlTransaction pplusTx)
        {
            string sDeleteStatement = "delete from WindowStandardGroupToWrapQuestion where groupid = @GroupID";

            using (SqlCommand dbCommand = new SqlCommand(sDeleteStatement, pplusConn))
            {
                // Removes every link row for the form's group inside the caller's transaction, so
                // a later failure can roll the delete back.
                dbCommand.Transaction = pplusTx;
                dbCommand.Parameters.AddWithValue("@GroupID", this.gGroupID);
                dbCommand.ExecuteNonQuery();
            }
        }

		#region Events
		
		private void butSelection_Click(object sender, System.EventArgs e)
		{
			// The button's caption holds the toggle state. Any caption other than the two cases
			// leaves everything unchanged.
			switch (butSelection.Text)
			{
				case "Select All":
					SetAllItemsCheckedState(CheckState.Checked);
					butSelection.Text = "Unselect All";
					break;

				case "Unselect All":
					SetAllItemsCheckedState(CheckState.Unchecked);
					butSelection.Text = "Select All";
					break;
			}
		}

		private void butOK_Click(object sender, System.EventArgs e)
		{
			// A DialogResult is set only after the save returns.
			if (SaveStandardQuestions())
				this.DialogResult = DialogResult.OK;
			else
				ZALDETIABox.Show("Error saving questions.  Please try again.", "Error");
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		#endregion

		#region Helper methods

		/// <summary>
		/// Returns the CheckState based on whether the given QuestionID is assigned to the group
		/// </summary>
		/// <param name="QuestionID">ID of question to check</param>
		/// <param name="pplusConn">Open Brand connection to query</param>
		/// <returns>Checked or Unchecked</returns>
		private CheckState GetQuestionStatus(Guid QuestionID, SqlConnection pplusConn)
		{
			// Returns Unchecked unless a link row for this group and question exists.
			CheckState csRetVal = CheckState.Unchecked;
			string sStatement = "select questionid from WindowStandardGroupToWrapQuestion where groupid = @GroupID"
				+ " and questionid = @QuestionID";

			using (SqlCommand dbCommand = new SqlCommand(sStatement, pplusConn))
			{
				dbCommand.Parameters.AddWithValue("@GroupID", this.gGroupID);
				dbCommand.Parameters.AddWithValue("@QuestionID", QuestionID);
				using (SqlDataReader dbReader = dbCommand.ExecuteReader())
				{
					if (dbReader.Read())
					{
						csRetVal = CheckState.Checked;
					}

					dbReader.Close();
				}
			}

			return csRetVal;
		}
		
		/// <summary>
		/// Sync the check state on the object
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnItemChecked(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Writes the new value onto the tag of the selected item. Nothing is updated when no
			// item is selected.
			if (this.checkedListBox1.SelectedItem != null)
			{
				((frmWindowStandardWrappingQuestions.CheckBoxTag)this.checkedListBox1.SelectedItem).csChecked = e.NewValue;
			}
		}

		/// <summary>
		/// Set the check state for all the items in the list
		/// </summary>
		/// <param name="eCheckState"></param>
		private void SetAllItemsCheckedState(CheckState eCheckState)
		{
			// SetItemCheckState raises ItemCheck, but that handler only updates the selected item,
			// so each tag's state is also set directly here.
			for (int iCurrentItem = 0; iCurrentItem < checkedListBox1.Items.Count; iCurrentItem++)
			{
				this.checkedListBox1.SetItemCheckState(iCurrentItem, eCheckState);
				((frmWindowStandardWrappingQuestions.CheckBoxTag)this.checkedListBox1.Items[iCurrentItem]).csChecked = eCheckState;
			}
		}

		#endregion
	}
}
