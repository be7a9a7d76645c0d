/*
 * Edits which parent branches each manufacturer user may access and which of them is the user's
 * default, holding all edits in memory until Accept. Initialize must run first: it loads the users
 * and branches and creates the pending-changes table. Picking a user loads that user's database
 * assignments, replays any pending rows for that user over them, and ticks the grid to match.
 * Switching users first validates the grid and turns it into pending rows for the previous user.
 * The default-branch combo lists only ticked branches and is disabled when every branch is ticked.
 * Accept validates, records the shown user's edits and passes the whole table to
 * UpdateUserToParentBranches.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormBranchFiltering : Form
    {

        #region Member Variables

        /// <summary>
        /// Set up in the constructor so the Help button and F1 open HELP_FILE_TOPIC inside
        /// HELP_FILE_NAME.
        /// </summary>
        private HelpProvider hpHelpProvider = null;
        private const string HELP_FILE_NAME = @"CalnoVio.chm";
        private const string HELP_FILE_TOPIC = @"CalnoVio/Routings/Branch_Filtering_Form.htm";

        /// <summary>
        /// Assigned only in Initialize, and every populate method uses it, so Initialize must run
        /// before the form is used.
        /// </summary>
        private BaseDataAccess m_oDataAccess;

        // keep track of user changes
        private DataTable m_oUserBranchChanges;
        /// <summary>
        /// Branch IDs, as strings, that the current user is treated as having: database assignments
        /// plus that user's pending rows. CheckChanges compares the grid against this list to find
        /// edits.
        /// </summary>
        private List<string> m_alCurrentUserBranchIDs = new List<string>();
        /// <summary>
        /// Null until a user is chosen. While it is null, ValidateData always passes and
        /// CheckChanges records nothing. During a switch it still names the previous user.
        /// </summary>
        private string m_sCurrentUserID = null;
        /// <summary>
        /// 0 means no default. It is set from the database, from pending rows or from the combo,
        /// and reset to 0 by CheckChanges and whenever every branch is ticked.
        /// </summary>
        private int m_iDefaultBranchID = 0;
        /// <summary>
        /// The database default for the current user, so CheckChanges writes a default row only
        /// when the choice differs from it.
        /// </summary>
        private int m_iOriginalDefaultBranchID = 0;
        /// <summary>
        /// Key is BranchID, value is branch name; rebuilt from the ticked rows and bound to
        /// cboDefaultBranch.
        /// </summary>
        private Dictionary<int, string> m_dcDefaultBranches = new Dictionary<int,string>();

        /// <summary>
        /// Makes cboUser_SelectedIndexChanged ignore the events raised while Initialize binds the
        /// user list.
        /// </summary>
        private bool m_IsLoading = true;
        /// <summary>
        /// True while cboDefaultBranch is rebound, so selection changes caused by binding are not
        /// taken as the user's choice.
        /// </summary>
        private bool m_IsLoadingDefaultBranches = true;
        /// <summary>
        /// Set false while code changes chkToggle.Checked, so chkToggle_CheckedChanged does not
        /// overwrite every access checkbox. True means the change came from a click.
        /// </summary>
        private bool m_Toggle = true;

        #endregion //Member Variables

        #region "Constructors/Destructors"

       

        public FormBranchFiltering()
        {
            InitializeComponent();

            // Set up the delegates for the Button and F1--for Context--Help for this particular field and for the rest of the window
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            // Set up the delegates for the Button--for Context--Help for this particular field and for the rest of the window
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;

            // The keyword is a topic path inside the .chm file, which is why the navigator below
            // is HelpNavigator.Topic.
            hpHelpProvider.SetHelpKeyword( this, HELP_FILE_TOPIC );
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true );
        }

        #endregion //Constructors/Destructors

        #region "Methods"

        public void Initialize(BaseDataAccess dataAccess, Icon icon)
        {
            m_oDataAccess = dataAccess;
            Icon = icon;
            if (m_oDataAccess.SchedulerConfiguration != null)
            {
                // The grid keeps its default alternating colour when there is no scheduler
                // configuration.
                dgvBranches.AlternatingRowsDefaultCellStyle.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            }

            // Pending edits for all users, one row per user and branch. A row with IsDefault false
            // flips that branch's access relative to the database. A row with IsDefault true
            // grants the branch and makes it the default. ParentBranchID is text to match
            // m_alCurrentUserBranchIDs.
            m_oUserBranchChanges = new DataTable();
            m_oUserBranchChanges.Columns.Add("UserID", typeof(String));
            m_oUserBranchChanges.Columns.Add("ParentBranchID", typeof(String));
            m_oUserBranchChanges.Columns.Add("IsDefault", typeof(Boolean));

            // The grid needs its branch rows before PopulateUserBranches sets checkboxes.
            // m_IsLoading stays true until all three calls finish.
            PopulateUsers();
            PopulateBranches();
            PopulateUserBranches();
            
            m_IsLoading = false;
        }

        private void PopulateUsers()
        {
            cboUser.DataSource = m_oDataAccess.GetManufacturerUsers();
            cboUser.DisplayMember = "Name";
            cboUser.ValueMember = "UserID";

            // Leaves no user selected, so SelectedValue is null below and the toggle stays hidden
            // until a real selection shows it.
            cboUser.SelectedIndex = -1; // select nothing first


            if (cboUser.SelectedValue != null)
            {
                m_sCurrentUserID = cboUser.SelectedValue.ToString();
            }
            else
            {
                this.chkToggle.Visible = false;
            }
        }

        private void PopulateBranches()
        {
            // Columns are generated from the table alongside the designer's chAccess and
            // chDefault. Name and BranchID are later looked up by name.
            dgvBranches.DataSource = m_oDataAccess.GetParentBranches().Tables[0];
            
            dgvBranches.Columns["Name"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgvBranches.Columns["Name"].ReadOnly = true;
        }

        private void PopulateUserBranches()
        {
            if (cboUser.SelectedValue != null)
            {
                dgvBranches.Columns["Name"].Visible = true;
                dgvBranches.Columns["chAccess"].Visible = true;

                // User IDs must be GUID strings; the Guid constructor throws otherwise.
                DataSet dsUserBranches = m_oDataAccess.GetUserParentBranches(new Guid(cboUser.SelectedValue.ToString()));

                // get default branch from db
                m_iDefaultBranchID = m_oDataAccess.GetUserParentBranchDefault(new Guid(cboUser.SelectedValue.ToString()));
                // Kept so CheckChanges can tell whether a different default was picked.
                m_iOriginalDefaultBranchID = m_iDefaultBranchID;

                m_alCurrentUserBranchIDs.Clear();
                
                // store a list of user branch IDs
                foreach (DataRow dr in dsUserBranches.Tables[0].Rows)
                {
                    m_alCurrentUserBranchIDs.Add(dr["BranchID"].ToString());
                }

                // adjust list to contain recent changes
                foreach (DataRow dr in m_oUserBranchChanges.Rows)
                {
                    // Replays this user's pending rows over the database list. Example: database
                    // {3,5} with pending rows (5,false) and (8,false) gives {3,8}. A row (7,true)
                    // puts 7 in the list and makes it the default.
                    if (cboUser.SelectedValue.ToString() == dr["UserID"].ToString())
                    {
                        if (m_alCurrentUserBranchIDs.Contains(dr["ParentBranchID"].ToString()) && !Convert.ToBoolean(dr["IsDefault"]))
                        {
                            m_alCurrentUserBranchIDs.Remove(dr["ParentBranchID"].ToString());
                        }
                        else
                        {
                            m_alCurrentUserBranchIDs.Add(dr["ParentBranchID"].ToString());
                        }

                        if (Convert.ToBoolean(dr["IsDefault"]))
                        {
                            m_iDefaultBranchID = Convert.ToInt32(dr["ParentBranchID"]);
                        }
                    }
                }

                // update grid to user's assigned permissions
                foreach (DataGridViewRow dgvr in dgvBranches.Rows)
                {
                    if (m_alCurrentUserBranchIDs.Contains(dgvr.Cells["BranchID"].Value.ToString()))
                    {
                        dgvr.Cells["chAccess"].Value = true;
                    }
                    else
                    {
                        dgvr.Cells["chAccess"].Value = false;
                    }
                }

                // Rebuilds the default combo from the checkboxes just set.
                ToggleDefaultBranchMenu();
            }
        }

        /// <summary>
        /// Because a pending row flips access, a second edit of the same user and branch removes
        /// the existing row instead of adding another one. This restores the database state.
        /// </summary>
        private void CheckChanges()
        {
            // Commits a checkbox still in edit mode so its Value is current below.
            dgvBranches.EndEdit();

            if (m_sCurrentUserID != null)
            {
                // check branch changes
                foreach (DataGridViewRow dgvr in dgvBranches.Rows)
                {
                    if (m_alCurrentUserBranchIDs.Contains(dgvr.Cells["BranchID"].Value.ToString()))
                    {
                        if (!Convert.ToBoolean(dgvr.Cells["chAccess"].Value))
                        {
                            // need to remove branch
                            DataRow[] rowExisting = m_oUserBranchChanges.Select("UserID = '" + this.m_sCurrentUserID + "' AND ParentBranchID = '" + dgvr.Cells["BranchID"].Value.ToString() + "'");
                            // A matching row here was an earlier pending grant. Unticking cancels
                            // it.
                            if (rowExisting.Length == 1)
                            {
                                // previous adjustment so that one can be removed
                                m_oUserBranchChanges.Rows.Remove(rowExisting[0]);
                            }
                            else
                            {
                                // new change to unmap user from this branch
                                DataRow drNewChange = m_oUserBranchChanges.NewRow();
                                drNewChange["UserID"] = m_sCurrentUserID;
                                drNewChange["ParentBranchID"] = dgvr.Cells["BranchID"].Value.ToString();
                                // something should not be default without having access to it
                                drNewChange["IsDefault"] = (m_iDefaultBranchID == (int)dgvr.Cells["BranchID"].Value);
                                m_oUserBranchChanges.Rows.Add(drNewChange);
                            }
                        }
                    }
                    else
                    {
                        if (Convert.ToBoolean(dgvr.Cells["chAccess"].Value))
                        {
                            // need to add branch
                            DataRow[] rowExisting = m_oUserBranchChanges.Select("UserID = '" + this.m_sCurrentUserID + "' AND ParentBranchID = '" + dgvr.Cells["BranchID"].Value.ToString() + "'");
                            // A matching row here was an earlier pending removal of a database
                            // branch. Re-ticking cancels it.
                            if (rowExisting.Length == 1)
                            {
                                // previous adjustment so that one can be removed
                                m_oUserBranchChanges.Rows.Remove(rowExisting[0]);
                            }
                            else
                            {
                                // new change to map user to this branch
                                DataRow drNewChange = m_oUserBranchChanges.NewRow();
                                drNewChange["UserID"] = m_sCurrentUserID;
                                drNewChange["ParentBranchID"] = dgvr.Cells["BranchID"].Value.ToString();
                                drNewChange["IsDefault"] = (m_iDefaultBranchID == (int)dgvr.Cells["BranchID"].Value);
                                m_oUserBranchChanges.Rows.Add(drNewChange);
                            }
                        }
                    }
                }

                //add default branch if we changed
                if (m_iDefaultBranchID != 0 && m_iDefaultBranchID != m_iOriginalDefaultBranchID)
                {
                    // Example: database default 3, user picks 8. If no row exists for 8, a row
                    // (8,true) is added. If 8 was newly ticked, the row added above already
                    // carries IsDefault true.
                    if (m_oUserBranchChanges.Select("UserID = '" + this.m_sCurrentUserID + "' AND ParentBranchID = '" + m_iDefaultBranchID.ToString() + "'").Length == 0)
                    {
                        // new default branch
                        DataRow drNewChange = m_oUserBranchChanges.NewRow();
                        drNewChange["UserID"] = m_sCurrentUserID;
                        drNewChange["ParentBranchID"] = m_iDefaultBranchID;
                        drNewChange["IsDefault"] = true;
                        m_oUserBranchChanges.Rows.Add(drNewChange);
                    }
                }
            }

            // Cleared so the next user's default comes only from PopulateUserBranches.
            m_iDefaultBranchID = 0;
        }

        private void ToggleDefaultBranchMenu()
        {
            int i = 0;
            foreach (DataGridViewRow dgvr in dgvBranches.Rows)
            {
                if (Convert.ToBoolean(dgvr.Cells["chAccess"].Value))
                {
                    ++i;
                }
            }

            // All rows ticked means access to every branch, so no default is needed. This test
            // also holds for an empty grid (0 == 0).
            if (i == dgvBranches.Rows.Count)
            {
                m_Toggle = false;
                chkToggle.Checked = true;
                cboDefaultBranch.Enabled = false;
                m_Toggle = true;
                m_iDefaultBranchID = 0;
            }
            else
            {
                m_Toggle = false;
                chkToggle.Checked = false;
                cboDefaultBranch.Enabled = true;
                m_Toggle = true;
            }

            // Runs after Enabled is set, since the menu is filled only when the combo is enabled.
            PopulateDefaultBranchMenu();
        }

        /// <summary>
        /// Shows a message box and returns false when the current user has no ticked branch, or
        /// when the combo is enabled but no default is chosen.
        /// </summary>
        private bool ValidateData()
        {
            bool bValid = true;

            int i = 0;
            foreach (DataGridViewRow dgvr in dgvBranches.Rows)
            {
                if (Convert.ToBoolean(dgvr.Cells["chAccess"].Value))
                {
                    ++i;
                }
            }

            if (m_sCurrentUserID != null)
            {
                if (i == 0)
                {
                    System.Windows.Forms.MessageBox.Show("The user must have access to at least one branch.", "No Branches for User", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
                    bValid = false;
                }
                else if (m_iDefaultBranchID == 0 && cboDefaultBranch.Enabled)
                {
                    System.Windows.Forms.MessageBox.Show("The user must have a default branch selected.", "No Default Branch for User", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
                    bValid = false;
                }
            }

            return bValid;
        }

        private void PopulateDefaultBranchMenu()
        {
            m_dcDefaultBranches.Clear();
            if (cboDefaultBranch.Enabled)
            {
                foreach (DataGridViewRow dgvr in dgvBranches.Rows)
                {
                    if (Convert.ToBoolean(dgvr.Cells["chAccess"].Value))
                    {
                        // Dictionary.Add throws if two rows share a BranchID.
                        m_dcDefaultBranches.Add((int)dgvr.Cells["BranchID"].Value, dgvr.Cells["Name"].Value.ToString());
                    }
                }
                if (m_dcDefaultBranches.Count > 0)
                {
                    m_IsLoadingDefaultBranches = true;
                    // Binding selects an item by itself; the flag keeps the handler from recording
                    // that selection.
                    cboDefaultBranch.DataSource = new BindingSource(m_dcDefaultBranches, null);
                    cboDefaultBranch.DisplayMember = "Value";
                    cboDefaultBranch.ValueMember = "Key";
                    m_IsLoadingDefaultBranches = false;
                    // A known default is reselected. Otherwise the item the binding selected
                    // becomes the default.
                    if (m_iDefaultBranchID != 0)
                    {
                        cboDefaultBranch.SelectedValue = m_iDefaultBranchID;
                    }
                    else
                    {
                        m_iDefaultBranchID = (int)cboDefaultBranch.SelectedValue;
                    }
                    // If the default is not among the ticked branches, the selection can end up
                    // empty. The default is then cleared so ValidateData asks for one.
                    if (cboDefaultBranch.SelectedValue == null)
                    {
                        m_iDefaultBranchID = 0;
                    }
                }
                else
                {
                    this.cboDefaultBranch.DataSource = null;
                    this.cboDefaultBranch.SelectedIndex = -1;
                }
            }
            else
            {
                // Disabled means every branch is ticked, so the combo is left empty.
                this.cboDefaultBranch.DataSource = null;
                this.cboDefaultBranch.SelectedIndex = -1;
            }
        }
        #endregion //Methods

        #region "Event Handlers"

        /// <summary>
        /// Ignored during Initialize and when the same user is reselected.
        /// </summary>
        private void cboUser_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_IsLoading)
            {
                if (cboUser.SelectedValue != null || this.m_sCurrentUserID != null)
                {
                    if (cboUser.SelectedValue.ToString() != this.m_sCurrentUserID)
                    {
                        this.chkToggle.Visible = true;
                        // If the previous user's grid is invalid, the selection is set back to
                        // that user. That re-raises this event, but the values then match and
                        // nothing runs.
                        if (ValidateData())
                        {
                            this.Cursor = Cursors.WaitCursor;
                            // move changes off to the side for the changed user
                            CheckChanges();
                            PopulateUserBranches();
                            this.Cursor = Cursors.Default;
                            if (cboUser.SelectedValue != null)
                            {
                                m_sCurrentUserID = cboUser.SelectedValue.ToString();
                            }
                        }
                        else
                        {
                            // cancel user selection
                            cboUser.SelectedValue = m_sCurrentUserID;
                        }
                    }
                }
                
            }
        }

        private void chkToggle_CheckedChanged(object sender, EventArgs e)
        {
            // Only clicks reach here. The grid is ticked or unticked as a whole, then the combo is
            // refreshed.
            if (m_Toggle == true)
            {
                if (chkToggle.Checked)
                {
                    // check all
                    foreach (DataGridViewRow dgvr in dgvBranches.Rows)
                    {
                        dgvr.Cells["chAccess"].Value = true;
                    }
                }
                else
                {
                    // uncheck all
                    foreach (DataGridViewRow dgvr in dgvBranches.Rows)
                    {
                        dgvr.Cells["chAccess"].Value = false;
                    }
                }
                ToggleDefaultBranchMenu();
                // ToggleDefaultBranchMenu already restores m_Toggle; this only makes sure it ends
                // true.
                m_Toggle = true;
            }
        }
        
        /// <summary>
        /// btnAccept carries DialogResult.OK, so the form closes unless validation fails and
        /// DialogResult is set to None.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            if (ValidateData())
            {
                this.Cursor = Cursors.WaitCursor;
                // Records the edits of the user on screen, which no user switch has saved, and
                // then passes the pending rows of every user in one call.
                CheckChanges();
                m_oDataAccess.UpdateUserToParentBranches(m_oUserBranchChanges);
                this.Cursor = Cursors.Default;
            }
            else
            {
                this.DialogResult = DialogResult.None;
            }
        }

        private void dgvBranches_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // With EditOnEnter the clicked checkbox is still in edit mode; EndEdit commits it so
            // Value holds the new state.
            dgvBranches.EndEdit();
            if (e.ColumnIndex == chAccess.Index)
            {
                // Unticking a branch also clears its hidden chDefault cell.
                if (!Convert.ToBoolean(dgvBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value))
                {
                    // always unselect as default, removing it from the list
                    dgvBranches.Rows[e.RowIndex].Cells["chDefault"].Value = false;
                }

                ToggleDefaultBranchMenu();
            }
        }

        private void cboDefaultBranch_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Records the user's choice only when the combo is enabled and is not being rebound.
            if (cboDefaultBranch.SelectedValue != null && !this.m_IsLoadingDefaultBranches)
            {
                if (this.cboDefaultBranch.Enabled)
                {
                    m_iDefaultBranchID = (int)cboDefaultBranch.SelectedValue;
                }
            }
        }


        #endregion //Event Handlers


        private void FormBranchFiltering_Load(object sender, EventArgs e)
        {
            // Hides every column. PopulateUserBranches shows Name and chAccess once a user is
            // selected; BranchID and chDefault stay hidden.
            foreach (DataGridViewColumn dgvc in dgvBranches.Columns)
            {
                dgvc.Visible = false;
            }
        }

        
    }
}
