/*
 * A WinForms dialog that assigns grille patterns to one window record. Initialize reads every
 * pattern and the patterns linked to the window, then splits them into an available list and an
 * assigned list, each shown in a multi-select list box. The add and remove buttons move items
 * between the two lists in memory and mark the form dirty. Nothing reaches the database until
 * Save, which replaces all of the window's links inside one transaction. The edit button opens the
 * pattern editor and reloads both lists.
 */
namespace WeltaRiaEditor
{    
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.Windows.Forms;

    public class WindowToGrillePattern : System.Windows.Forms.Form
    {
        private int iWindowID;
        private EditorAppObject m_AO;

        /// <summary>
        /// Patterns not assigned to the window. Together with GrilleApps it covers every pattern,
        /// and each pattern sits in exactly one of the two.
        /// </summary>
        private GrilleAppList GAList;
        private GrilleAppList GrilleApps;
        private GrilleAppList GAOrig;
        /// <summary>
        /// Set by every move between the lists. Cleared after a successful save, or when the user
        /// declines to save in CheckDirty.
        /// </summary>
        private bool bDirty;
        private Button butCancel;
        private Button butSave;
        private Button butEditGA;
        private Panel panel1;
        private Button butRemoveAll;
        private Button butRemove;
        private Button butAdd;
        private Button butAddAll;
        private Label label2;
        private Label label1;
        private ListBox lstGrilleApps;
        private ListBox lstGrilleAppList;
        private System.ComponentModel.Container components;

        /// <summary>
        /// The constructor runs the database queries, and the dirty flag is reset only after
        /// loading.
        /// </summary>
        public WindowToGrillePattern(int windowID, EditorAppObject AO)
        {
            InitializeComponent();
            this.iWindowID = windowID;
            this.m_AO = AO;
            if (this.m_AO != null)
            {
                if (this.m_AO.AppIcon != null)
                {
                    this.Icon = this.m_AO.AppIcon;
                }
            }
            this.Initialize();
            bDirty = false;
        }

        protected override void Dispose(bool disposing)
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
        /// Designer layout: sizes, positions and text come from the form's resources. Both list
        /// boxes allow extended multi-selection, which the add and remove handlers rely on.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowToGrillePattern));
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
            // WindowToGrillePattern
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
            this.Name = "WindowToGrillePattern";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private void Initialize()
        {
            lstGrilleAppList.Items.Clear();
            lstGrilleApps.Items.Clear();
            GAList = new GrilleAppList();

            string sSQL = "select GPI, DisplayName from GrillePattern order by DisplayName";
            GrilleApp ga;

            // Both queries share one open connection. Each reader is disposed before the next
            // command runs, because a connection by default allows only one open reader at a time.
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sSQL, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            ga = new GrilleApp();
                            ga.gai = dr.GetInt32(0);
                            ga.DisplayName = dr.GetString(1);
                            GAList.Add(ga);
                        }

