/*
 * Edits which window sets are included by one window set, stored as rows in the Inclusions table.
 * Initialize loads every window set and the current inclusions into three ArrayLists, and
 * DisplayLists copies two of them into the list boxes. The add and remove handlers move WindowSet
 * objects between the lists in memory and mark the form dirty. Nothing reaches the database until
 * SaveInclusions compares the edited list with the snapshot taken at load, deleting dropped rows
 * and inserting new ones. Cancel offers to save pending edits before closing.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
	public class frmInclusions : System.Windows.Forms.Form
	{
		public frmInclusions(int WindowSetID, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			if(AO != null && AO.AppIcon != null )
			{
				this.Icon = AO.AppIcon;
			}
			// _appObject and iWindowSetID must be set before Initialize runs, because it opens its
			// connection through _appObject and filters the inclusion query by the id.
			_appObject=AO;

			//Take the passed parameter and store it in a private variable
			this.iWindowSetID = WindowSetID;

			//This bit of code will initialize the lists used to transfer items between
			//the two lists.
			this.Initialize();
			// The freshly loaded lists count as unedited, so closing right away does not prompt to
			// save.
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

		private int iWindowSetID;
		private EditorAppObject _appObject;
		/// <summary>
		/// NotInc holds sets offered for inclusion, Inc the sets included now, and IncOrig the
		/// included sets as last loaded or saved. SaveInclusions diffs Inc against IncOrig with
		/// ArrayList.Contains.
		/// </summary>
		private ArrayList NotInc, Inc, IncOrig;
		/// <summary>
		/// Set by every move between the lists, and cleared by a completed save or by answering No
		/// in CheckDirty.
		/// </summary>
		private bool bDirty;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstStack;
		private System.Windows.Forms.ListBox lstNotStack;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.ComponentModel.Container components = null;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WeltaRiaEditor.frmInclusions));
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstStack = new System.Windows.Forms.ListBox();
            this.lstNotStack = new System.Windows.Forms.ListBox();
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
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
            // lstStack
            // 
            resources.ApplyResources(this.lstStack, "lstStack");
            this.lstStack.Name = "lstStack";
            this.lstStack.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // lstNotStack
            // 
            resources.ApplyResources(this.lstNotStack, "lstNotStack");
            this.lstNotStack.Name = "lstNotStack";
            this.lstNotStack.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // frmInclusions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.butCancel;
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstStack);
            this.Controls.Add(this.lstNotStack);
            this.Name = "frmInclusions";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private void Initialize()
		{
			//Clear the listboxes
			lstNotStack.Items.Clear();
			lstStack.Items.Clear();

			// Every window set starts in NotInc, including the one being edited; only the sets it
			// already includes are taken out later.
			string sql = "select WindowSetID, Name from WindowSets";
			WindowSet ws;

            using (SqlConnection con = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, con))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        NotInc = new ArrayList();
                        // IncOrig is created here but filled by the second query, alongside Inc.
                        IncOrig = new ArrayList();

                        while (rdr.Read())
                        {
                            ws = new WindowSet();
                            ws.WindowSetID = rdr.GetInt32(0);
                            ws.stext = rdr.GetString(1);

                            NotInc.Add(ws);
                        }
                    }
                }

                // The join supplies the name of each included set for this window set.
                sql = "select Inclusions.WindowSetIncluded, WindowSets.Name " +
                    "from Inclusions inner join WindowSets " +
                    "on Inclusions.WindowSetIncluded = WindowSets.WindowSetID " +
                    "where Inclusions.WindowSetID = @WindowSetID";

                using (SqlCommand cmd = new SqlCommand(sql, con))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        Inc = new ArrayList();

                        while (rdr.Read())
                        {
                            ws = new WindowSet();
                            ws.WindowSetID = rdr.GetInt32(0);
                            ws.stext = rdr.GetString(1);

                            Inc.Add(ws);
                            // The same instance goes into both lists, so Contains in
                            // SaveInclusions recognises an unchanged inclusion by that shared
                            // object.
                            IncOrig.Add(ws);
                        }

                        rdr.Close();
                    }
                }
            }

            //This bit of code uses the two lists to determine which window sets belong where
            List<WindowSet> toRemove = new List<WindowSet>(Inc.Count);
            // NotInc and Inc hold separate instances from the two queries, so they are matched by
            // WindowSetID. Matches are collected first and removed afterwards, because removing
            // from NotInc while enumerating it would throw. Example: NotInc with IDs 1, 2, 3 and
            // Inc with 2 leaves NotInc as 1 and 3.
            foreach (WindowSet i in Inc)
            {
                foreach (WindowSet n in NotInc)
                {
                    if (n.WindowSetID == i.WindowSetID)
                    {
                        toRemove.Add(n);
                        break;
                    }
                }
            }
            foreach (var item in toRemove)
            {
                NotInc.Remove(item);
            }

            DisplayLists();
		}

		/// <summary>
		/// Rebuilds both boxes from the ArrayLists, so any selection is lost and callers reapply it
		/// afterwards.
		/// </summary>
		private void DisplayLists()
		{
			lstNotStack.Items.Clear();
			lstNotStack.BeginUpdate();
			foreach(WindowSet ws in NotInc)
			{
				lstNotStack.Items.Add(ws);
			}
			lstNotStack.EndUpdate();

			lstStack.Items.Clear();
			lstStack.BeginUpdate();
			foreach(WindowSet ws in Inc)
			{
				lstStack.Items.Add(ws);
			}
			lstStack.EndUpdate();
		}

		/// <summary>
		/// Appends in NotInc order, then replaces NotInc with a new empty list.
		/// </summary>
		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach(WindowSet ws in NotInc)
			{
				Inc.Add(ws);
			}
			NotInc = new ArrayList();
			DisplayLists();

			lstNotStack.SelectedIndex = -1;
			lstStack.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			// With no selection the click does nothing and the form stays clean.
			if(lstNotStack.SelectedItems.Count != 0)
			{
				//This algorithm transfers all selected items from the left to the right list
				List<WindowSet> toSelect = new List<WindowSet>(lstNotStack.SelectedItems.Count);
                // Only the ArrayLists change inside this loop; the list box it enumerates is not
                // touched until DisplayLists. toSelect remembers the moved items so they can be
                // reselected on the right after the rebuild.
                foreach (WindowSet ws in lstNotStack.SelectedItems)
				{
					Inc.Add(ws);
					NotInc.Remove(ws);
                    toSelect.Add(ws);
				}
				DisplayLists();
				bDirty = true;
				lstNotStack.SelectedIndex = -1;
				lstStack.SelectedIndex = -1;
				foreach(WindowSet ws in toSelect)
				{
					lstStack.SelectedItems.Add(ws);
				}
			}
		}

		/// <summary>
		/// Mirror of butAdd_Click: moves the selected items back to NotInc and reselects them in
		/// the left box.
		/// </summary>
		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if(lstStack.SelectedItems.Count != 0)
			{
				//This algorithm transfers all selected items from the right to the left list
				List<WindowSet> toSelect = new List<WindowSet>(lstStack.SelectedItems.Count);
                foreach (WindowSet ws in lstStack.SelectedItems)
				{
					NotInc.Add(ws);
					Inc.Remove(ws);
                    toSelect.Add(ws);
				}
				DisplayLists();
				bDirty = true;
				lstNotStack.SelectedIndex = -1;
				lstStack.SelectedIndex = -1;
				foreach(WindowSet ws in toSelect)
				{
					lstNotStack.SelectedItems.Add(ws);
				}
			}
		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach(WindowSet ws in Inc)
			{
				NotInc.Add(ws);
			}
			Inc = new ArrayList();
			DisplayLists();

			lstNotStack.SelectedIndex = -1;
			lstStack.SelectedIndex = -1;
		}

		private void SaveInclusions()
		{
            string sql;
            bool bDone = false;
            List<int> removedIDs = new List<int>();

            sql = "delete from Inclusions where WindowSetID = @WindowSetID" +
                " and WindowSetIncluded in (";
            foreach (WindowSet ws in IncOrig)
            {
                if (Inc.Contains(ws) == false)
                {
                    bDone = true;
                    sql = sql + "@inc" + removedIDs.Count.ToString() + ", ";
                    removedIDs.Add(ws.WindowSetID);
                }
            }


            using (SqlConnection con = _appObject.GetOpenBrandPPConnection())
            {
                if (bDone == true)
                {
                    // Removes the trailing ", " left by the loop before closing the parenthesis.
                    using (SqlCommand cmd = new SqlCommand(sql.Remove(sql.Length - 2, 2) + ")", con))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                        for (int i = 0; i < removedIDs.Count; i++)
                        {
                            cmd.Parameters.AddWithValue("@inc" + i.ToString(), removedIDs[i]);
                        }
                        try
                        {
                            cmd.ExecuteNonQuery();
                        }
                        catch (SqlException sqlEx)
                        {
                            // A failed delete is reported and the save stops, leaving the edits unsaved.
                            var x = MessageBox.Show(sqlEx.Message);
                            return;
                        }
                    }
                }


                // This insert has no column list, so it depends on the Inclusions columns being in
                // the order WindowSetID, WindowSetIncluded. Each new inclusion gets its own
                // command on the shared connection.
                sql = "insert into Inclusions values(@WindowSetID, @WindowSetIncluded)";

                foreach (WindowSet ws in Inc)
                {
                    if (IncOrig.Contains(ws) == false)
                    {
                        using (SqlCommand cmd = new SqlCommand(sql, con))
                        {
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                            cmd.Parameters.AddWithValue("@WindowSetIncluded", ws.WindowSetID);
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
            }
            // Takes a copy rather than a reference, because butAdd_Click and butRemove_Click
            // change Inc in place. Later saves then diff against what is now stored.
            IncOrig = new ArrayList(Inc);
            bDirty = false;
            MessageBox.Show("Stacking Inclusions have been saved.", "Saved");
        }

        private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveInclusions();
		}

		/// <summary>
		/// The form's result is set to Cancel whichever answer is given in CheckDirty, so a save
		/// made there does not change the result.
		/// </summary>
		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			this.DialogResult = DialogResult.Cancel;
		}

		#region UI Refresh Methods
		/// <summary>
		/// Yes calls SaveInclusions. No only clears the flag; the in-memory lists keep their edits.
		/// </summary>
		private void CheckDirty()
		{
			if(bDirty)
			{
				DialogResult dResult = MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo);

				if(dResult == DialogResult.Yes)
				{
					SaveInclusions();
				}
				else
				{
					bDirty = false;
				}
			}
		}
		#endregion
	}
}
