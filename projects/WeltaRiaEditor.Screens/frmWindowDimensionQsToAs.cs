/*
 * Dialog that edits which answers are linked to one window and dimension pair. Loading fills
 * AnswerList with every answer from WindowDimensionAnswers and Answers with the answers already
 * linked to the pair, then drops the linked ones from AnswerList so each answer sits in only one
 * list box. The add and remove buttons move the same Answer objects between the two in-memory
 * lists and redraw both boxes. Nothing reaches the database until a save, which replaces all links
 * for the pair with the contents of Answers. The bDirty flag, set by every move, decides whether a
 * save prompt appears before editing answers or closing.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Data;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmWindowDimensionQsToAs.
	/// </summary>
	public class frmWindowDimensionQsToAs : System.Windows.Forms.Form
	{
		private int iWindowID;
		private Dimension iDimension;
		private WeltaRiaEditor.EditorAppObject m_AO;

        /// <summary>
        /// Answers that can still be linked, shown in lstAnswerList.
        /// </summary>
        private AnswerList AnswerList;
        /// <summary>
        /// Answers linked to the window and dimension, shown in lstAnswers; this is the list a save
        /// writes out.
        /// </summary>
        private AnswerList Answers;

        /// <summary>
        /// Loaded with the same Answer instances as Answers when the link rows are read.
        /// </summary>
        private AnswerList AOrig;

		/// <summary>
		/// Set by each add or remove handler; cleared after a save, when the save prompt is
		/// declined, and at the end of the constructor.
		/// </summary>
		private bool bDirty;

		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstAnswers;

		private System.Windows.Forms.ListBox lstAnswerList;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Initialize opens its connection through m_AO without a null check, so AO must be
		/// non-null even though the icon line checks it.
		/// </summary>
		public frmWindowDimensionQsToAs(Dimension oD, int WindowID, WeltaRiaEditor.EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			iDimension = oD;
			iWindowID = WindowID;
			m_AO = AO;
			if( m_AO != null && m_AO.AppIcon != null ) this.Icon = m_AO.AppIcon;

			Initialize();

			// Starts clean, because Initialize only loads data and never sets the flag.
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowDimensionQsToAs));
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
            // frmWindowDimensionQsToAs
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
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
            this.Name = "frmWindowDimensionQsToAs";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Rebuilds both lists from the database and discards any unsaved moves, which is why
		/// butEdit_Click calls CheckDirty before calling this again.
		/// </summary>
		private void Initialize()
		{
            lstAnswerList.Items.Clear();
            lstAnswers.Items.Clear();

            this.AnswerList = new AnswerList();

            string sql = "select AnswerID, DisplayName, FloatValue from WindowDimensionAnswers order by DisplayName";

            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader sdread = cmd.ExecuteReader())
                    {
                        while (sdread.Read())
                        {
                            // Each row's text is DisplayName, " - ", then FloatValue in the
                            // current culture, or the literal "null" when the column is DB null;
                            // for example, "Width" with 1.5 becomes "Width - 1.5".
                            string Value = "null";
                            if (!sdread.IsDBNull(2))
                            {
                                Double f = sdread.GetDouble(2);
                                Value = f.ToString();
                            }

                            Answer answer = new Answer();
                            answer.AnswerID = sdread.GetGuid(0);
                            answer.DisplayName = sdread.GetString(1) + " - " + Value;
                            AnswerList.Add(answer);
                        }
                        sdread.Close();
                    }
                }

                // Both lists are created before the second query, using the full answer count as
                // their initial capacity.
                Answers = new AnswerList(AnswerList.Count);
                AOrig = new AnswerList(AnswerList.Count);
                sql = "select WindowDimensionsToDimensionAnswers.AnswerID, WindowDimensionAnswers.DisplayName, WindowDimensionAnswers.FloatValue" +
                    " from WindowDimensionsToDimensionAnswers inner join WindowDimensionAnswers" +
                    " on WindowDimensionsToDimensionAnswers.AnswerID = WindowDimensionAnswers.AnswerID" +
                    " where WindowDimensionsToDimensionAnswers.WindowID = @WindowID and WindowDimensionsToDimensionAnswers.DimensionID = @DimensionID" +
                    " order by WindowDimensionAnswers.DisplayName";
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    cmd.Parameters.AddWithValue("@DimensionID", iDimension.DimensionID);
                    using (SqlDataReader sdread = cmd.ExecuteReader())
                    {
                        while (sdread.Read())
                        {
                            string Value = "null";
                            if (!sdread.IsDBNull(2))
                            {
                                Double f = sdread.GetDouble(2);
                                Value = f.ToString();
                            }

                            Answer answer = new Answer();
                            answer.AnswerID = sdread.GetGuid(0);
                            answer.DisplayName = sdread.GetString(1) + " - " + Value;
                            Answers.Add(answer);
                            AOrig.Add(answer);
                        }
                        sdread.Close();
                    }
                }
            }
            // Matching is by AnswerID rather than by reference, because the linked Answer objects
            // are separate instances from those read by the first query.
            foreach (Answer ans in Answers)
            {
                AnswerList.RemoveByID(ans.AnswerID);
            }

            DisplayLists();
            return;
		}

		/// <summary>
		/// Clears and refills both boxes from the in-memory lists, adding the Answer objects
		/// themselves, so selections can later be restored by object; BeginUpdate and EndUpdate
		/// suppress redraws while the items are added.
		/// </summary>
		private void DisplayLists()
		{
			this.lstAnswerList.Items.Clear();
            this.lstAnswerList.BeginUpdate();
            foreach (Answer ans in this.AnswerList)
            {
                this.lstAnswerList.Items.Add(ans);
            }
			this.lstAnswerList.EndUpdate();

			this.lstAnswers.Items.Clear();
			this.lstAnswers.BeginUpdate();
            foreach (Answer ans in this.Answers)
            {
                this.lstAnswers.Items.Add(ans);
            }
            this.lstAnswers.EndUpdate();

			return;
		}

		private void butEdit_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Opens the answers dialog for this window and dimension, then Initialize reloads
			// whatever the database holds once it closes.
			using (frmWindowDimensionAnswers dlg = new frmWindowDimensionAnswers(iWindowID, iDimension.DimensionID, m_AO))
				dlg.ShowDialog(this);
			Initialize();
		}

		/// <summary>
		/// Moves every available answer to the linked list and empties the available list after the
		/// loop, rather than removing items inside it.
		/// </summary>
		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
            foreach (Answer ans in this.AnswerList)
            {
                this.Answers.Add(ans);
            }
            this.AnswerList.Clear();
			DisplayLists();
			this.lstAnswerList.SelectedIndex = -1;
			this.lstAnswers.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (lstAnswerList.SelectedItems.Count < 1)
				return;

            // Remembers the moved items so they can be reselected in lstAnswers after DisplayLists
            // rebuilds it.
            List<Answer> aList = new List<Answer>(lstAnswerList.SelectedItems.Count);
			// Only the backing lists change inside this loop; the list box and its SelectedItems
			// stay intact until DisplayLists runs.
			foreach (Answer ans in lstAnswerList.SelectedItems)
			{
				this.Answers.Add(ans);
				this.AnswerList.Remove(ans);
				aList.Add(ans);
			}
			DisplayLists();

			bDirty = true;
			// Clears the selection in both boxes, then reselects the moved items in lstAnswers;
			// this works because the same Answer objects were added there, so selecting two items
			// and pressing Add leaves those two highlighted on the right.
			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;
            foreach (Answer ind in aList)
			{
                this.lstAnswers.SelectedItems.Add(ind);
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
            if (lstAnswers.SelectedItems.Count < 1)
				return;

            // Mirror of butAdd_Click: moves the selected linked answers back to the available list
            // and reselects them there.
            List<Answer> aList = new List<Answer>(lstAnswers.SelectedItems.Count);
            foreach (Answer ans in lstAnswers.SelectedItems)
			{
                this.AnswerList.Add(ans);
                this.Answers.Remove(ans);
                aList.Add(ans);
			}
			DisplayLists();

			bDirty = true;
			lstAnswerList.SelectedIndex = -1;
			lstAnswers.SelectedIndex = -1;
			foreach (var ans in aList)
			{
                this.lstAnswerList.SelectedItems.Add(ans);
			}
		}

		/// <summary>
		/// Returns every linked answer to the available list and empties Answers after the loop.
		/// </summary>
		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
            foreach (Answer ans in this.Answers)
            {
                this.AnswerList.Add(ans);
            }
            this.Answers.Clear();
			DisplayLists();
			this.lstAnswerList.SelectedIndex = -1;
			this.lstAnswers.SelectedIndex = -1;
		}

		/// <summary>
		/// Replaces all link rows for the pair: it first deletes every row for WindowID and
		/// DimensionID, then inserts one row per entry in Answers; if Answers is empty, the pair
		/// ends up with no links.
		/// </summary>
		private void SaveWindowDimensionQsToAs()
		{
			string sql;

			sql = "delete from WindowDimensionsToDimensionAnswers where WindowID = @WindowID and DimensionID = @DimensionID";
			using (SqlConnection CBConnection = m_AO.GetOpenBrandPPConnection())
			{
				using (SqlCommand cmd = new SqlCommand(sql, CBConnection))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@WindowID", iWindowID);
					cmd.Parameters.AddWithValue("@DimensionID", iDimension.DimensionID);
					cmd.ExecuteNonQuery();
				}

				sql = "insert into WindowDimensionsToDimensionAnswers(DimensionID, WindowID, AnswerID) values(@DimensionID, @WindowID, @AnswerID)";
                foreach (Answer ans in this.Answers)
                {
                    // Builds a new command for each answer, carrying the same three parameters.
                    using (SqlCommand cmd = new SqlCommand(sql, CBConnection))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@DimensionID", iDimension.DimensionID);
                        cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                        cmd.Parameters.AddWithValue("@AnswerID", ans.AnswerID);
                        cmd.ExecuteNonQuery();
                    }
                }

            }
            // Reached only if every command completes; if a command throws, the flag stays set.
            bDirty = false;
			return;
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveWindowDimensionQsToAs();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// Offers to save pending changes, then closes with OK whichever answer is chosen.
			CheckDirty();
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Prompts only when bDirty is set; Yes saves, and No just clears the flag, leaving the
		/// unsaved moves in the in-memory lists.
		/// </summary>
		private void CheckDirty()
		{
			if( bDirty )
			{
				if( System.Windows.Forms.MessageBox.Show("Save current record?", "Save", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes )
				{
					SaveWindowDimensionQsToAs();
				}
				else
				{
					bDirty = false;
				}
			}
			return;
		}
	}
}