                        dr.Close();
                    }
                }

                GAOrig = new GrilleAppList(GAList.Count);
                this.GrilleApps = new GrilleAppList(GAList.Count);

                // The join brings back the display name of each linked pattern. Rows are ordered
                // by name, as in the full list.
                sSQL = "select GrillePatternToWindow.GPI, GrillePattern.DisplayName from GrillePatternToWindow ";
                sSQL += "inner join GrillePattern on GrillePatternToWindow.GPI = GrillePattern.GPI ";
                sSQL += "where GrillePatternToWindow.WindowID = @WindowID order by GrillePattern.DisplayName";
                using (SqlCommand cmd1 = new SqlCommand(sSQL, conn))
                {
                    cmd1.CommandType = CommandType.Text;
                    cmd1.Parameters.AddWithValue("@WindowID", iWindowID);
                    using (SqlDataReader dr1 = cmd1.ExecuteReader())
                    {
                        while (dr1.Read())
                        {
                            ga = new GrilleApp();
                            ga.gai = dr1.GetInt32(0);
                            ga.DisplayName = dr1.GetString(1);
                            this.GrilleApps.Add(ga);
                            GAOrig.Add(ga);
                        }

                        dr1.Close();
                    }
                }
            }

            // The two queries build separate objects for the same pattern, so removal goes by ID.
            // For example, with patterns A, B and C and B assigned, the available list becomes A
            // and C, and the assigned list holds B.
            foreach (GrilleApp i in this.GrilleApps)
            {
                GAList.RemoveByID(i.gai);
            }

            this.DisplayLists();
        }

        /// <summary>
        /// Both boxes are rebuilt from the lists, which drops any selection. The move handlers
        /// therefore reselect items after calling this.
        /// </summary>
        private void DisplayLists()
        {
            lstGrilleAppList.Items.Clear();
            lstGrilleAppList.BeginUpdate();
            foreach (GrilleApp i in GAList)
            {
                lstGrilleAppList.Items.Add(i);
            }
            lstGrilleAppList.EndUpdate();

            lstGrilleApps.Items.Clear();
            lstGrilleApps.BeginUpdate();
            foreach (GrilleApp i in this.GrilleApps)
            {
                lstGrilleApps.Items.Add(i);
            }
            lstGrilleApps.EndUpdate();
        }

        private void CheckDirty()
        {
            if (bDirty)
            {
                // Yes writes to the database. No only clears the flag and does not restore the
                // lists.
                if (MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                {
                    this.SaveWindowToGrilleApp();
                }
                else
                {
                    bDirty = false;
                }
            }
        }

        private void MakeDirty()
        {
            bDirty = true;
        }

        /// <summary>
        /// Every existing link for the window is deleted, then one row is inserted per assigned
        /// pattern, all in one transaction. If any statement throws, the transaction is disposed
        /// without Commit and rolled back, so the old links remain.
        /// </summary>
        private void SaveWindowToGrilleApp()
        {
            string sSQL = "delete from GrillePatternToWindow where WindowID = @WindowID";
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using (SqlTransaction tran = conn.BeginTransaction())
            {
                using (SqlCommand cmd = new SqlCommand(sSQL, conn, tran))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    cmd.ExecuteNonQuery();
                }

                sSQL = "insert into GrillePatternToWindow (WindowID, GPI) values(@WindowID, @GPI)";
                foreach (GrilleApp i in this.GrilleApps)
                {
                    using (SqlCommand cmd1 = new SqlCommand(sSQL, conn, tran))
                    {
                        cmd1.CommandType = CommandType.Text;
                        cmd1.Parameters.AddWithValue("@WindowID", iWindowID);
                        cmd1.Parameters.AddWithValue("@GPI", i.gai);
                        cmd1.ExecuteNonQuery();
                    }
                }
                tran.Commit();
            }

            // This is reached only after a successful commit, because an exception above skips it.
            bDirty = false;
        }

        private void butAddAll_Click(object sender, EventArgs e)
        {
            this.MakeDirty();
            // Items are appended in their current order, not re-sorted by name, so the assigned
            // box follows list order until the next reload.
            foreach (GrilleApp i in GAList)
            {
                this.GrilleApps.Add(i);
            }
            GAList.Clear();
            this.DisplayLists();

            lstGrilleAppList.SelectedIndex = -1;
            lstGrilleApps.SelectedIndex = -1;
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            if (lstGrilleAppList.SelectedItems.Count == 0)
            {
                return;
            }

            // The moved items are kept so they can be reselected after DisplayLists clears both
            // boxes.
            List<GrilleApp> selectedItems = new List<GrilleApp>(lstGrilleAppList.SelectedItems.Count);

            foreach (GrilleApp i in lstGrilleAppList.SelectedItems)
            {
                this.GrilleApps.Add(i);
                GAList.Remove(i);
                selectedItems.Add(i);
            }
            this.DisplayLists();
            bDirty = true;
            lstGrilleAppList.SelectedIndex = -1;

            lstGrilleApps.SelectedIndex = -1;
            // Reselecting the moved items in the assigned box shows the user what moved. Removal
            // mirrors this in the other direction.
            foreach (GrilleApp i in selectedItems)
            {
                lstGrilleApps.SelectedItems.Add(i);
            }
        }

        private void butRemove_Click(object sender, EventArgs e)
        {
            if (lstGrilleApps.SelectedItems.Count == 0)
            {
                return;
            }

            // The moved items are kept so they can be reselected in the available box once it is
            // rebuilt.
            List<GrilleApp> selectedItems = new List<GrilleApp>(lstGrilleApps.SelectedItems.Count);

            foreach (GrilleApp i in lstGrilleApps.SelectedItems)
            {
                GAList.Add(i);
                this.GrilleApps.Remove(i);
                selectedItems.Add(i);
            }
            this.DisplayLists();
            bDirty = true;
            lstGrilleAppList.SelectedIndex = -1;

            lstGrilleApps.SelectedIndex = -1;
            foreach (GrilleApp i in selectedItems)
            {
                lstGrilleAppList.SelectedItems.Add(i);
            }
        }

        private void butRemoveAll_Click(object sender, EventArgs e)
        {
            this.MakeDirty();
            foreach (GrilleApp i in this.GrilleApps)
            {
                GAList.Add(i);
            }
            this.GrilleApps.Clear();
            this.DisplayLists();

            lstGrilleAppList.SelectedIndex = -1;
            lstGrilleApps.SelectedIndex = -1;
        }

        private void butEditGA_Click(object sender, EventArgs e)
        {
            using (GrillePatterns cGrillePatterns = new GrillePatterns(m_AO))
            {
                cGrillePatterns.ShowDialog(this);
            }
            // The reload picks up patterns added, renamed or deleted in the editor. It also throws
            // away unsaved moves, while leaving the dirty flag as it was.
            this.Initialize();
        }

        private void butSave_Click(object sender, EventArgs e)
        {
            // This saves without closing the form.
            this.SaveWindowToGrilleApp();
        }

        private void butCancel_Click(object sender, EventArgs e)
        {
            // Setting DialogResult closes a modal form, with no prompt and no save.
            this.DialogResult = DialogResult.Cancel;
        }
    }
}
