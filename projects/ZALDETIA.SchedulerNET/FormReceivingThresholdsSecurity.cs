/*
 * Edits which receiving thresholds are linked to each user and to each group, with one tab and one
 * grid for each side. On Load, SetupUI reads the threshold list once, adds a boolean Access column
 * to it, and loads the link tables into m_oAssociations. It then binds the grids and the two
 * pickers. Each picker change runs the matching update method. That method copies the grid's ticks
 * into the link table for the previous selection, then re-ticks the grid from the link table for
 * the new one. So each grid shows one user or one group at a time, while m_oAssociations holds
 * every edit made so far. Initialize must be called before the form is shown.
 */
namespace ZALDETIA.SchedulerNET
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Dialog that links receiving thresholds to users and groups. Ticks are kept in memory per
    /// user and per group, and reach the database only through Save.
    /// </summary>
    public class FormReceivingThresholdsSecurity : Form
    {
        // **************************
        // Const declarations
        // **************************
        private readonly HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        /// <summary>
        /// The help provider opens this path as a topic inside the help file above when help is
        /// requested on the form.
        /// </summary>
        private const string HELP_FILE_TOPIC = "CalnoVio/The_Setup_Menu/Associate_Thresholds_with_Users.htm";

        // ***************************
        // Data members
        // ***************************
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Holds the "Users" and "Groups" link tables. Edits go here first and are written out only
        /// by Save.
        /// </summary>
        private DataSet m_oAssociations;
        /// <summary>
        /// The user whose ticks the grid shows now. It stays null until the first selection is
        /// loaded, so the first load has nothing to write back.
        /// </summary>
        private Guid? m_gCurrentUserID;
        /// <summary>
        /// The group counterpart of m_gCurrentUserID: null until the first group is loaded, then
        /// the group the group grid shows.
        /// </summary>
        private Guid? m_gCurrentGroupID;

        // ***********************
        // Constructor
        // ***********************
        public FormReceivingThresholdsSecurity()
        {
            this.InitializeComponent();

            this.hpHelpProvider = new HelpProvider();

            this.HelpButton = true;

            this.hpHelpProvider.HelpNamespace = FormReceivingThresholdsSecurity.HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, FormReceivingThresholdsSecurity.HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
        }
        
        /// <summary>
        /// Must be called before the form is shown, because the Load handler reads from
        /// m_oDataAccess.
        /// </summary>
        public void Initialize(BaseDataAccess DataAccess, Icon Icon)
        {
            this.Icon = Icon;
            this.m_oDataAccess = DataAccess;
        }

        /// <summary>
        /// The order of steps here matters. The link tables and both grid data sources must exist
        /// before the pickers are bound, because binding a picker can raise its change handler, and
        /// that handler reads m_oAssociations and casts each grid's DataSource to DataTable.
        /// </summary>
        public void SetupUI()
        {
            this.dgvUserThresholds.AlternatingRowsDefaultCellStyle.BackColor = 
                this.m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            this.dgvGroupThresholds.AlternatingRowsDefaultCellStyle.BackColor =
                this.m_oDataAccess.SchedulerConfiguration.AlternateRowColor;

            // The designer columns bind by DataPropertyName. Without this line, every column of
            // the threshold table would be added as well.
            this.dgvUserThresholds.AutoGenerateColumns = false;
            this.dgvGroupThresholds.AutoGenerateColumns = false;

            // Holds one row per threshold. The grids bind its Name, Description and
            // ReceivingThresholdID columns, and the ID column is hidden.
            DataTable dtThreshold = this.m_oDataAccess.GetReceivingThresholds(false);

            //the user doesn't have any permissions on a group of received threshold or a user
            //so we need to default the permissions to false (no permission)
            DataColumn dcNewColumn = new DataColumn("Access", typeof(bool));
            // Adding a column with a default also fills the rows already loaded, so every
            // threshold starts unticked.
            dcNewColumn.DefaultValue = false;
            dtThreshold.Columns.Add(dcNewColumn);

            // Loaded only once. Later selection changes only reshuffle rows inside this dataset
            // and never reload it, so unsaved ticks for other users survive switching back and
            // forth.
            this.m_oAssociations = this.m_oDataAccess.GetReceivingThresholdAssociations();

            this.dgvUserThresholds.DataSource = dtThreshold;
            // The group grid gets its own copy so that ticks on one tab never show on the other.
            this.dgvGroupThresholds.DataSource = dtThreshold.Copy();

            // DisplayMember and ValueMember are set before DataSource, so SelectedValue already
            // returns the ID column if the change handler runs during binding. The handler parses
            // that value as a Guid.
            this.cboUsers.DisplayMember = "Name";
            this.cboUsers.ValueMember = "UserID";
            this.cboUsers.DataSource = this.m_oDataAccess.GetManufacturerUsers();

            this.cboGroups.DisplayMember = "GroupName";
            this.cboGroups.ValueMember = "GroupID";
            this.cboGroups.DataSource = this.m_oDataAccess.GetAllGroupsLimitedInfo();

            // Selecting an item fires the change handler, which loads the first user's and first
            // group's ticks. An empty list is left with no selection.
            if (this.cboUsers.Items.Count > 0)
            {
                this.cboUsers.SelectedIndex = 0;
            }
            if (this.cboGroups.Items.Count > 0)
            {
                this.cboGroups.SelectedIndex = 0;
            }
        }

        // **************************
        // Private member methods
        // **************************
        private void Save()
        {
            // Both tabs are written back before saving. Ticks still shown in a grid are not yet in
            // m_oAssociations.
            this.UpdateUserAssociations();
            // Each call writes back and then reloads the same unchanged selection. The grid
            // therefore ends up showing the same ticks it showed before.
            this.UpdateGroupAssociations();

            // The whole dataset is passed, holding the rows for every user and group edited in
            // this session, not only the ones on screen.
            this.m_oDataAccess.SaveReceivingThresholdAssociations(this.m_oAssociations);
        }
        
        /// <summary>
        /// This runs in two phases, and the order matters. First it writes the grid's ticks back
        /// for the previously shown user, then it loads the ticks of the newly selected user. If
        /// m_gCurrentUserID were set first, the old ticks would be saved under the new user.
        /// </summary>
        private void UpdateUserAssociations()
        {
            // The cursor is reset at the end only on a normal return. An exception in between
            // leaves the wait cursor showing.
            base.Cursor = Cursors.WaitCursor;

            //force the currently selected checkbox to update its value in the grid, because
            //the value is not reflected in the datasource
            this.dgvUserThresholds.EndEdit();

            // Existing links for the old user are replaced, not merged. An untick therefore drops
            // the link, and a repeated tick never adds a duplicate row.
            if (this.m_gCurrentUserID.HasValue)
            {
                //delete all records for current user
                foreach (DataRow dr in this.m_oAssociations.Tables["Users"].Select("UserID = '" + 
                    this.m_gCurrentUserID.ToString() + "'"))
                {
                    this.m_oAssociations.Tables["Users"].Rows.Remove(dr);
                }

                //add records back into the thresholds datatable
                DataRow ndr = null;

                // This is the table bound in SetupUI, so its Access values are exactly what the
                // user ticked for m_gCurrentUserID.
                foreach (DataRow dr in ((DataTable)this.dgvUserThresholds.DataSource).Rows)
                {
                    // Only ticked thresholds get a link row. An unticked threshold leaves no
                    // record at all.
                    if (Convert.ToBoolean(dr["Access"]))
                    {
                        // add a new row into the user table if access is granted
                        ndr = this.m_oAssociations.Tables["Users"].NewRow();
                        ndr["ReceivingThresholdID"] = dr["ReceivingThresholdID"];
                        ndr["UserID"] = this.m_gCurrentUserID;
                        this.m_oAssociations.Tables["Users"].Rows.Add(ndr);
                    }
                }
            }
            
            // SelectedValue is null when the user list is empty. In that case m_gCurrentUserID
            // keeps its value and the grid keeps its ticks.
            if (this.cboUsers.SelectedValue != null)
            {
                //record the user id so we can remember what user the user selected
                this.m_gCurrentUserID = new Guid(this.cboUsers.SelectedValue.ToString());

                DataRow[] Rows = this.m_oAssociations.Tables["Users"].Select("UserID = '" +
                    this.cboUsers.SelectedValue.ToString() + "'");

                // ReceivingThresholdID is compared as an int on both sides, so IDs stored as
                // another numeric type still match after Convert.ToInt32. For example, link rows
                // for thresholds 3 and 7 against grid rows 3, 5 and 7 give Access values of true,
                // false and true.
                List<int> lstIDs = new List<int>();

                foreach (DataRow dr in Rows)
                {
                    lstIDs.Add(Convert.ToInt32(dr["ReceivingThresholdID"]));
                }

                foreach (DataRow dr in ((DataTable)this.dgvUserThresholds.DataSource).Rows)
                {
                    // A threshold is ticked only if a link row exists for it. With no rows, every
                    // box is cleared.
                    dr["Access"] = lstIDs.Contains(Convert.ToInt32(dr["ReceivingThresholdID"]));
                }
            }

            base.Cursor = Cursors.Default;
        }

        /// <summary>
        /// This mirrors UpdateUserAssociations for groups, and the same write-back-then-load order
        /// applies.
        /// </summary>
        private void UpdateGroupAssociations()
        {
            base.Cursor = Cursors.WaitCursor;

            //force the currently selected checkbox to update its value in the grid, because
            //the value is not reflected in the datasource
            this.dgvGroupThresholds.EndEdit();

            // The old group's links are replaced, not merged.
            if (this.m_gCurrentGroupID.HasValue)
            {
                //delete all records for current group
                foreach (DataRow dr in this.m_oAssociations.Tables["Groups"].Select("GroupID = '" +
                    this.m_gCurrentGroupID.ToString() + "'"))
                {
                    // Select has already taken a snapshot, so removing rows here is safe for the
                    // loop, just as on the users side.
                    this.m_oAssociations.Tables["Groups"].Rows.Remove(dr);
                }

                //add records back into the thresholds datatable
                DataRow ndr = null;

                // This is the group grid's own copy of the threshold table, made in SetupUI, so
                // writing back here never reads the user tab's ticks.
                foreach (DataRow dr in ((DataTable)this.dgvGroupThresholds.DataSource).Rows)
                {
                    if (Convert.ToBoolean(dr["Access"]))
                    {
                        // add a new row into the group table if access is granted
                        ndr = this.m_oAssociations.Tables["Groups"].NewRow();
                        ndr["ReceivingThresholdID"] = dr["ReceivingThresholdID"];
                        ndr["GroupID"] = this.m_gCurrentGroupID;
                        this.m_oAssociations.Tables["Groups"].Rows.Add(ndr);
                    }
                }
            }

            // This loads the newly selected group's ticks only after the old group's ticks have
            // been written back.
            if (this.cboGroups.SelectedValue != null)
            {
                //record the group id so we can remember what group the user selected
                this.m_gCurrentGroupID = new Guid(this.cboGroups.SelectedValue.ToString());

                // The filter matches the GroupID column with the Guid's string form, so the
                // selected value must parse as a Guid (done on the line above) for any rows to
                // match.
                DataRow[] Rows = this.m_oAssociations.Tables["Groups"].Select("GroupID = '" +
                    this.cboGroups.SelectedValue.ToString() + "'");

                List<int> lstIDs = new List<int>();

                foreach (DataRow dr in Rows)
                {
                    lstIDs.Add(Convert.ToInt32(dr["ReceivingThresholdID"]));
                }
            

                foreach (DataRow dr in ((DataTable)this.dgvGroupThresholds.DataSource).Rows)
                {
                    // A group with no link rows gets every box cleared. Duplicate link rows for
                    // one threshold still give a single tick.
                    dr["Access"] = lstIDs.Contains(Convert.ToInt32(dr["ReceivingThresholdID"]));
                }
                
            }

            base.Cursor = Cursors.Default;
        }

        // **************************
        // Event methods
        // **************************
        private void FormReceivingThresholdsSecurity_Load(object sender, EventArgs e)
        {
            // SetupUI runs on every Load, so m_oDataAccess has to be set before the form is shown.
            this.SetupUI();
        }
        
        private void cboUsers_SelectedIndexChanged(object sender, EventArgs e)
        {
            // This also runs for the selection that SetupUI sets up, which is how the first user's
            // ticks are loaded.
            this.UpdateUserAssociations();
        }

        private void cboGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.UpdateGroupAssociations();
        }

        /// <summary>
        /// Setting DialogResult closes the modal dialog. Save leaves it open.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            this.Save();

            // If Save throws, this line is never reached and the dialog stays open.
            this.DialogResult = DialogResult.OK;
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            this.Save();
        }
        
        private void chkCheckAll_CheckedChanged(object sender, EventArgs e)
        {
            // Unticking the box clears every row on the visible grid, not only the rows this box
            // ticked before.
            bool blCheck = this.chkCheckAll.Checked;

            // Only the grid on the selected tab is visible, so only that user's or group's ticks
            // change. The change reaches m_oAssociations on the next selection change or on Save.
            if (this.dgvUserThresholds.Visible)
            {
                // The rows are changed directly in the bound table. The next write-back then reads
                // them just like ticks made by hand.
                foreach (DataRow dr in ((DataTable)this.dgvUserThresholds.DataSource).Rows)
                {
                    dr["Access"] = blCheck;
                }
            }
            else if (this.dgvGroupThresholds.Visible)
            {
                foreach (DataRow dr in ((DataTable)this.dgvGroupThresholds.DataSource).Rows)
                {
                    dr["Access"] = blCheck;
                }
            }
        }

        #region Windows Form Designer generated code
  
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Child controls are disposed by the base call. This guard covers only the designer
            // container, which may be null.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle5 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle6 = new DataGridViewCellStyle();
            this.pnlBottom = new Panel();
            this.btnSave = new Button();
            this.btnCancel = new Button();
            this.btnAccept = new Button();
            this.pnlMain = new Panel();
            this.tcMain = new TabControl();
            this.tpUsers = new TabPage();
            this.pnlUsersMain = new Panel();
            this.pnlUsersGrid = new Panel();
            this.dgvUserThresholds = new DataGridView();
            this.pnlUsersTop = new Panel();
            this.lblUser = new Label();
            this.cboUsers = new ComboBox();
            this.tpGroups = new TabPage();
            this.dgvGroupThresholds = new DataGridView();
            this.panel4 = new Panel();
            this.lblGroup = new Label();
            this.cboGroups = new ComboBox();
            this.dataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn5 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn6 = new DataGridViewTextBoxColumn();
            this.chGroupsAccess = new DataGridViewCheckBoxColumn();
            this.chGroupsThresholdName = new DataGridViewTextBoxColumn();
            this.chGroupsThresholdDescription = new DataGridViewTextBoxColumn();
            this.chGroupsReceivingThresholdID = new DataGridViewTextBoxColumn();
            this.chUsersAccess = new DataGridViewCheckBoxColumn();
            this.chUsersReceivingThresholdName = new DataGridViewTextBoxColumn();
            this.chUsersReceivingThresholdDescription = new DataGridViewTextBoxColumn();
            this.chUsersReceivingThresholdID = new DataGridViewTextBoxColumn();
            this.chkCheckAll = new CheckBox();
            this.pnlBottom.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.tcMain.SuspendLayout();
            this.tpUsers.SuspendLayout();
            this.pnlUsersMain.SuspendLayout();
            this.pnlUsersGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvUserThresholds)).BeginInit();
            this.pnlUsersTop.SuspendLayout();
            this.tpGroups.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvGroupThresholds)).BeginInit();
            this.panel4.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.chkCheckAll);
            this.pnlBottom.Controls.Add(this.btnSave);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Controls.Add(this.btnAccept);
            this.pnlBottom.Dock = DockStyle.Bottom;
            this.pnlBottom.Location = new Point(0, 415);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new Size(489, 35);
            this.pnlBottom.TabIndex = 1;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnSave.Location = new Point(249, 5);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new Size(75, 23);
            this.btnSave.TabIndex = 3;
            this.btnSave.Text = "&Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new EventHandler(this.btnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(411, 5);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnAccept
            // 
            this.btnAccept.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnAccept.Location = new Point(330, 5);
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Size = new Size(75, 23);
            this.btnAccept.TabIndex = 4;
            this.btnAccept.Text = "&Accept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new EventHandler(this.btnAccept_Click);
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.tcMain);
            this.pnlMain.Controls.Add(this.pnlBottom);
            this.pnlMain.Dock = DockStyle.Fill;
            this.pnlMain.Location = new Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new Size(489, 450);
            this.pnlMain.TabIndex = 2;
            // 
            // tcMain
            // 
            this.tcMain.Controls.Add(this.tpUsers);
            this.tcMain.Controls.Add(this.tpGroups);
            this.tcMain.Dock = DockStyle.Fill;
            this.tcMain.Location = new Point(0, 0);
            this.tcMain.Name = "tcMain";
            this.tcMain.SelectedIndex = 0;
            this.tcMain.Size = new Size(489, 415);
            this.tcMain.TabIndex = 5;
            // 
            // tpUsers
            // 
            this.tpUsers.Controls.Add(this.pnlUsersMain);
            this.tpUsers.Location = new Point(4, 22);
            this.tpUsers.Name = "tpUsers";
            this.tpUsers.Padding = new Padding(3);
            this.tpUsers.Size = new Size(481, 389);
            this.tpUsers.TabIndex = 0;
            this.tpUsers.Text = "Users";
            this.tpUsers.UseVisualStyleBackColor = true;
            // 
            // pnlUsersMain
            // 
            this.pnlUsersMain.Controls.Add(this.pnlUsersGrid);
            this.pnlUsersMain.Controls.Add(this.pnlUsersTop);
            this.pnlUsersMain.Dock = DockStyle.Fill;
            this.pnlUsersMain.Location = new Point(3, 3);
            this.pnlUsersMain.Name = "pnlUsersMain";
            this.pnlUsersMain.Size = new Size(475, 383);
            this.pnlUsersMain.TabIndex = 7;
            // 
            // pnlUsersGrid
            // 
            this.pnlUsersGrid.Controls.Add(this.dgvUserThresholds);
            this.pnlUsersGrid.Dock = DockStyle.Fill;
            this.pnlUsersGrid.Location = new Point(0, 35);
            this.pnlUsersGrid.Name = "pnlUsersGrid";
            this.pnlUsersGrid.Size = new Size(475, 348);
            this.pnlUsersGrid.TabIndex = 7;
            // 
            // dgvUserThresholds
            // 
            this.dgvUserThresholds.AllowUserToAddRows = false;
            this.dgvUserThresholds.AllowUserToDeleteRows = false;
            this.dgvUserThresholds.AllowUserToResizeRows = false;
            this.dgvUserThresholds.BackgroundColor = SystemColors.Window;
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = SystemColors.Control;
            dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.True;
            this.dgvUserThresholds.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvUserThresholds.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvUserThresholds.Columns.AddRange(new DataGridViewColumn[] {
            this.chUsersAccess,
            this.chUsersReceivingThresholdName,
            this.chUsersReceivingThresholdDescription,
            this.chUsersReceivingThresholdID});
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = SystemColors.Window;
            dataGridViewCellStyle2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.False;
            this.dgvUserThresholds.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvUserThresholds.Dock = DockStyle.Fill;
            this.dgvUserThresholds.EditMode = DataGridViewEditMode.EditOnEnter;
            this.dgvUserThresholds.Location = new Point(0, 0);
            this.dgvUserThresholds.Name = "dgvUserThresholds";
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = SystemColors.Control;
            dataGridViewCellStyle3.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = DataGridViewTriState.True;
            this.dgvUserThresholds.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvUserThresholds.RowHeadersVisible = false;
            this.dgvUserThresholds.Size = new Size(475, 348);
            this.dgvUserThresholds.TabIndex = 1;
            // 
            // pnlUsersTop
            // 
            this.pnlUsersTop.Controls.Add(this.lblUser);
            this.pnlUsersTop.Controls.Add(this.cboUsers);
            this.pnlUsersTop.Dock = DockStyle.Top;
            this.pnlUsersTop.Location = new Point(0, 0);
            this.pnlUsersTop.Name = "pnlUsersTop";
            this.pnlUsersTop.Size = new Size(475, 35);
            this.pnlUsersTop.TabIndex = 6;
            // 
            // lblUser
            // 
            this.lblUser.AutoSize = true;
            this.lblUser.Location = new Point(11, 9);
            this.lblUser.Name = "lblUser";
            this.lblUser.Size = new Size(32, 13);
            this.lblUser.TabIndex = 3;
            this.lblUser.Text = "User:";
            // 
            // cboUsers
            // 
            this.cboUsers.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboUsers.FormattingEnabled = true;
            this.cboUsers.Location = new Point(56, 6);
            this.cboUsers.Name = "cboUsers";
            this.cboUsers.Size = new Size(196, 21);
            this.cboUsers.TabIndex = 0;
            this.cboUsers.SelectedIndexChanged += new EventHandler(this.cboUsers_SelectedIndexChanged);
            // 
            // tpGroups
            // 
            this.tpGroups.Controls.Add(this.dgvGroupThresholds);
            this.tpGroups.Controls.Add(this.panel4);
            this.tpGroups.Location = new Point(4, 22);
            this.tpGroups.Name = "tpGroups";
            this.tpGroups.Padding = new Padding(3);
            this.tpGroups.Size = new Size(481, 389);
            this.tpGroups.TabIndex = 1;
            this.tpGroups.Text = "Groups";
            this.tpGroups.UseVisualStyleBackColor = true;
            // 
            // dgvGroupThresholds
            // 
            this.dgvGroupThresholds.AllowUserToAddRows = false;
            this.dgvGroupThresholds.AllowUserToDeleteRows = false;
            this.dgvGroupThresholds.AllowUserToResizeRows = false;
            this.dgvGroupThresholds.BackgroundColor = SystemColors.Window;
            dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = SystemColors.Control;
            dataGridViewCellStyle4.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = DataGridViewTriState.True;
            this.dgvGroupThresholds.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvGroupThresholds.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvGroupThresholds.Columns.AddRange(new DataGridViewColumn[] {
            this.chGroupsAccess,
            this.chGroupsThresholdName,
            this.chGroupsThresholdDescription,
            this.chGroupsReceivingThresholdID});
            dataGridViewCellStyle5.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle5.BackColor = SystemColors.Window;
            dataGridViewCellStyle5.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = DataGridViewTriState.False;
            this.dgvGroupThresholds.DefaultCellStyle = dataGridViewCellStyle5;
            this.dgvGroupThresholds.Dock = DockStyle.Fill;
            this.dgvGroupThresholds.EditMode = DataGridViewEditMode.EditOnEnter;
            this.dgvGroupThresholds.Location = new Point(3, 38);
            this.dgvGroupThresholds.Name = "dgvGroupThresholds";
            dataGridViewCellStyle6.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle6.BackColor = SystemColors.Control;
            dataGridViewCellStyle6.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle6.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = DataGridViewTriState.True;
            this.dgvGroupThresholds.RowHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgvGroupThresholds.RowHeadersVisible = false;
            this.dgvGroupThresholds.Size = new Size(475, 348);
            this.dgvGroupThresholds.TabIndex = 1;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.lblGroup);
            this.panel4.Controls.Add(this.cboGroups);
            this.panel4.Dock = DockStyle.Top;
            this.panel4.Location = new Point(3, 3);
            this.panel4.Name = "panel4";
            this.panel4.Size = new Size(475, 35);
            this.panel4.TabIndex = 8;
            // 
            // lblGroup
            // 
            this.lblGroup.AutoSize = true;
            this.lblGroup.Location = new Point(11, 9);
            this.lblGroup.Name = "lblGroup";
            this.lblGroup.Size = new Size(39, 13);
            this.lblGroup.TabIndex = 3;
            this.lblGroup.Text = "Group:";
            // 
            // cboGroups
            // 
            this.cboGroups.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboGroups.FormattingEnabled = true;
            this.cboGroups.Location = new Point(56, 6);
            this.cboGroups.Name = "cboGroups";
            this.cboGroups.Size = new Size(196, 21);
            this.cboGroups.TabIndex = 0;
            this.cboGroups.SelectedIndexChanged += new EventHandler(this.cboGroups_SelectedIndexChanged);
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.DataPropertyName = "Name";
            this.dataGridViewTextBoxColumn1.HeaderText = "Threshold";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.Width = 120;
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn2.DataPropertyName = "Description";
            this.dataGridViewTextBoxColumn2.HeaderText = "Description";
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.DataPropertyName = "ReceivingThresholdID";
            this.dataGridViewTextBoxColumn3.HeaderText = "ReceivingThresholdID";
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            this.dataGridViewTextBoxColumn3.Visible = false;
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.DataPropertyName = "Name";
            this.dataGridViewTextBoxColumn4.HeaderText = "Threshold";
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            this.dataGridViewTextBoxColumn4.Width = 120;
            // 
            // dataGridViewTextBoxColumn5
            // 
            this.dataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn5.DataPropertyName = "Description";
            this.dataGridViewTextBoxColumn5.HeaderText = "Description";
            this.dataGridViewTextBoxColumn5.Name = "dataGridViewTextBoxColumn5";
            // 
            // dataGridViewTextBoxColumn6
            // 
            this.dataGridViewTextBoxColumn6.DataPropertyName = "ReceivingThresholdID";
            this.dataGridViewTextBoxColumn6.HeaderText = "ReceivingThresholdID";
            this.dataGridViewTextBoxColumn6.Name = "dataGridViewTextBoxColumn6";
            this.dataGridViewTextBoxColumn6.Visible = false;
            // 
            // chGroupsAccess
            // 
            this.chGroupsAccess.DataPropertyName = "Access";
            this.chGroupsAccess.HeaderText = "";
            this.chGroupsAccess.Name = "chGroupsAccess";
            this.chGroupsAccess.Width = 50;
            // 
            // chGroupsThresholdName
            // 
            this.chGroupsThresholdName.DataPropertyName = "Name";
            this.chGroupsThresholdName.HeaderText = "Threshold";
            this.chGroupsThresholdName.Name = "chGroupsThresholdName";
            this.chGroupsThresholdName.ReadOnly = true;
            this.chGroupsThresholdName.Width = 120;
            // 
            // chGroupsThresholdDescription
            // 
            this.chGroupsThresholdDescription.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.chGroupsThresholdDescription.DataPropertyName = "Description";
            this.chGroupsThresholdDescription.HeaderText = "Description";
            this.chGroupsThresholdDescription.Name = "chGroupsThresholdDescription";
            this.chGroupsThresholdDescription.ReadOnly = true;
            // 
            // chGroupsReceivingThresholdID
            // 
            this.chGroupsReceivingThresholdID.DataPropertyName = "ReceivingThresholdID";
            this.chGroupsReceivingThresholdID.HeaderText = "ReceivingThresholdID";
            this.chGroupsReceivingThresholdID.Name = "chGroupsReceivingThresholdID";
            this.chGroupsReceivingThresholdID.Visible = false;
            // 
            // chUsersAccess
            // 
            this.chUsersAccess.DataPropertyName = "Access";
            this.chUsersAccess.HeaderText = "";
            this.chUsersAccess.Name = "chUsersAccess";
            this.chUsersAccess.Width = 50;
            // 
            // chUsersReceivingThresholdName
            // 
            this.chUsersReceivingThresholdName.DataPropertyName = "Name";
            this.chUsersReceivingThresholdName.HeaderText = "Threshold";
            this.chUsersReceivingThresholdName.Name = "chUsersReceivingThresholdName";
            this.chUsersReceivingThresholdName.ReadOnly = true;
            this.chUsersReceivingThresholdName.Width = 120;
            // 
            // chUsersReceivingThresholdDescription
            // 
            this.chUsersReceivingThresholdDescription.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.chUsersReceivingThresholdDescription.DataPropertyName = "Description";
            this.chUsersReceivingThresholdDescription.HeaderText = "Description";
            this.chUsersReceivingThresholdDescription.Name = "chUsersReceivingThresholdDescription";
            this.chUsersReceivingThresholdDescription.ReadOnly = true;
            // 
            // chUsersReceivingThresholdID
            // 
            this.chUsersReceivingThresholdID.DataPropertyName = "ReceivingThresholdID";
            this.chUsersReceivingThresholdID.HeaderText = "ReceivingThresholdID";
            this.chUsersReceivingThresholdID.Name = "chUsersReceivingThresholdID";
            this.chUsersReceivingThresholdID.Visible = false;
            // 
            // chkCheckAll
            // 
            this.chkCheckAll.AutoSize = true;
            this.chkCheckAll.Location = new Point(4, 9);
            this.chkCheckAll.Name = "chkCheckAll";
            this.chkCheckAll.Size = new Size(70, 17);
            this.chkCheckAll.TabIndex = 2;
            this.chkCheckAll.Text = "Check all";
            this.chkCheckAll.UseVisualStyleBackColor = true;
            this.chkCheckAll.CheckedChanged += new EventHandler(this.chkCheckAll_CheckedChanged);
            // 
            // FormReceivingThresholdsSecurity
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(489, 450);
            this.Controls.Add(this.pnlMain);
            this.MinimizeBox = false;
            this.MinimumSize = new Size(505, 486);
            this.Name = "FormReceivingThresholdsSecurity";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Receiving Thresholds Security";
            this.Load += new EventHandler(this.FormReceivingThresholdsSecurity_Load);
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.pnlMain.ResumeLayout(false);
            this.tcMain.ResumeLayout(false);
            this.tpUsers.ResumeLayout(false);
            this.pnlUsersMain.ResumeLayout(false);
            this.pnlUsersGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvUserThresholds)).EndInit();
            this.pnlUsersTop.ResumeLayout(false);
            this.pnlUsersTop.PerformLayout();
            this.tpGroups.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvGroupThresholds)).EndInit();
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        #region Private Variables

        private System.ComponentModel.IContainer components;
        private Panel pnlBottom;
        private Button btnSave;
        /// <summary>
        /// Its DialogResult is Cancel, so clicking it closes a modal dialog without calling Save.
        /// Ticks not yet saved are dropped with the form.
        /// </summary>
        private Button btnCancel;
        private Button btnAccept;
        private Panel pnlMain;
        private TabControl tcMain;
        private TabPage tpUsers;
        private TabPage tpGroups;
        private Label lblUser;
        private Panel pnlUsersMain;
        private Panel pnlUsersGrid;
        /// <summary>
        /// This grid is bound to the threshold table that holds the Access column added in SetupUI.
        /// Its checkbox column writes into that column.
        /// </summary>
        private DataGridView dgvUserThresholds;
        private Panel pnlUsersTop;
        /// <summary>
        /// Uses DropDownList style, so a selection can only come from the bound user list and
        /// SelectedValue always holds one of its UserID values.
        /// </summary>
        private ComboBox cboUsers;
        private DataGridView dgvGroupThresholds;
        /// <summary>
        /// Holds the group label and the group picker above the group grid.
        /// </summary>
        private Panel panel4;
        private Label lblGroup;
        private ComboBox cboGroups;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn5;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        /// <summary>
        /// Bound to the Access column. It is the only editable column, because the name and
        /// description columns are read-only.
        /// </summary>
        private DataGridViewCheckBoxColumn chGroupsAccess;
        private DataGridViewTextBoxColumn chGroupsThresholdName;
        private DataGridViewTextBoxColumn chGroupsThresholdDescription;
        /// <summary>
        /// Hidden, but still bound, so each grid row carries the threshold ID that the update
        /// methods read back.
        /// </summary>
        private DataGridViewTextBoxColumn chGroupsReceivingThresholdID;
        private DataGridViewCheckBoxColumn chUsersAccess;
        private DataGridViewTextBoxColumn chUsersReceivingThresholdName;
        private DataGridViewTextBoxColumn chUsersReceivingThresholdDescription;
        private DataGridViewTextBoxColumn chUsersReceivingThresholdID;
        /// <summary>
        /// Sits in the bottom panel outside both tabs, so it acts on whichever grid is visible when
        /// it is toggled.
        /// </summary>
        private CheckBox chkCheckAll;
        #endregion
    }
}
