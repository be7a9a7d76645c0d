/*
 * A modal dialog that shows room questions in two multi-select lists and lets the user move them
 * between the lists. The constructor calls Initialize, which loads every question from a stored
 * procedure into the assigned list. Initialize runs again after each add or edit dialog closes.
 * The move handlers set m_bDirty, and CheckDirty, run before edit, add and close, offers to save.
 * The two selection handlers share m_bSelecting, so selecting in one list clears the other without
 * the handlers calling each other back.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;


namespace WeltaRiaEditor
{
	public class FormRoomsToRoomQuestions : System.Windows.Forms.Form
	{
		private EditorAppObject m_AO;
		/// <summary>
		/// True only while a selection handler is clearing the other list's selection.
		/// </summary>
		private bool m_bSelecting;
		/// <summary>
		/// Set by each item moved between the lists; cleared by a save, by answering No in
		/// CheckDirty, and by the constructor.
		/// </summary>
		private bool m_bDirty;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ListBox lstUnAssignedQuestions;
		private System.Windows.Forms.ListBox lstAssignedQuestions;
		private System.Windows.Forms.Button btnAssignAllQuestions;
		private System.Windows.Forms.Button btnUnAssignAllQuestions;
		private System.Windows.Forms.Button btnAssignSomeQuestions;
		private System.Windows.Forms.Button btnUnAssignSomeQuestions;
		private System.Windows.Forms.Label lblAvailableQuestions;
		private System.Windows.Forms.Label lblAssignedQuestions;
		private System.Windows.Forms.Button btnEditQuestion;
		private System.Windows.Forms.Button btnAddQuestion;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Panel pnlData;
		private System.Windows.Forms.Panel pnlFormSaveCloseButtons;
		private System.Windows.Forms.SplitContainer splitContainer1;

		public FormRoomsToRoomQuestions(EditorAppObject AO)
		{
			// Required for Windows Form Designer support
			InitializeComponent();
			
			m_AO = AO;
			if(m_AO!=null && m_AO.AppIcon != null)
				this.Icon = m_AO.AppIcon;
			this.StartPosition = FormStartPosition.CenterParent;

			this.Text = "Editor | Room | Questions";
			this.ShowInTaskbar = false;

			//split container
			this.splitContainer1.Panel1MinSize = this.splitContainer1.SplitterDistance;
			// Pins both panels at their designer size so the splitter cannot shrink either one;
			// e.g. width 600, distance 290 and splitter width 4 give Panel2MinSize 306.
			this.splitContainer1.Panel2MinSize = this.splitContainer1.Width - this.splitContainer1.SplitterDistance - this.splitContainer1.SplitterWidth;

			// Initialize needs a non-null AO, because it opens the connection through it.
			Initialize();

			// Initialize does not touch these flags, so the clean starting state is set here after
			// the lists are filled.
			m_bSelecting = false;
			m_bDirty = false;
		}

		/// <summary>
		/// Refills the assigned list with every question and empties the available list,
		/// so each question shows in one list only.
		/// </summary>
		private void Initialize()
		{
			lstAssignedQuestions.Items.Clear();
			lstUnAssignedQuestions.Items.Clear();

			// Nothing here opens the connection, so it must arrive open for ExecuteReader; the
			// outer finally disposes it, so each load uses its own connection.
			SqlConnection cn= m_AO.GetOpenBrandPPConnection(); 
			try
			{
				// The nested finally blocks release in reverse order: reader, then command, then
				// connection, even when a read throws.
				SqlCommand cmd = new SqlCommand("GetAllRoomQuestions", cn);
				try
				{
					cmd.CommandType=CommandType.StoredProcedure;
					// 900 seconds, i.e. 15 minutes.
					cmd.CommandTimeout = 900;					
					SqlDataReader dr = cmd.ExecuteReader();
					try
					{
						RoomQuestion oQ;

						while(dr.Read())
						{
							oQ = new RoomQuestion();
							// A NULL column makes these casts throw, which ends the load with the
							// list partly filled.
							oQ.QuestionID = (int) dr["QuestionID"];
							oQ.DisplayName = (string) dr["DisplayName"];

							// The list holds RoomQuestion objects, which the edit handler casts
							// back out of SelectedItems.
							lstAssignedQuestions.Items.Add(oQ);
						}
					}
					finally
					{
						dr.Close();
					}
				}
				finally
				{
					cmd.Dispose();
				}
			}
			finally
			{
				cn.Dispose();
			}
		}

		/// <summary>
		/// Clears the dirty flag after showing a confirmation; it reads neither list.
		/// </summary>
		private void SaveRoomsToRoomQuestions() 
		{
			MessageBox.Show("Questions Saved","Saved");
			m_bDirty = false;
		}

		/// <summary>
		/// Prompts only when dirty; either answer leaves m_bDirty false, because Yes goes through
		/// the save.
		/// </summary>
		private void CheckDirty()
		{
			if(m_bDirty)
			{
				//Save		
				if(MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					SaveRoomsToRoomQuestions();
				}
				else
				{
					// Clearing the flag after No stops the prompt from coming back on the next
					// action.
					m_bDirty = false;
				}
			}

		}


		private void EditQuestion(RoomQuestion oQ)
		{
			FormRoomQuestions frm = new FormRoomQuestions(oQ, m_AO);
			frm.ShowDialog(this);
			// A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
			frm.Dispose();

			// Reloads so an added or renamed question shows up; this also drops the current
			// selection.
			Initialize();

		}


		private void btnEditQuestion_Click(object sender, System.EventArgs e)
		{
			CheckDirty();

			// Zero or several selected items do nothing; this matches the Enabled rule in the
			// selection handler and also covers the double-click path.
			if(lstAssignedQuestions.SelectedItems.Count==1)
			{
				RoomQuestion oQ = (RoomQuestion) lstAssignedQuestions.SelectedItems[0];
				EditQuestion(oQ);
			}

		}

		private void btnAddQuestion_Click(object sender, System.EventArgs e)
		{
			CheckDirty();

			RoomQuestion oQ = new RoomQuestion();
			// This object is never added to a list; the reload after the dialog replaces both
			// lists from the database.
			oQ.QuestionID = -1;

			EditQuestion(oQ);
	
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			CheckDirty(); 

			// Setting DialogResult closes the modal dialog, and only after any save prompt.
			this.DialogResult = DialogResult.OK;
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// Saves directly without the CheckDirty prompt.
			SaveRoomsToRoomQuestions();
		}
		private void btnAssignAllQuestions_Click(object sender, System.EventArgs e)
		{
			object o;

			// Walks backward because each Remove shifts the later indexes; items arrive in the
			// target list in reverse order.
			for(int i = lstUnAssignedQuestions.Items.Count - 1; i >= 0; i--)
			{
				o = lstUnAssignedQuestions.Items[i];
				lstUnAssignedQuestions.Items.Remove(o);
				lstAssignedQuestions.Items.Add(o);
				m_bDirty = true;
			}

			// The source list is now empty, and this leaves no item selected in the receiving
			// list.
			lstAssignedQuestions.SelectedItems.Clear();
		}

		private void btnAssignSomeQuestions_Click(object sender, System.EventArgs e)
		{
			object o;

			// Removing an item also drops it from SelectedItems, so only a backward walk keeps the
			// lower indexes valid.
			for(int i = lstUnAssignedQuestions.SelectedItems.Count - 1; i >= 0; i--)
			{
				o = lstUnAssignedQuestions.SelectedItems[i];
				lstUnAssignedQuestions.Items.Remove(o);
				lstAssignedQuestions.Items.Add(o);
				// The flag is set inside the loop, so an empty selection leaves it unchanged.
				m_bDirty = true;
			}
		}

		private void btnUnAssignSomeQuestions_Click(object sender, System.EventArgs e)
		{
			object o;

			// Backward walk: with items 1 and 3 selected, SelectedItems[1] (item 3) goes first,
			// then SelectedItems[0] (item 1), and both indexes stay valid.
			for(int i = lstAssignedQuestions.SelectedItems.Count-1; i >= 0; i--)
			{
				o = lstAssignedQuestions.SelectedItems[i];
				lstAssignedQuestions.Items.Remove(o);
				lstUnAssignedQuestions.Items.Add(o);
				m_bDirty = true;
			}
		}

		private void btnUnAssignAllQuestions_Click(object sender, System.EventArgs e)
		{
			object o;

			for(int i = lstAssignedQuestions.Items.Count - 1; i >= 0; i--)
			{
				o = lstAssignedQuestions.Items[i];
				lstAssignedQuestions.Items.Remove(o);
				lstUnAssignedQuestions.Items.Add(o);
				m_bDirty = true;
			}

			lstUnAssignedQuestions.SelectedItems.Clear();

		}

		private void lstAssignedQuestions_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(!m_bSelecting)
			{
				// Clearing the other list raises its SelectedIndexChanged; the flag stops that
				// handler from clearing this list in turn.
				m_bSelecting=true;
				lstUnAssignedQuestions.SelectedItems.Clear();

				m_bSelecting=false;
			}

			// Selecting in the other list clears this one and raises this handler, which disables
			// Edit.
			btnEditQuestion.Enabled = (lstAssignedQuestions.SelectedItems.Count == 1);
		}

		private void lstUnAssignedQuestions_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(!m_bSelecting)
			{
				m_bSelecting=true;
				// Same guard as the assigned-list handler, in the other direction.
				lstAssignedQuestions.SelectedItems.Clear();
				m_bSelecting=false;
			}

		}

		private void lstAssignedQuestions_DoubleClick(object sender, System.EventArgs e)
		{
			// Double-click goes through the same dirty check and single-selection rule as the Edit
			// button.
			this.btnEditQuestion_Click(sender, e);
		}

		#region Windows Form Designer generated code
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

		/// <summary>
		/// Both lists use MultiExtended selection, which is why the move handlers walk
		/// SelectedItems. Positions and texts come from the form's resources.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormRoomsToRoomQuestions));
			this.lstUnAssignedQuestions = new System.Windows.Forms.ListBox();
			this.lstAssignedQuestions = new System.Windows.Forms.ListBox();
			this.btnAssignAllQuestions = new System.Windows.Forms.Button();
			this.btnUnAssignAllQuestions = new System.Windows.Forms.Button();
			this.btnAssignSomeQuestions = new System.Windows.Forms.Button();
			this.btnUnAssignSomeQuestions = new System.Windows.Forms.Button();
			this.lblAvailableQuestions = new System.Windows.Forms.Label();
			this.lblAssignedQuestions = new System.Windows.Forms.Label();
			this.btnEditQuestion = new System.Windows.Forms.Button();
			this.btnAddQuestion = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnSave = new System.Windows.Forms.Button();
			this.pnlData = new System.Windows.Forms.Panel();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.pnlFormSaveCloseButtons = new System.Windows.Forms.Panel();
			this.pnlData.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.pnlFormSaveCloseButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// lstUnAssignedQuestions
			// 
			resources.ApplyResources(this.lstUnAssignedQuestions, "lstUnAssignedQuestions");
			this.lstUnAssignedQuestions.FormattingEnabled = true;
			this.lstUnAssignedQuestions.Name = "lstUnAssignedQuestions";
			this.lstUnAssignedQuestions.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.lstUnAssignedQuestions.SelectedIndexChanged += new System.EventHandler(this.lstUnAssignedQuestions_SelectedIndexChanged);
			// 
			// lstAssignedQuestions
			// 
			resources.ApplyResources(this.lstAssignedQuestions, "lstAssignedQuestions");
			this.lstAssignedQuestions.FormattingEnabled = true;
			this.lstAssignedQuestions.Name = "lstAssignedQuestions";
			this.lstAssignedQuestions.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.lstAssignedQuestions.SelectedIndexChanged += new System.EventHandler(this.lstAssignedQuestions_SelectedIndexChanged);
			this.lstAssignedQuestions.DoubleClick += new System.EventHandler(this.lstAssignedQuestions_DoubleClick);
			// 
			// btnAssignAllQuestions
			// 
			resources.ApplyResources(this.btnAssignAllQuestions, "btnAssignAllQuestions");
			this.btnAssignAllQuestions.Name = "btnAssignAllQuestions";
			this.btnAssignAllQuestions.UseVisualStyleBackColor = true;
			this.btnAssignAllQuestions.Click += new System.EventHandler(this.btnAssignAllQuestions_Click);
			// 
			// btnUnAssignAllQuestions
			// 
			resources.ApplyResources(this.btnUnAssignAllQuestions, "btnUnAssignAllQuestions");
			this.btnUnAssignAllQuestions.Name = "btnUnAssignAllQuestions";
			this.btnUnAssignAllQuestions.UseVisualStyleBackColor = true;
			this.btnUnAssignAllQuestions.Click += new System.EventHandler(this.btnUnAssignAllQuestions_Click);
			// 
			// btnAssignSomeQuestions
			// 
			resources.ApplyResources(this.btnAssignSomeQuestions, "btnAssignSomeQuestions");
			this.btnAssignSomeQuestions.Name = "btnAssignSomeQuestions";
			this.btnAssignSomeQuestions.UseVisualStyleBackColor = true;
			this.btnAssignSomeQuestions.Click += new System.EventHandler(this.btnAssignSomeQuestions_Click);
			// 
			// btnUnAssignSomeQuestions
			// 
			resources.ApplyResources(this.btnUnAssignSomeQuestions, "btnUnAssignSomeQuestions");
			this.btnUnAssignSomeQuestions.Name = "btnUnAssignSomeQuestions";
			this.btnUnAssignSomeQuestions.UseVisualStyleBackColor = true;
			this.btnUnAssignSomeQuestions.Click += new System.EventHandler(this.btnUnAssignSomeQuestions_Click);
			// 
			// lblAvailableQuestions
			// 
			resources.ApplyResources(this.lblAvailableQuestions, "lblAvailableQuestions");
			this.lblAvailableQuestions.Name = "lblAvailableQuestions";
			// 
			// lblAssignedQuestions
			// 
			resources.ApplyResources(this.lblAssignedQuestions, "lblAssignedQuestions");
			this.lblAssignedQuestions.Name = "lblAssignedQuestions";
			// 
			// btnEditQuestion
			// 
			resources.ApplyResources(this.btnEditQuestion, "btnEditQuestion");
			this.btnEditQuestion.Name = "btnEditQuestion";
			this.btnEditQuestion.UseVisualStyleBackColor = true;
			this.btnEditQuestion.Click += new System.EventHandler(this.btnEditQuestion_Click);
			// 
			// btnAddQuestion
			// 
			resources.ApplyResources(this.btnAddQuestion, "btnAddQuestion");
			this.btnAddQuestion.Name = "btnAddQuestion";
			this.btnAddQuestion.UseVisualStyleBackColor = true;
			this.btnAddQuestion.Click += new System.EventHandler(this.btnAddQuestion_Click);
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
			this.splitContainer1.Panel1.Controls.Add(this.lblAvailableQuestions);
			this.splitContainer1.Panel1.Controls.Add(this.btnUnAssignSomeQuestions);
			this.splitContainer1.Panel1.Controls.Add(this.lstUnAssignedQuestions);
			this.splitContainer1.Panel1.Controls.Add(this.btnAssignSomeQuestions);
			this.splitContainer1.Panel1.Controls.Add(this.btnAssignAllQuestions);
			this.splitContainer1.Panel1.Controls.Add(this.btnUnAssignAllQuestions);
			resources.ApplyResources(this.splitContainer1.Panel1, "splitContainer1.Panel1");
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.lblAssignedQuestions);
			this.splitContainer1.Panel2.Controls.Add(this.btnEditQuestion);
			this.splitContainer1.Panel2.Controls.Add(this.lstAssignedQuestions);
			this.splitContainer1.Panel2.Controls.Add(this.btnAddQuestion);
			// 
			// pnlFormSaveCloseButtons
			// 
			this.pnlFormSaveCloseButtons.Controls.Add(this.btnClose);
			this.pnlFormSaveCloseButtons.Controls.Add(this.btnSave);
			resources.ApplyResources(this.pnlFormSaveCloseButtons, "pnlFormSaveCloseButtons");
			this.pnlFormSaveCloseButtons.Name = "pnlFormSaveCloseButtons";
			// 
			// FormRoomsToRoomQuestions
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.pnlData);
			this.Controls.Add(this.pnlFormSaveCloseButtons);
			this.Name = "FormRoomsToRoomQuestions";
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
