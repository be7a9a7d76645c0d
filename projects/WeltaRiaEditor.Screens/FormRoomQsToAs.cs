/*
 * Shows one question's answers in two lists, unassigned and assigned, and saves which answers
 * belong to the question. Initialize fills both lists from a stored procedure, and the buttons
 * move items between the lists. Any move sets m_bDirty. Saving first deletes every link for the
 * question and then re-adds the assigned IDs in comma-separated batches. Opening the answer editor
 * first calls CheckDirty to offer a save, then reloads both lists, which discards any unsaved
 * moves.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Drawing;

using EditorClassLibrary;

namespace WeltaRiaEditor
{
	public class FormRoomQsToAs : System.Windows.Forms.Form
	{
		private EditorAppObject m_AO;
		/// <summary>
		/// Set by any move between the lists; cleared by a reload, a save, or declining the save
		/// prompt in CheckDirty.
		/// </summary>
		private bool m_bDirty;
		/// <summary>
		/// Clearing one list's selection raises the other list's SelectedIndexChanged handler. This
		/// flag keeps that handler from clearing the first list back.
		/// </summary>
		private bool m_bSelecting;
		/// <summary>
		/// Passed to every stored procedure. A loaded row goes to the assigned list when its fifth
		/// column equals this value.
		/// </summary>
		private int m_iQuestionID;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Panel pnlData;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.Label lblAvailableAnswers;
		private System.Windows.Forms.Button btnUnAssignSome;
		private System.Windows.Forms.ListBox lstUnAssignedAnswers;
		private System.Windows.Forms.Button btnAssignSome;
		private System.Windows.Forms.Button btnAssignAll;
		private System.Windows.Forms.Button btnUnAssignAll;
		private System.Windows.Forms.Label lblAssignedAnswers;
		private System.Windows.Forms.Button btnEditAnswer;
		private System.Windows.Forms.ListBox lstAssignedAnswers;
		private System.Windows.Forms.Button btnAddAnswer;
		private System.Windows.Forms.Panel pnlFormSaveCloseButtons;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Button btnSave;

		public FormRoomQsToAs(int QuestionID, EditorAppObject AO)
		{
			InitializeComponent();

            m_AO = AO;
            m_iQuestionID = QuestionID;
			
			if(m_AO != null && m_AO.AppIcon != null)
			{
				this.Icon = m_AO.AppIcon;
			}

			this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Editor | Room | Question To Answers";

			this.ShowInTaskbar = false;

			Initialize();
		}

        /// <summary>
        /// Rebuilds both lists from GetAllRoomAnswers. BeginUpdate and EndUpdate keep the lists
        /// from redrawing while items are added.
        /// </summary>
        private void Initialize()
		{
			this.lstAssignedAnswers.BeginUpdate();
			this.lstUnAssignedAnswers.BeginUpdate();

			this.lstAssignedAnswers.Items.Clear();
			this.lstUnAssignedAnswers.Items.Clear();

			RoomAnswer oItem;
			string sMin;
			string sMax;
			SqlConnection oConnection;
			SqlCommand oCommand;
			SqlDataReader oReader;

			oConnection = m_AO.GetOpenBrandPPConnection();
			try
			{
				oCommand = new SqlCommand("GetAllRoomAnswers", oConnection);
				try
				{
					oCommand.CommandType = CommandType.StoredProcedure;
					oCommand.CommandTimeout = 900;
					CreateParams(oCommand, "@QuestionID", SqlDbType.Int, m_iQuestionID);

					oReader = oCommand.ExecuteReader();
					try
					{
						while (oReader.Read())
						{
							// Column 2 is read as a double and column 3 as a string, and a
							// database null in either prints as the word "null". For example, name
							// "Size", min 2.5 and max null display as "Size - 2.5 - null".
							if(oReader.IsDBNull(2))
							{
								sMin = "null";
							}
							else
							{
								double min = oReader.GetDouble(2);
								sMin = min.ToString();
							}
							
							if(oReader.IsDBNull(3))
							{
								sMax = "null";
							}
							else
							{
								sMax = oReader.GetString(3);
							}

							oItem = new RoomAnswer();
							oItem.AnswerID = oReader.GetInt32(0);
							oItem.DisplayName = oReader.GetString(1);
							oItem.DisplayName += " - " + sMin;
							oItem.DisplayName += " - " + sMax;
							if(oReader.GetInt32(4) == m_iQuestionID)
							{
								lstAssignedAnswers.Items.Add(oItem);
							}
							else
							{
								lstUnAssignedAnswers.Items.Add(oItem);
							}
						}
					}
					finally
					{
						oReader.Close();
					}
				}
				finally
				{
					oCommand.Dispose();
				}
			}
			finally
			{
				oConnection.Close();
			}

			this.lstAssignedAnswers.EndUpdate();
			this.lstUnAssignedAnswers.EndUpdate();

			this.lstUnAssignedAnswers.Focus();
			// The lists now match the database, so nothing is pending.
			m_bDirty = false;
		}

        /// <summary>
        /// Replaces all stored links for the question with the current assigned list. The removal
        /// runs first, so an empty assigned list leaves the question with no answers.
        /// </summary>
        private void SaveRoomQuestionsToRoomAnswers()
		{
			SqlConnection oConnection;
			SqlCommand oCommand;
			string sIDs;

			oConnection = m_AO.GetOpenBrandPPConnection();
			try
			{
				oCommand = new SqlCommand("RemoveRoomQuestionsToRoomAnswers", oConnection);
				try
				{
					oCommand.CommandType = CommandType.StoredProcedure;
					oCommand.CommandTimeout = 900;
					CreateParams(oCommand, "@QuestionID", SqlDbType.Int, m_iQuestionID);

					//execute the command
					oCommand.ExecuteNonQuery();
				}
				finally
				{
					oCommand.Dispose();
				}

				sIDs = "";
				foreach(RoomAnswer o in this.lstAssignedAnswers.Items)
				{
					sIDs += o.AnswerID.ToString() + ",";
					// Sends a batch once the ID string passes 7500 characters, then starts a new
					// one. Each ID keeps its trailing comma. With five-digit IDs (6 characters
					// each), 1250 IDs give exactly 7500, so the 1251st ID triggers the send at
					// 7506.
					if(sIDs.Length > 7500)
					{
						oCommand = new SqlCommand("AddRoomQuestionsToRoomAnswers", oConnection);
						try
						{
							oCommand.CommandType = CommandType.StoredProcedure;
							oCommand.CommandTimeout = 900;
							CreateParams(oCommand, "@QuestionID", SqlDbType.Int, m_iQuestionID);
							CreateParams(oCommand, "@AnswerIDs", SqlDbType.VarChar, sIDs);

							//execute the command
							oCommand.ExecuteNonQuery();
						}
						finally
						{
							oCommand.Dispose();
						}
						sIDs = "";
					}
				}
				// Sends whatever IDs are left after the last full batch.
				if(sIDs.Length > 0)
				{
					oCommand = new SqlCommand("AddRoomQuestionsToRoomAnswers", oConnection);
					try
					{
						oCommand.CommandType = CommandType.StoredProcedure;
						oCommand.CommandTimeout = 900;
						CreateParams(oCommand, "@QuestionID", SqlDbType.Int, m_iQuestionID);
						CreateParams(oCommand, "@AnswerIDs", SqlDbType.VarChar, sIDs);

						//execute the command
						oCommand.ExecuteNonQuery();
					}
					finally
					{
						oCommand.Dispose();
					}
				}
			}
			finally
			{
				oConnection.Close();
			}

			MessageBox.Show("Answers Saved", "Saved");
			m_bDirty = false;
		}

		/// <summary>
		/// Opens the answer editor modally and then reloads both lists from the database. Any
		/// unsaved moves are therefore lost unless CheckDirty saved them first.
		/// </summary>
		private void EditAnswer(RoomAnswer oA)
		{
			FormRoomAnswers frm;

			frm = new FormRoomAnswers(oA.AnswerID, m_iQuestionID, m_AO);
			frm.ShowDialog(this);
			frm.Dispose();
			Initialize();
		}

		private void btnAddAnswer_Click(object sender, System.EventArgs e)
		{
			RoomAnswer oA;

			CheckDirty();

			oA = new RoomAnswer();
			// FormRoomAnswers receives -1 as the answer ID in place of an existing answer's ID.
			oA.AnswerID = -1;
			EditAnswer(oA);
		}

		private void btnEditAnswer_Click(object sender, System.EventArgs e)
		{
			CheckDirty();

			// Editing needs exactly one selected answer, matching the rule that enables
			// btnEditAnswer.
			if(this.lstAssignedAnswers.SelectedItems.Count == 1)
			{
				EditAnswer((RoomAnswer)this.lstAssignedAnswers.SelectedItems[0]);
			}
		}

		private void lstAssignedAnswers_DoubleClick(object sender, System.EventArgs e)
		{
			this.btnEditAnswer_Click(sender, e);
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			SaveRoomQuestionsToRoomAnswers();
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the form without checking m_bDirty.
			this.DialogResult = DialogResult.Cancel;
		}

		private void btnAssignAll_Click(object sender, System.EventArgs e)
		{
			object oItem;

			// Walks backwards so that removing an item does not shift the indexes still to be
			// visited.
			for(int i = this.lstUnAssignedAnswers.Items.Count - 1; i >= 0; i--)
			{
				oItem = this.lstUnAssignedAnswers.Items[i];
				this.lstUnAssignedAnswers.Items.Remove(oItem);
				this.lstAssignedAnswers.Items.Add(oItem);
				m_bDirty = true;
			}
			// Items moved in keep their selection, so the assigned list's selection is cleared
			// here.
			this.lstAssignedAnswers.SelectedItems.Clear();
		}

		private void btnAssignSome_Click(object sender, System.EventArgs e)
		{
			object oItem;

			// Removing an item from Items also drops it from SelectedItems, so a backward index
			// stays valid as the collection shrinks.
			for(int i = this.lstUnAssignedAnswers.SelectedItems.Count - 1; i >= 0; i--)
			{
				oItem = this.lstUnAssignedAnswers.SelectedItems[i];
				this.lstUnAssignedAnswers.Items.Remove(oItem);
				this.lstAssignedAnswers.Items.Add(oItem);
				m_bDirty = true;
			}
		}

		private void btnUnAssignSome_Click(object sender, System.EventArgs e)
		{
			object oItem;

			// Same backward walk as the assign case, in the other direction.
			for(int i = this.lstAssignedAnswers.SelectedItems.Count - 1; i >= 0; i--)
			{
				oItem = this.lstAssignedAnswers.SelectedItems[i];
				this.lstAssignedAnswers.Items.Remove(oItem);
				this.lstUnAssignedAnswers.Items.Add(oItem);
				m_bDirty = true;
			}
		}

		private void btnUnAssignAll_Click(object sender, System.EventArgs e)
		{
			object oItem;

			for(int i = this.lstAssignedAnswers.Items.Count - 1; i >= 0; i--)
			{
				oItem = this.lstAssignedAnswers.Items[i];
				this.lstAssignedAnswers.Items.Remove(oItem);
				this.lstUnAssignedAnswers.Items.Add(oItem);
				m_bDirty = true;
			}
			// Clears the selection carried over by the moved items.
			this.lstUnAssignedAnswers.SelectedItems.Clear();
		}

		private void lstAssignedAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(this.m_bSelecting == false)
			{
				this.m_bSelecting = true;
				this.lstUnAssignedAnswers.SelectedItems.Clear();
				this.m_bSelecting = false;
			}

			// Updated on every selection change, including clears caused by the other list's
			// handler.
			this.btnEditAnswer.Enabled = this.lstAssignedAnswers.SelectedItems.Count == 1;
		}

		private void lstUnAssignedAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(this.m_bSelecting == false)
			{
				this.m_bSelecting = true;
				this.lstAssignedAnswers.SelectedItems.Clear();
				this.m_bSelecting = false;
			}
		}

        /// <summary>
        /// Answering Yes saves the lists as they are. Answering No only drops the flag, and the
        /// lists are not reverted here.
        /// </summary>
        private void CheckDirty()
		{
			if(this.m_bDirty)
			{
				if(MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveRoomQuestionsToRoomAnswers();
				}
				else
				{
					m_bDirty = false;
				}
			}
		}

		private void CreateParams(SqlCommand Command, string PropertyName, System.Data.SqlDbType Type, object Value)
		{
			Command.Parameters.Add(PropertyName, Type);
			//empty strings can not be saved to text flds so remove them
			if((Type == System.Data.SqlDbType.NVarChar || Type == System.Data.SqlDbType.VarChar || Type == System.Data.SqlDbType.Text) && ((string)Value).Length == 0)
			{
				Command.Parameters[PropertyName].Value = System.DBNull.Value;
			}
			else
			{
				Command.Parameters[PropertyName].Value = Value;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components is released only on an explicit dispose, not during finalization.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormRoomQsToAs));
			this.pnlData = new System.Windows.Forms.Panel();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.lblAvailableAnswers = new System.Windows.Forms.Label();
			this.btnUnAssignSome = new System.Windows.Forms.Button();
			this.lstUnAssignedAnswers = new System.Windows.Forms.ListBox();
			this.btnAssignSome = new System.Windows.Forms.Button();
			this.btnAssignAll = new System.Windows.Forms.Button();
			this.btnUnAssignAll = new System.Windows.Forms.Button();
			this.lblAssignedAnswers = new System.Windows.Forms.Label();
			this.btnEditAnswer = new System.Windows.Forms.Button();
			this.lstAssignedAnswers = new System.Windows.Forms.ListBox();
			this.btnAddAnswer = new System.Windows.Forms.Button();
			this.pnlFormSaveCloseButtons = new System.Windows.Forms.Panel();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnSave = new System.Windows.Forms.Button();
			this.pnlData.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.pnlFormSaveCloseButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlData
			// 
			resources.ApplyResources(this.pnlData, "pnlData");
			this.pnlData.Controls.Add(this.splitContainer1);
			this.pnlData.Name = "pnlData";
			// 
			// splitContainer1
			// 
			resources.ApplyResources(this.splitContainer1, "splitContainer1");
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.lblAvailableAnswers);
			this.splitContainer1.Panel1.Controls.Add(this.btnUnAssignSome);
			this.splitContainer1.Panel1.Controls.Add(this.lstUnAssignedAnswers);
			this.splitContainer1.Panel1.Controls.Add(this.btnAssignSome);
			this.splitContainer1.Panel1.Controls.Add(this.btnAssignAll);
			this.splitContainer1.Panel1.Controls.Add(this.btnUnAssignAll);
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.lblAssignedAnswers);
			this.splitContainer1.Panel2.Controls.Add(this.btnEditAnswer);
			this.splitContainer1.Panel2.Controls.Add(this.lstAssignedAnswers);
			this.splitContainer1.Panel2.Controls.Add(this.btnAddAnswer);
			// 
			// lblAvailableAnswers
			// 
			resources.ApplyResources(this.lblAvailableAnswers, "lblAvailableAnswers");
			this.lblAvailableAnswers.Name = "lblAvailableAnswers";
			// 
			// btnUnAssignSome
			// 
			resources.ApplyResources(this.btnUnAssignSome, "btnUnAssignSome");
			this.btnUnAssignSome.Name = "btnUnAssignSome";
			this.btnUnAssignSome.UseVisualStyleBackColor = true;
			this.btnUnAssignSome.Click += new System.EventHandler(this.btnUnAssignSome_Click);
			// 
			// lstUnAssignedAnswers
			// 
			resources.ApplyResources(this.lstUnAssignedAnswers, "lstUnAssignedAnswers");
			this.lstUnAssignedAnswers.FormattingEnabled = true;
			this.lstUnAssignedAnswers.Name = "lstUnAssignedAnswers";
			this.lstUnAssignedAnswers.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.lstUnAssignedAnswers.SelectedIndexChanged += new System.EventHandler(this.lstUnAssignedAnswers_SelectedIndexChanged);
			// 
			// btnAssignSome
			// 
			resources.ApplyResources(this.btnAssignSome, "btnAssignSome");
			this.btnAssignSome.Name = "btnAssignSome";
			this.btnAssignSome.UseVisualStyleBackColor = true;
			this.btnAssignSome.Click += new System.EventHandler(this.btnAssignSome_Click);
			// 
			// btnAssignAll
			// 
			resources.ApplyResources(this.btnAssignAll, "btnAssignAll");
			this.btnAssignAll.Name = "btnAssignAll";
			this.btnAssignAll.UseVisualStyleBackColor = true;
			this.btnAssignAll.Click += new System.EventHandler(this.btnAssignAll_Click);
			// 
			// btnUnAssignAll
			// 
			resources.ApplyResources(this.btnUnAssignAll, "btnUnAssignAll");
			this.btnUnAssignAll.Name = "btnUnAssignAll";
			this.btnUnAssignAll.UseVisualStyleBackColor = true;
			this.btnUnAssignAll.Click += new System.EventHandler(this.btnUnAssignAll_Click);
			// 
			// lblAssignedAnswers
			// 
			resources.ApplyResources(this.lblAssignedAnswers, "lblAssignedAnswers");
			this.lblAssignedAnswers.Name = "lblAssignedAnswers";
			// 
			// btnEditAnswer
			// 
			resources.ApplyResources(this.btnEditAnswer, "btnEditAnswer");
			this.btnEditAnswer.Name = "btnEditAnswer";
			this.btnEditAnswer.UseVisualStyleBackColor = true;
			this.btnEditAnswer.Click += new System.EventHandler(this.btnEditAnswer_Click);
			// 
			// lstAssignedAnswers
			// 
			resources.ApplyResources(this.lstAssignedAnswers, "lstAssignedAnswers");
			this.lstAssignedAnswers.FormattingEnabled = true;
			this.lstAssignedAnswers.Name = "lstAssignedAnswers";
			this.lstAssignedAnswers.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.lstAssignedAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAssignedAnswers_SelectedIndexChanged);
			this.lstAssignedAnswers.DoubleClick += new System.EventHandler(this.lstAssignedAnswers_DoubleClick);
			// 
			// btnAddAnswer
			// 
			resources.ApplyResources(this.btnAddAnswer, "btnAddAnswer");
			this.btnAddAnswer.Name = "btnAddAnswer";
			this.btnAddAnswer.UseVisualStyleBackColor = true;
			this.btnAddAnswer.Click += new System.EventHandler(this.btnAddAnswer_Click);
			// 
			// pnlFormSaveCloseButtons
			// 
			this.pnlFormSaveCloseButtons.Controls.Add(this.btnClose);
			this.pnlFormSaveCloseButtons.Controls.Add(this.btnSave);
			resources.ApplyResources(this.pnlFormSaveCloseButtons, "pnlFormSaveCloseButtons");
			this.pnlFormSaveCloseButtons.Name = "pnlFormSaveCloseButtons";
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// btnSave
			// 
			resources.ApplyResources(this.btnSave, "btnSave");
			this.btnSave.Name = "btnSave";
			this.btnSave.UseVisualStyleBackColor = true;
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// FormRoomQsToAs
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.pnlFormSaveCloseButtons);
			this.Controls.Add(this.pnlData);
			this.Name = "FormRoomQsToAs";
			this.pnlData.ResumeLayout(false);
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel1.PerformLayout();
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
			this.splitContainer1.ResumeLayout(false);
			this.pnlFormSaveCloseButtons.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
