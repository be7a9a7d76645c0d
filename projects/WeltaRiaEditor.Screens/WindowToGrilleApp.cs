/*
 * Lets the user choose which grille apps belong to one window, in a modal dialog with two list
 * boxes. Initialize reads all grille apps and those linked to the window, keeping the linked ones
 * in GrilleApps and the rest in GAList, and DisplayLists shows each list in its box. The move
 * buttons shift items between the two lists in memory and mark the form dirty.
 * SaveWindowToGrilleApp replaces the window's rows in GrilleAppToWindow with the assigned list,
 * and the edit button opens the GrilleApps form and reloads afterwards.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;


namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for WindowToGrilleApp.
	/// </summary>
	public class WindowToGrilleApp : System.Windows.Forms.Form
	{
		private int iWindowID;
		private EditorAppObject m_AO;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butEditGA;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstGrilleApps;
		private System.Windows.Forms.ListBox lstGrilleAppList;
		/// <summary>
		/// Grille apps not linked to the window, shown in lstGrilleAppList.
		/// </summary>
		private GrilleAppList GAList;
		/// <summary>
		/// Grille apps linked to the window as edited, written by SaveWindowToGrilleApp.
		/// </summary>
		private GrilleAppList GrilleApps;
		private GrilleAppList GAOrig;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set by the move buttons and cleared by saving or by a No in CheckDirty.
		/// </summary>
		private bool bDirty;
		public WindowToGrilleApp(int windowID, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			m_AO = AO;
			if(m_AO != null)
                if (m_AO.AppIcon != null)
                {
                    this.Icon = m_AO.AppIcon;
                }
			iWindowID = windowID;
			// Loading needs m_AO for its connection. bDirty is cleared afterwards so that the
			// loaded state counts as unchanged.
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowToGrilleApp));
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butEditGA = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstGrilleApps = new System.Windows.Forms.ListBox();
            this.lstGrilleAppList = new System.Windows.Forms.ListBox();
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
            // butEditGA
            // 
            resources.ApplyResources(this.butEditGA, "butEditGA");
            this.butEditGA.Name = "butEditGA";
            this.butEditGA.Click += new System.EventHandler(this.butEditGA_Click);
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
            // lstGrilleApps
            // 
            resources.ApplyResources(this.lstGrilleApps, "lstGrilleApps");
            this.lstGrilleApps.Name = "lstGrilleApps";
            this.lstGrilleApps.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // lstGrilleAppList
            // 
            resources.ApplyResources(this.lstGrilleAppList, "lstGrilleAppList");
            this.lstGrilleAppList.Name = "lstGrilleAppList";
            this.lstGrilleAppList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // WindowToGrilleApp
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEditGA);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstGrilleApps);
            this.Controls.Add(this.lstGrilleAppList);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "WindowToGrilleApp";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion
		#region SQL
		/// <summary>
		/// Rebuilds the available and assigned lists from the database and discards unsaved moves.
		/// Both queries run on one connection, and each reader is closed before the next command
		/// runs.
		/// </summary>
		private void Initialize()
		{
			lstGrilleAppList.Items.Clear();
			lstGrilleApps.Items.Clear();
			GAList = new GrilleAppList();
            GrilleApp g;

            string SQL = "select GAI, DisplayName from GrilleApp order by DisplayName";
            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(SQL, con))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            g = new GrilleApp();
                            g.gai = dr.GetInt32(0);
                            g.DisplayName = dr.GetString(1);
                            GAList.Add(g);
                        }
                        dr.Close();
                    }
                }
                GrilleApps = new GrilleAppList(GAList.Count);
                GAOrig = new GrilleAppList(GAList.Count);
                SQL = "select GrilleAppToWindow.GAI, GrilleApp.DisplayName from GrilleAppToWindow inner join GrilleApp on GrilleAppToWindow.GAI = GrilleApp.GAI " +
                    "where GrilleAppToWindow.WindowID = @WindowID order by GrilleApp.DisplayName";
                using (SqlCommand cmd = new SqlCommand(SQL, con))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            g = new GrilleApp();
                            g.gai = dr.GetInt32(0);
                            g.DisplayName = dr.GetString(1);
                            GrilleApps.Add(g);
                            GAOrig.Add(g);
                        }
                        dr.Close();
                    }
                }
            }
            // Removal goes through RemoveByID with the gai, because the two queries built separate
            // GrilleApp objects for the same rows.
            foreach (GrilleApp g2 in GrilleApps)
            {
                GAList.RemoveByID(g2.gai);
            }
            DisplayLists();
        }
		#endregion
		/// <summary>
		/// Clears and refills both boxes from the lists. Sorted order holds only right after a
		/// load; moved items are appended at the end.
		/// </summary>
		private void DisplayLists()
		{
			lstGrilleAppList.Items.Clear();
			lstGrilleAppList.BeginUpdate();
			foreach(WeltaRiaEditor.GrilleApp g in GAList)
				lstGrilleAppList.Items.Add(g);
			lstGrilleAppList.EndUpdate();

			lstGrilleApps.Items.Clear();
			lstGrilleApps.BeginUpdate();
			foreach(WeltaRiaEditor.GrilleApp g2 in GrilleApps)
				lstGrilleApps.Items.Add(g2);
			lstGrilleApps.EndUpdate();
		}
		private void CheckDirty()
		{
			if(bDirty)
			{
				// Yes saves. No only clears the flag and leaves the edited lists in place.
				if(MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo)==DialogResult.Yes)
					SaveWindowToGrilleApp();
				else
					bDirty = false;
			}
		}
		private void MakeDirty()
		{
			bDirty = true;
		}
		/// <summary>
		/// Rewrites the window's links in full on one connection: it deletes every row for the
		/// window, then inserts one row per assigned grille app. With nothing assigned, only the
		/// delete runs. It does not reload the lists afterwards.
		/// </summary>
		private void SaveWindowToGrilleApp()
		{
            string SQL = "delete from GrilleAppToWindow where WindowID = @WindowID";
            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(SQL, con))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    cmd.ExecuteNonQuery();
                }
                SQL = "insert into GrilleAppToWindow (WindowID, GAI) values(@WindowID,@GAI)";
                foreach (GrilleApp g2 in GrilleApps)
                {
                    using (SqlCommand cmd = new SqlCommand(SQL, con))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                        cmd.Parameters.AddWithValue("@GAI", g2.gai);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            bDirty = false;
		}

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			MakeDirty();
			foreach(GrilleApp g in GAList)
				GrilleApps.Add(g);
			// Clear runs after the loop, so the list is not changed while it is being enumerated.
			GAList.Clear();
			DisplayLists();
			lstGrilleAppList.SelectedIndex = -1;
			lstGrilleApps.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if(lstGrilleAppList.SelectedItems.Count > 0)
			{
				// The selected items are copied out so they can be reselected in the assigned box
				// once DisplayLists has rebuilt both boxes.
				System.Collections.Generic.List<GrilleApp> moveitems = new System.Collections.Generic.List<GrilleApp>(lstGrilleAppList.SelectedItems.Count);
                foreach (GrilleApp g in lstGrilleAppList.SelectedItems)
				{
					GrilleApps.Add(g);
					GAList.Remove(g);
					moveitems.Add(g);
				}
				DisplayLists();
				bDirty = true;
				lstGrilleAppList.SelectedIndex = -1;
				lstGrilleApps.SelectedIndex = -1;
                foreach (GrilleApp g2 in moveitems)
					lstGrilleApps.SelectedItems.Add(g2);
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if(lstGrilleApps.SelectedItems.Count > 0)
			{
				// Uses the same pattern in reverse, so the moved items end up selected in the
				// available box.
				System.Collections.Generic.List<GrilleApp> moveitems = new System.Collections.Generic.List<GrilleApp>(lstGrilleApps.SelectedItems.Count);

                foreach (GrilleApp g in lstGrilleApps.SelectedItems)
				{
					GAList.Add(g);
					GrilleApps.Remove(g);
					moveitems.Add(g);

				}
				DisplayLists();
				bDirty = true;
				lstGrilleAppList.SelectedIndex = -1;
				lstGrilleApps.SelectedIndex = -1;
                foreach (GrilleApp g2 in moveitems)
					lstGrilleAppList.SelectedItems.Add(g2);
			}
		}

		/// <summary>
		/// Mirrors butAddAll_Click, moving every assigned grille app back to the available list.
		/// </summary>
		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			MakeDirty();
			foreach(GrilleApp g in GrilleApps)
				GAList.Add(g);
			GrilleApps.Clear();
			DisplayLists();
			lstGrilleAppList.SelectedIndex = -1;
			lstGrilleApps.SelectedIndex = -1;
		}

		/// <summary>
		/// Opens the GrilleApps form with m_AO and reloads both lists afterwards, which discards
		/// any moves not yet saved.
		/// </summary>
		private void butEditGA_Click(object sender, System.EventArgs e)
		{
			GrilleApp g;
            if (lstGrilleApps.SelectedItem != null)
                g = (GrilleApp)lstGrilleApps.SelectedItem;
            else
            {
                g = new GrilleApp();
                g.gai = -1;
            }
			GrilleApps ga = new GrilleApps(m_AO);
			ga.ShowDialog(this);
			Initialize();
		}

		private void butAddGA_Click(object sender, System.EventArgs e)
		{
            GrilleApp g;
            g = new GrilleApp();
            g.gai = -1;
			GrilleApps ga = new GrilleApps(m_AO);
			ga.ShowDialog(this);
			Initialize();
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveWindowToGrilleApp();
		}

		/// <summary>
		/// Closes with Cancel without prompting about unsaved moves.
		/// </summary>
		private void butCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}
	}
}
