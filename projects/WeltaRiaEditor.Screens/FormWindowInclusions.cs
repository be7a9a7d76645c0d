/*
 * Lets the user choose which other windows are included for one window, and writes that choice to
 * the CustomUnitInclusions table. The constructor calls Initialize, which reads every window and
 * the window's current inclusions from the database into three WindowList collections: NotInc
 * (available), Inc (included) and IncOrig (included as last loaded or saved). The four move
 * buttons shift Window objects between NotInc and Inc, redraw both list boxes through DisplayLists
 * and set bDirty. SaveInclusions compares Inc with IncOrig, deletes rows for windows that were
 * dropped and inserts rows for windows that were added, then makes the current state the new
 * baseline.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using System.Data.SqlClient;

namespace WeltaRiaEditor
{
	public class FormWindowInclusions : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstStack;
		private System.Windows.Forms.ListBox lstNotStack;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        private int iWindowID;
		private EditorAppObject _appObject;
        private WindowList NotInc;
        private WindowList Inc;
        /// <summary>
        /// Included windows as stored in the database; SaveInclusions compares Inc against it to
        /// decide which rows to delete and which to insert.
        /// </summary>
        private WindowList IncOrig;
		/// <summary>
		/// Set by each move button that changes the lists, and cleared after a save or after a
		/// declined save prompt.
		/// </summary>
		bool bDirty;
		public FormWindowInclusions(int WindowID, EditorAppObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			_appObject = appObject;
            iWindowID = WindowID;

			Initialize();
			// Initialize does not touch bDirty, so it is cleared here and the form opens with no
			// pending changes.
			this.bDirty = false;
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
		
		//Loads all windows and the windows already included for the current window.

		void Initialize()
		{
			lstNotStack.Items.Clear();
			lstStack.Items.Clear();

            string sql = "select WindowID, Name from Windows";
            using (SqlConnection conn = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {//Executes SQL query
                        // Starts with every row of the Windows table, including the window being
                        // edited; the included ones are taken out after the second query.
                        NotInc = new WindowList();

                        while (dr.Read())
                        {
                            Window o = new Window();
                            o.WindowID = dr.GetInt32(0);
                            o.stext = dr.GetString(1);

                            NotInc.Add(o);
                        }
                        dr.Close();
                    }
                }

                sql = "select CustomUnitInclusions.WindowIncluded, Windows.Name from CustomUnitInclusions " +
                            "inner join Windows " +
                            "on CustomUnitInclusions.WindowIncluded = Windows.WindowID " +
                            "where CustomUnitInclusions.WindowID = @WindowID";
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {//Executes SQL query
                        Inc = new WindowList(NotInc.Count);
                        IncOrig = new WindowList(NotInc.Count);

                        while (dr.Read())
                        {
                            Window o = new Window();
                            o.WindowID = dr.GetInt32(0);
                            o.stext = dr.GetString(1);

                            Inc.Add(o);
                            IncOrig.Add(o);
                        }
                        dr.Close();
                    }
                }
            }
			// Removal goes by WindowID because the Window objects in NotInc are separate instances
			// from the ones built for Inc. Example: window 7 read by both queries exists as two
			// objects, and only its ID ties them together.
			foreach(Window o in Inc)
			{
                NotInc.RemoveByID(o.WindowID);
			}

            DisplayLists();
		}

		/// <summary>
		/// Rebuilds both list boxes from scratch in collection order, so the selection indexes that
		/// callers set afterwards refer to positions in NotInc and Inc.
		/// </summary>
		private void DisplayLists()
		{
			lstNotStack.Items.Clear();
			lstNotStack.BeginUpdate();
            foreach (Window o in NotInc)
			{
				lstNotStack.Items.Add(o);
			}
			lstNotStack.EndUpdate();

			lstStack.Items.Clear();
			lstStack.BeginUpdate();
            foreach (Window o in Inc)
			{
				lstStack.Items.Add(o);
			}
			lstStack.EndUpdate();
		}
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormWindowInclusions));
            this.butSave = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstStack = new System.Windows.Forms.ListBox();
            this.lstNotStack = new System.Windows.Forms.ListBox();
            this.butCancel = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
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
            // 
            // lstNotStack
            // 
            resources.ApplyResources(this.lstNotStack, "lstNotStack");
            this.lstNotStack.Name = "lstNotStack";
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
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
            // FormWindowInclusions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstStack);
            this.Controls.Add(this.lstNotStack);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.panel1);
            this.MinimizeBox = false;
            this.Name = "FormWindowInclusions";
            this.ShowIcon = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
            foreach (Window o in NotInc)
			{
				Inc.Add(o);
			}
			NotInc.Clear();

			DisplayLists();
			// After a bulk move no item is highlighted in either list.
			lstNotStack.SelectedIndex = -1;
			lstStack.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			// Does nothing when no item is selected, so bDirty stays as it was.
			if(lstNotStack.SelectedItem != null)
			{
				bDirty = true;
                Window o = (Window)lstNotStack.SelectedItem;
				Inc.Add(o);
				NotInc.Remove(o);

				DisplayLists();
				lstNotStack.SelectedIndex = -1;
				// Selects the last row of the included list; with four windows included, Inc.Count
				// - 1 is index 3.
				lstStack.SelectedIndex = Inc.Count - 1;
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if(lstStack.SelectedItem != null)
			{
				bDirty = true;
                Window o = (Window)lstStack.SelectedItem;
				NotInc.Add(o);
				Inc.Remove(o);

				DisplayLists();
				// Selects the last row of the available list, in the same way as butAdd_Click does
				// for the included list.
				lstNotStack.SelectedIndex = NotInc.Count - 1;
				lstStack.SelectedIndex = -1;
			}
		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
            foreach (Window o in Inc)
			{
				NotInc.Add(o);
			}

			Inc.Clear();

			DisplayLists();
			lstNotStack.SelectedIndex = -1;
			lstStack.SelectedIndex = -1;
		}

		/// <summary>
		/// This method updates the database for the current unit with the current stacking inclusions.
		/// </summary>
		private void SaveInclusions()
		{//This statement removes the inclusions that are no longer in the list for the current unit.
			string sql;
			// The delete statement is sent only when this becomes true, because with no removed
			// windows the in-list would be empty.
			bool checkDelete = false;	
            List<int> deleteIDs = new List<int>();

            sql = "delete from CustomUnitInclusions where WindowID = @WindowID and WindowIncluded in (";

            foreach (Window o in IncOrig)
            {
                if (!Inc.Contains(o))
                {
                    checkDelete = true;
                    // Each removed window gets its own numbered parameter whose number is its
                    // position in deleteIDs. Example: removing windows 5 and 9 builds "in
                    // (@Included0, @Included1, " with deleteIDs [5, 9].
                    sql += "@Included" + deleteIDs.Count.ToString() + ", ";
                    deleteIDs.Add(o.WindowID);
                }
            }

            using (SqlConnection conn = _appObject.GetOpenBrandPPConnection())
            {
                if (checkDelete)
                {
                    // Strips the trailing ", " and closes the list, giving "in (@Included0,
                    // @Included1)" for the example above.
                    using (SqlCommand cmd = new SqlCommand(sql.Remove(sql.Length - 2, 2) + ")", conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                        for (int i = 0; i < deleteIDs.Count; i++)
                        {
                            cmd.Parameters.AddWithValue("@Included" + i.ToString(), deleteIDs[i]);
                        }
                        // A SqlException from the delete is shown to the user and saving goes on
                        // with the inserts.
                        try
                        {
                            cmd.ExecuteNonQuery();
                        }
                        catch(SqlException sex)
                        {
                            MessageBox.Show(sex.Message);
                        }
                    }
                }

                //This part adds the new inclusions

					sql = "insert into CustomUnitInclusions values(@WindowID, @WindowIncluded)";

					// One insert per window that is in Inc but not in IncOrig; exceptions from
					// these inserts are not caught here.
					foreach(Window o in Inc)
					{						
						if(!IncOrig.Contains(o))
						{
							using (SqlCommand cmd = new SqlCommand(sql, conn))
							{
								cmd.CommandType = CommandType.Text;
								cmd.Parameters.AddWithValue("@WindowID", iWindowID);
								cmd.Parameters.AddWithValue("@WindowIncluded", o.WindowID);
								cmd.ExecuteNonQuery();
							}
						}
					}
            }

            // Resets the baseline, so a later save in the same session only writes changes made
            // after this one.
            IncOrig = new WindowList(Inc);

            this.bDirty = false;
            MessageBox.Show("Stacking Inclusions have been saved.", "Saved");
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
            SaveInclusions();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// purpose of this is if the user clicks cancel after 
			// changing there mind after deleting all
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Asks whether to save pending changes; Yes runs SaveInclusions, which clears bDirty
		/// itself, and No clears the flag without restoring the lists.
		/// </summary>
		private void CheckDirty()
		{
			if(this.bDirty == true)
			{				
				DialogResult result = MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo);
				
				if(result==DialogResult.Yes)
				{
					this.SaveInclusions();
				}
				else
				{
					this.bDirty = false;			
				}
			}
		}
	}
}
