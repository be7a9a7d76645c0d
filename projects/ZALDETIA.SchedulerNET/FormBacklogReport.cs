/*
 * Prints a backlog report for the schedules the user checks, up to the end of a chosen month and
 * year. On construction the form loads every schedule and the views attached to it into a checked
 * list. Selecting a schedule lists its views in lvView; Add, Edit and Remove change those
 * attachments in the database and in the in-memory BacklogSchedule objects together. Printing
 * turns each checked schedule's views into SQL fragments through GetFilterValues and
 * GenerateFilteredWhereClause, and passes them with the chosen date to a stored procedure. It
 * writes the returned rows to an XML file, hands that file to the report chooser and then deletes
 * it. Each database call opens its own connection through GetFENMEROConn, and Save stores which
 * schedules are checked.
 */
namespace ZALDETIA.SchedulerNET
{
    #region using directives

    using System;
    using System.Collections;
    using System.Data.SqlClient;
    using System.IO;
    using System.Windows.Forms;
    using System.Collections.Generic;
    using System.Data;
    using TormeVex;
    using ZALDETIA.View;
    using ZALDETIA.Errorhandler;
    using ZALDETIA.ApplicationObject;
    using TormeVex.TerminalServer;
    using System.Xml;
    using System.Globalization;
    using System.Text;

    #endregion

    #region Help
    /// <summary>
    /// FormBacklogReport
    /// </summary>
    #endregion
    public class FormBacklogReport : Form
    {
        #region Member Variables

        #region Help File Variables
        /// <summary>
        /// Created in the constructor rather than the designer and bound to this form, so F1 or the
        /// caption help button opens the topic configured there.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;

        /// <summary>
        /// The constructor sets this as the HelpNamespace; the topic path below is a keyword within
        /// it, read as a topic because the navigator is set to HelpNavigator.Topic.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private static readonly string HELP_FILE_TOPIC = "CalnoVio/Reports/Backlog_Report.htm";
        #endregion

        /// <summary>
        /// Supplied by the caller. Its SchedulerConfiguration gives the connection string and
        /// timeouts; it also builds filter clauses, loads views by ID and lists the report
        /// definitions.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private ApplicationObject.clsApplicationObject m_oAppObject;
        private System.Windows.Forms.GroupBox gbSchedules;
        private System.Windows.Forms.Panel pnlBelowSchedules;
        private System.Windows.Forms.GroupBox gbView;
        private System.Windows.Forms.Label lblMonth;
        private System.Windows.Forms.Panel pnlAddEditRemove;
        private System.Windows.Forms.Button btnSaveDefault;
        private System.Windows.Forms.Button btnPrint;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.ListView lvView;
        private System.Windows.Forms.Button btnRemove;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Panel pnlPrintClose;
        private System.Windows.Forms.Panel pnlRight;
        private System.Windows.Forms.ColumnHeader clhName;
        private System.Windows.Forms.ColumnHeader clhDescription;
        private System.Windows.Forms.ComboBox cbxMonth;
        private System.Windows.Forms.Label lblYear;
        private System.Windows.Forms.NumericUpDown nudYear;
        /// <summary>
        /// Captured once in the constructor. GetBacklogData and GetFilterValues read the timeout
        /// from it directly, while SetCommandTimeout reads it again through m_oDataAccess and has a
        /// fallback.
        /// </summary>
        private SchedulerConfiguration m_oSchConfig;
        /// <summary>
        /// The current user, whose UserID keys the saved view preferences and whose reports are
        /// looked up when printing.
        /// </summary>
        private ZALDETIA.User.clsUser m_oUser;
        /// <summary>
        /// Holds BacklogSchedule objects, shown through their ToString name. Checked items decide
        /// what is printed and what Save stores; the selected item decides which views lvView
        /// shows.
        /// </summary>
        private System.Windows.Forms.CheckedListBox clbSchedules;
        /// <summary>
        /// Each call to GetBacklogViewFields replaces this with a new DataSet, and only its first
        /// table, renamed BacklogView, is read.
        /// </summary>
        private System.Data.DataSet m_dsData = new DataSet();
        /// <summary>
        /// Stays true until the constructor has filled the schedule list, so ItemCheck events
        /// raised while loading do not enable the Save button.
        /// </summary>
        private bool m_isFirst = true;

        private System.ComponentModel.Container components = null;
        #endregion Member Variables

        #region constructor / Dispose
        
        /// <summary>
        /// Constructor
        /// </summary>
        public FormBacklogReport(BaseDataAccess oDA, System.Drawing.Icon icon, ApplicationObject.clsApplicationObject AppObj)
        {
            // These fields are set before InitializeComponent and the population calls below,
            // because PopulateListView reads m_oDataAccess and m_oSchConfig through the query
            // helpers.
            m_oUser = AppObj.User;
            m_oDataAccess = oDA;
            m_oSchConfig = oDA.SchedulerConfiguration;
            m_oAppObject = AppObj;

            // Must run before any control is touched; the help provider, the month list, the year
            // range and the schedule list all need the designer controls to exist.
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            // The caption help button only appears because the designer turns off MaximizeBox and
            // MinimizeBox; Windows Forms hides it when either box is shown.
            HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // The icon passed in replaces the resource icon that InitializeComponent assigned.
            Icon = icon;

            //Initiate Month and Year selection
            InitializeCbxMonth();
            // The year range is set before the schedule list is filled. This has no data
            // dependency, but it keeps the date controls ready before any database call can show
            // an error dialog.
            InitializeCbxYear();
            // Database failures here are caught inside PopulateListView and GetBacklogViewFields
            // and shown as error dialogs. The form still opens, with an empty schedule list,
            // instead of the constructor throwing.
            PopulateListView();
            // Cleared only after loading, so later check changes, whether made by the user or by
            // Add and Remove, enable the Save button.
            m_isFirst = false;
        }

        /// <summary>
        /// Dispose
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is handled here; child controls are disposed by
            // base.Dispose through the Controls collection.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion constructor / Dispose

        #region Designer generated code

        /// <summary>
        /// This method is required for Windows Forms designer support.
        /// Do not change the method contents inside the source code editor. The Forms designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormBacklogReport));
            lblMonth = new System.Windows.Forms.Label();
            btnSaveDefault = new System.Windows.Forms.Button();
            btnPrint = new System.Windows.Forms.Button();
            btnClose = new System.Windows.Forms.Button();
            cbxMonth = new System.Windows.Forms.ComboBox();
            lblYear = new System.Windows.Forms.Label();
            clbSchedules = new System.Windows.Forms.CheckedListBox();
            nudYear = new System.Windows.Forms.NumericUpDown();
            gbSchedules = new System.Windows.Forms.GroupBox();
            pnlBelowSchedules = new System.Windows.Forms.Panel();
            gbView = new System.Windows.Forms.GroupBox();
            lvView = new System.Windows.Forms.ListView();
            clhName = new System.Windows.Forms.ColumnHeader();
            clhDescription = new System.Windows.Forms.ColumnHeader();
            pnlAddEditRemove = new System.Windows.Forms.Panel();
            btnRemove = new System.Windows.Forms.Button();
            btnAdd = new System.Windows.Forms.Button();
            btnEdit = new System.Windows.Forms.Button();
            pnlPrintClose = new System.Windows.Forms.Panel();
            pnlRight = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(nudYear)).BeginInit();
            gbSchedules.SuspendLayout();
            pnlBelowSchedules.SuspendLayout();
            gbView.SuspendLayout();
            pnlAddEditRemove.SuspendLayout();
            pnlPrintClose.SuspendLayout();
            pnlRight.SuspendLayout();
            SuspendLayout();
            // 
            // lblMonth
            // 
            lblMonth.Location = new System.Drawing.Point(3, 14);
            lblMonth.Name = "lblMonth";
            lblMonth.Size = new System.Drawing.Size(44, 20);
            lblMonth.TabIndex = 7;
            lblMonth.Text = "Month:";
            lblMonth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnSaveDefault
            // 
            btnSaveDefault.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            btnSaveDefault.Enabled = false;
            btnSaveDefault.Location = new System.Drawing.Point(64, 66);
            btnSaveDefault.Name = "btnSaveDefault";
            btnSaveDefault.Size = new System.Drawing.Size(75, 23);
            btnSaveDefault.TabIndex = 4;
            btnSaveDefault.Text = "&Save";
            btnSaveDefault.Click += new System.EventHandler(this.btnSaveDefault_Click);
            // 
            // btnPrint
            // 
            btnPrint.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            btnPrint.Location = new System.Drawing.Point(89, 24);
            btnPrint.Name = "btnPrint";
            btnPrint.Size = new System.Drawing.Size(75, 23);
            btnPrint.TabIndex = 0;
            btnPrint.Text = "&Print";
            btnPrint.Click += new System.EventHandler(this.btnPrint_Click);
            // 
            // btnClose
            // 
            btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnClose.Location = new System.Drawing.Point(170, 24);
            btnClose.Name = "btnClose";
            btnClose.Size = new System.Drawing.Size(75, 23);
            btnClose.TabIndex = 1;
            btnClose.Text = "&Close";
            btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // cbxMonth
            // 
            cbxMonth.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            cbxMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            cbxMonth.Location = new System.Drawing.Point(51, 14);
            cbxMonth.MaxDropDownItems = 12;
            cbxMonth.Name = "cbxMonth";
            cbxMonth.Size = new System.Drawing.Size(85, 21);
            cbxMonth.TabIndex = 2;
            // 
            // lblYear
            // 
            lblYear.Location = new System.Drawing.Point(3, 40);
            lblYear.Name = "lblYear";
            lblYear.Size = new System.Drawing.Size(44, 20);
            lblYear.TabIndex = 8;
            lblYear.Text = "Year:";
            lblYear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // clbSchedules
            // 
            clbSchedules.Dock = System.Windows.Forms.DockStyle.Fill;
            clbSchedules.Location = new System.Drawing.Point(3, 16);
            clbSchedules.Name = "clbSchedules";
            clbSchedules.Size = new System.Drawing.Size(139, 163);
            clbSchedules.TabIndex = 10;
            clbSchedules.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.clbSchedules_ItemCheck);
            clbSchedules.SelectedIndexChanged += new System.EventHandler(this.clbSchedules_SelectedIndexChanged);
            // 
            // nudYear
            // 
            nudYear.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            nudYear.Location = new System.Drawing.Point(51, 40);
            nudYear.Name = "nudYear";
            nudYear.Size = new System.Drawing.Size(85, 20);
            nudYear.TabIndex = 3;
            // 
            // gbSchedules
            // 
            gbSchedules.Controls.Add(clbSchedules);
            gbSchedules.Controls.Add(pnlBelowSchedules);
            gbSchedules.Dock = System.Windows.Forms.DockStyle.Left;
            gbSchedules.Location = new System.Drawing.Point(0, 0);
            gbSchedules.Name = "gbSchedules";
            gbSchedules.Size = new System.Drawing.Size(145, 273);
            gbSchedules.TabIndex = 11;
            gbSchedules.TabStop = false;
            gbSchedules.Text = "Schedules";
            // 
            // pnlBelowSchedules
            // 
            pnlBelowSchedules.Controls.Add(btnSaveDefault);
            pnlBelowSchedules.Controls.Add(nudYear);
            pnlBelowSchedules.Controls.Add(lblYear);
            pnlBelowSchedules.Controls.Add(lblMonth);
            pnlBelowSchedules.Controls.Add(cbxMonth);
            pnlBelowSchedules.Dock = System.Windows.Forms.DockStyle.Bottom;
            pnlBelowSchedules.Location = new System.Drawing.Point(3, 179);
            pnlBelowSchedules.Name = "pnlBelowSchedules";
            pnlBelowSchedules.Size = new System.Drawing.Size(139, 91);
            pnlBelowSchedules.TabIndex = 12;
            // 
            // gbView
            // 
            gbView.Controls.Add(lvView);
            gbView.Controls.Add(pnlAddEditRemove);
            gbView.Dock = System.Windows.Forms.DockStyle.Fill;
            gbView.Location = new System.Drawing.Point(0, 0);
            gbView.Name = "gbView";
            gbView.Size = new System.Drawing.Size(250, 221);
            gbView.TabIndex = 12;
            gbView.TabStop = false;
            gbView.Text = "View";
            // 
            // lvView
            // 
            lvView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            clhName,
            clhDescription});
            lvView.Dock = System.Windows.Forms.DockStyle.Fill;
            lvView.FullRowSelect = true;
            lvView.Location = new System.Drawing.Point(3, 16);
            lvView.MultiSelect = false;
            lvView.Name = "lvView";
            lvView.Size = new System.Drawing.Size(244, 163);
            lvView.TabIndex = 0;
            lvView.UseCompatibleStateImageBehavior = false;
            lvView.View = System.Windows.Forms.View.Details;
            // 
            // clhName
            // 
            clhName.Text = "Name";
            clhName.Width = 100;
            // 
            // clhDescription
            // 
            clhDescription.Text = "Description";
            clhDescription.Width = 120;
            // 
            // pnlAddEditRemove
            // 
            pnlAddEditRemove.Controls.Add(btnRemove);
            pnlAddEditRemove.Controls.Add(btnAdd);
            pnlAddEditRemove.Controls.Add(btnEdit);
            pnlAddEditRemove.Dock = System.Windows.Forms.DockStyle.Bottom;
            pnlAddEditRemove.Location = new System.Drawing.Point(3, 179);
            pnlAddEditRemove.Name = "pnlAddEditRemove";
            pnlAddEditRemove.Size = new System.Drawing.Size(244, 39);
            pnlAddEditRemove.TabIndex = 13;
            // 
            // btnRemove
            // 
            btnRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            btnRemove.Location = new System.Drawing.Point(167, 11);
            btnRemove.Name = "btnRemove";
            btnRemove.Size = new System.Drawing.Size(75, 23);
            btnRemove.TabIndex = 1;
            btnRemove.Text = "&Remove";
            btnRemove.UseVisualStyleBackColor = true;
            btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnAdd
            // 
            btnAdd.Location = new System.Drawing.Point(3, 11);
            btnAdd.Name = "btnAdd";
            btnAdd.Size = new System.Drawing.Size(75, 23);
            btnAdd.TabIndex = 1;
            btnAdd.Text = "&Add";
            btnAdd.UseVisualStyleBackColor = true;
            btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEdit
            // 
            btnEdit.Location = new System.Drawing.Point(84, 11);
            btnEdit.Name = "btnEdit";
            btnEdit.Size = new System.Drawing.Size(75, 23);
            btnEdit.TabIndex = 1;
            btnEdit.Text = "&Edit";
            btnEdit.UseVisualStyleBackColor = true;
            btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // pnlPrintClose
            // 
            pnlPrintClose.Controls.Add(btnClose);
            pnlPrintClose.Controls.Add(btnPrint);
            pnlPrintClose.Dock = System.Windows.Forms.DockStyle.Bottom;
            pnlPrintClose.Location = new System.Drawing.Point(0, 221);
            pnlPrintClose.Name = "pnlPrintClose";
            pnlPrintClose.Size = new System.Drawing.Size(250, 52);
            pnlPrintClose.TabIndex = 13;
            // 
            // pnlRight
            // 
            pnlRight.Controls.Add(gbView);
            pnlRight.Controls.Add(pnlPrintClose);
            pnlRight.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlRight.Location = new System.Drawing.Point(145, 0);
            pnlRight.MinimumSize = new System.Drawing.Size(250, 266);
            pnlRight.Name = "pnlRight";
            pnlRight.Size = new System.Drawing.Size(250, 273);
            pnlRight.TabIndex = 14;
            // 
            // FormBacklogReport
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = btnClose;
            ClientSize = new System.Drawing.Size(393, 273);
            Controls.Add(pnlRight);
            Controls.Add(gbSchedules);
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(401, 300);
            Name = "FormBacklogReport";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Backlog Report";
            ((System.ComponentModel.ISupportInitialize)(nudYear)).EndInit();
            gbSchedules.ResumeLayout(false);
            pnlBelowSchedules.ResumeLayout(false);
            gbView.ResumeLayout(false);
            pnlAddEditRemove.ResumeLayout(false);
            pnlPrintClose.ResumeLayout(false);
            pnlRight.ResumeLayout(false);
            ResumeLayout(false);
        }
        #endregion Designer generated code

        #region Enumeration
        /// <summary>
        /// Months
        /// </summary>
        private enum BackLogMonth
        {
            /// <summary>
            /// The members keep their default values 0 to 11 in calendar order. A month's value
            /// therefore equals its cbxMonth index and its month number minus one, and
            /// InitializeCbxMonth and GetDate both rely on that.
            /// </summary>
            January,
            February,
            March,
            April,
            May,
            June,
            July,
            August,
            September,
            October,
            November,
            December
        }

        /// <summary>
        /// A static wrapper that only scopes the InfoStatus enum.
        /// </summary>
        public static class BacklogEnum
        {
            /// <summary>
            /// The values match the integer InfoStatus column read in GetBacklogData.
            /// GenerateBacklogXml treats Previous as the start of a new schedule, MonthToDate and
            /// YearToDate as that schedule's totals, and Current as one day row.
            /// </summary>
            public enum InfoStatus
            {
                Current = 0,
                Previous = 1,
                MonthToDate = 2,
                YearToDate = 3
            }
        }
        #endregion

        #region Public Classes
        /// <summary>
        /// One master schedule as loaded by GetBacklogViewFields, together with the views attached
        /// to it. Instances are the actual items of clbSchedules, so changes to BacklogViews made
        /// by Add and Remove are what GetBacklogData reads when printing.
        /// </summary>
        public class BacklogSchedule
        {
            #region Member Variables
            private string m_sName;
            private bool m_isReported;
            private Int32 m_gMSID;
            /// <summary>
            /// The constructor starts this as an empty list, so a schedule without views has Count
            /// 0 rather than null; GetBacklogData tests that count.
            /// </summary>
            private List<BacklogView> m_viewObjectCol;
            #endregion Member Variables

            #region Constructor
            public BacklogSchedule()
            {
                m_sName         = string.Empty;
                m_isReported    = false;
                m_gMSID         = 0;
                m_viewObjectCol = new List<BacklogView>();
            }
            #endregion Constructor

            #region Properties

            public string Name
            {
                get { return m_sName; }
                set { m_sName = value; }
            }

            public bool IsReported
            {
                get { return m_isReported; }
                set { m_isReported = value; }
            }

            public Int32 MSID
            {
                get { return m_gMSID; }
                set { m_gMSID = value; }
            }

            public List<BacklogView> BacklogViews
            {
                get { return m_viewObjectCol; }
                set { m_viewObjectCol = value; }
            }
            #endregion Properties

            #region Public Methods

            /// <summary>
            /// CheckedListBox displays each item through ToString, so this name is what the user
            /// sees and checks.
            /// </summary>
            public override string ToString()
            {
                return m_sName;
            }
            #endregion Public Methods
        }

        /// <summary>
        /// One row returned by GetBacklogData; its InfoStatus decides which XML elements
        /// GenerateBacklogXml writes from it. Date stays in the string form the procedure returns,
        /// because GenerateBacklogXml compares it textually with "01".
        /// </summary>
        public class BacklogData
        {
            #region Member Variables
            private string m_sDate;
            private string m_sScheduleName;
            private BacklogEnum.InfoStatus m_iInfoStatus;
            private Int32 m_iSoldQty;
            private Int32 m_iCompletedQty;
            private Int32 m_iScheduledQty;
            #endregion Member Variables

            #region Constructor
            public BacklogData()
            {
                m_sDate         = string.Empty;
                m_sScheduleName = string.Empty;
                m_iInfoStatus   = BacklogEnum.InfoStatus.Current;
                m_iSoldQty      = 0;
                m_iCompletedQty = 0;
                m_iScheduledQty = 0;
            }
            #endregion

            #region Properties

            public string ScheduleName
            {
                get { return m_sScheduleName; }
                set { m_sScheduleName = value; }
            }

            public string Date
            {
                get { return m_sDate; }
                set { m_sDate = value; }
            }

            public BacklogEnum.InfoStatus InfoStatus
            {
                get { return m_iInfoStatus; }
                set { m_iInfoStatus = value; }
            }

            public Int32 SoldQty
            {
                get { return m_iSoldQty; }
                set { m_iSoldQty = value; }
            }

            public Int32 CompletedQty
            {
                get { return m_iCompletedQty; }
                set { m_iCompletedQty = value; }
            }

            public Int32 ScheduledQty
            {
                get { return m_iScheduledQty; }
                set { m_iScheduledQty = value; }
            }
	        #endregion Properties
        }

        /// <summary>
        /// A view attached to a schedule. ViewID fetches its definition XML and is kept in each
        /// lvView item's Tag; the name and description fill the two list columns.
        /// </summary>
        public class BacklogView
        {
            #region Member Variables

            private int m_gViewID;
            private string m_sViewName;
            private string m_sViewDesc;

            #endregion Member Variables

            #region Constructor

            public BacklogView()
            {
                m_gViewID = 0;
                m_sViewName = string.Empty;
                m_sViewDesc = string.Empty;
            }

	        #endregion Constructor

            #region Properties

            public int ViewID
            {	
	            get { return m_gViewID; }
	            set { m_gViewID = value; }
            }

            public string ViewName
            {
	            get { return m_sViewName; }
	            set { m_sViewName = value; }
            }

            public string ViewDesc
            {
                get { return m_sViewDesc; }
                set { m_sViewDesc = value; }
            }

	        #endregion Properties
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// InitializeCbxMonth
        /// </summary>
        private void InitializeCbxMonth()
        {
            //Set values of schedule month
            foreach (BackLogMonth oMonth in (BackLogMonth[])Enum.GetValues(typeof(BackLogMonth)))
            {
                // Items are added in enum order, so SelectedIndex 0 is January and SelectedIndex
                // 11 is December.
                cbxMonth.Items.Add(oMonth);

                //Sets the cbx to the current month
                if ((int)oMonth == DateTime.Today.Month - 1)
                {
                    cbxMonth.SelectedItem = oMonth;
                }
            }
        }

        /// <summary>
        /// InitializeCbxYear
        /// </summary>
        private void InitializeCbxYear()
        {
            // Minimum and Maximum are set before Value, so the current year lies inside the range
            // when it is assigned and NumericUpDown accepts it.
            nudYear.Minimum = 2000;
            // The range runs from the year 2000 to one year past today's year, so a report can be
            // chosen for the coming year but no later.
            nudYear.Maximum = DateTime.Today.Year + 1; //Sets the max value for the year mask
            nudYear.Value = DateTime.Today.Year;
        }

        /// <summary>
        /// Gets the backlog report xml fields and populates the list box.
        /// </summary>
        private void PopulateListView()
        {
            try
            {
                // Null comes back when the query failed or returned no rows; in both cases the
                // schedule list stays empty and no resizing happens.
                List<BacklogSchedule> oBacklogScheduleCol = GetBacklogViewFields();

                if (oBacklogScheduleCol != null)
                {
                    int gLengthPrev = 0;
                    for (int i = 0; i < oBacklogScheduleCol.Count; i++)
                    {
                        BacklogSchedule oSched = oBacklogScheduleCol[i];
                        // Each schedule starts checked or unchecked according to its stored
                        // ShowOnBacklogReport flag, which btnSaveDefault_Click later updates.
                        clbSchedules.Items.Add(oSched, oSched.IsReported);
                        // Tracks the character length of the longest schedule name, which drives
                        // the width adjustment below.
                        if (gLengthPrev < oSched.Name.Length)
                        {
                            gLengthPrev = oSched.Name.Length;
                        }
                    }

                    // About 8 pixels are allowed per character. With a 20-character longest name
                    // the target is 160 pixels; against the designer's 145-pixel group box the
                    // form grows by 15 and the box becomes 160 wide. Names of 15 characters or
                    // fewer keep the designer layout.
                    if (gLengthPrev > 15)
                    {
                        //resize width to accomoddate the schedules
                        this.Width = this.Width + Convert.ToInt32(Math.Abs((gLengthPrev * 8) - gbSchedules.Width));
                        // The minimum size is raised to the widened size, so the user cannot
                        // shrink the form back below what the names need.
                        this.MinimumSize = this.Size;
                        gbSchedules.Width = gLengthPrev * 8;
                    }
                }
            }
            catch (Exception e)
            {
                ErrorHandler oErrHandler = new ErrorHandler(e);
                oErrHandler.ShowDialog();
                oErrHandler.Dispose();
            }
        }

        /// <summary>
        /// Loads every schedule with its attached views into BacklogSchedule objects. The stored
        /// procedure returns one row per schedule-view pair. Rows of one schedule must be adjacent,
        /// because a new schedule starts whenever MasterScheduleID differs from the previous row's;
        /// otherwise a schedule would appear twice.
        /// </summary>
        private List<BacklogSchedule> GetBacklogViewFields()
        {
            // Locks on the form instance, as GetBacklogData does, so the two queries never run at
            // the same time on this form.
            lock (this)
            {
                List<BacklogSchedule> oBacklogScheduleCol = null;
                SqlConnection oWTSconn = null;
                SqlCommand oFENMEROCommand = null;

                // A fresh DataSet keeps tables from an earlier call from being read as if they
                // came from this one.
                m_dsData = new DataSet();

                try
                {
                    oWTSconn = GetFENMEROConn();

                    oFENMEROCommand = new SqlCommand("GetBacklogViewFields", oWTSconn);
                    oFENMEROCommand.CommandType = CommandType.StoredProcedure;
                    SetCommandTimeout(ref oFENMEROCommand);

                    SqlDataAdapter oFENMEROAdapter = new SqlDataAdapter(oFENMEROCommand);
                    oFENMEROAdapter.Fill(m_dsData);
                    // The first table is renamed so the parsing step below can look it up by name.
                    m_dsData.Tables[0].TableName = "BacklogView";
                }
                catch (Exception e)
                {
                    ErrorHandler oErrHandler = new ErrorHandler(e);
                    oErrHandler.ShowDialog();
                    oErrHandler.Dispose();
                }
                finally
                {
                    // The connection is closed before parsing, because the rows are already held
                    // in m_dsData.
                    if (oWTSconn != null)
                    {
                        oWTSconn.Close();
                        oWTSconn.Dispose();
                    }
                }

                try
                {
                    // If the load failed there is no BacklogView table. The lookup then throws,
                    // the handler below shows it, and null is returned. An empty table also leaves
                    // the result null.
                    if (m_dsData.Tables["BacklogView"].Rows.Count > 0)
                    {
                        BacklogSchedule oBacklogSchedule = null;
                        DataRow oDR = null;
                        oBacklogScheduleCol = new List<BacklogSchedule>();

                        int setSchedID = 0;
                        int gNewSchedID = 0;
                        for (int i = 0; i < m_dsData.Tables["BacklogView"].Rows.Count; i++)
                        {
                            oDR = m_dsData.Tables["BacklogView"].Rows[i];

                            // A null MasterScheduleID keeps the previous row's ID, so that row is
                            // treated as part of the current schedule.
                            if (!oDR.IsNull("MasterScheduleID"))
                            {
                                gNewSchedID = Convert.ToInt32(oDR["MasterScheduleID"]);
                            }

                            // Example: rows (5, view 1), (5, view 2), (9, no view) give schedule 5
                            // with two views and schedule 9 with none. The switch from 5 to 9
                            // stores schedule 5 and starts schedule 9.
                            if (gNewSchedID != setSchedID)
                            {
                                // On the first row setSchedID is still 0 and no schedule exists
                                // yet, so nothing is stored. This also means an ID of 0 is read as
                                // "no schedule yet".
                                if (setSchedID != 0)
                                {
                                    oBacklogScheduleCol.Add(oBacklogSchedule);
                                }

                                oBacklogSchedule = new BacklogSchedule();
                                oBacklogSchedule.MSID = gNewSchedID;
                                setSchedID = gNewSchedID;

                                // The name and the report flag come only from the first row of
                                // each group; later rows of the same schedule contribute just
                                // their view.
                                if (!oDR.IsNull("MSName"))
                                {
                                    oBacklogSchedule.Name = Convert.ToString(oDR["MSName"]);
                                }

                                if (!oDR.IsNull("ShowOnBacklogReport"))
                                {
                                    oBacklogSchedule.IsReported = (bool)oDR["ShowOnBacklogReport"];
                                }
                            }

                            // A row with a null ViewID still creates or continues its schedule but
                            // attaches no view; this is how schedules without views arrive.
                            if (!oDR.IsNull("ViewID"))
                            {
                                BacklogView oBacklogView = new BacklogView();
                                oBacklogView.ViewID = Convert.ToInt32(oDR["ViewID"]);

                                if (!oDR.IsNull("ViewName"))
                                {
                                    oBacklogView.ViewName = Convert.ToString(oDR["ViewName"]);
                                }

                                if (!oDR.IsNull("ViewDesc"))
                                {
                                    oBacklogView.ViewDesc = Convert.ToString(oDR["ViewDesc"]);
                                }

                                oBacklogSchedule.BacklogViews.Add(oBacklogView);
                            }
                        }

                        //Add the last schedule
                        if (m_dsData.Tables["BacklogView"].Rows.Count != 0)
                            oBacklogScheduleCol.Add(oBacklogSchedule);
                    }
                }
                catch (Exception e)
                {
                    ErrorHandler oErrHandler = new ErrorHandler(e);
                    oErrHandler.ShowDialog();
                    oErrHandler.Dispose();
                }
                // Callers receive null or a list in database row order, which is the order
                // clbSchedules displays.
                return oBacklogScheduleCol;
            }
        }

        /// <summary>
        /// This Method executes a stored procedure called "GetBacklogData", which generates the data needed for the backlog report.
        /// </summary>
        /// <param name="selectedDate">last date included in the report</param>
        /// <returns>
        /// Returns List oBacklogData
        /// </returns>
        private List<BacklogData> GetBacklogData(DateTime selectedDate)
        {
            // Shares its lock with GetBacklogViewFields.
            lock (this)
            {
                SqlConnection Conn = null;
                SqlCommand Command;
                SqlDataReader DR;
                // Starts empty and is returned even when an exception occurs. In that case the
                // error is shown in a dialog and the rows read so far are returned.
                List<BacklogData> oBacklogDataCol = new List<BacklogData>();
                StringBuilder oSelectedScheduleListString = new StringBuilder();

                try
                {
                    // At least one checked schedule is required. Otherwise a warning is shown and
                    // null is returned, which PrintBacklogReport treats as nothing to print.
                    if (clbSchedules.CheckedItems.Count != 0)
                    {
                        foreach (BacklogSchedule oBacklogSchedule in clbSchedules.CheckedItems)
                        {
                            // Each attached view becomes its own entry, so a schedule with two
                            // views appears twice in the parameter, once for each view's clause
                            // set, and both entries carry the same name.
                            if (oBacklogSchedule.BacklogViews.Count != 0)
                            {
                                // Each inner list holds the five strings made by
                                // GenerateFilteredWhereClause, in the order the definition query
                                // returned the views.
                                foreach (List<string> filterValues in GetFilterValues(oBacklogSchedule.BacklogViews))
                                {
                                    oSelectedScheduleListString.Append(oBacklogSchedule.Name + ","
                                                            + filterValues[0] + ","
                                                            + filterValues[1] + ","
                                                            + filterValues[2] + ","
                                                            + filterValues[3] + ","
                                                            + filterValues[4] + ";");
                                }
                            }
                            else
                            {
                                // A schedule without views sends only its name followed by empty
                                // fields.
                                oSelectedScheduleListString.Append(oBacklogSchedule.Name + ",,,,;");
                            }
                        }

                        //Remove last semicolon
                        oSelectedScheduleListString.Remove(oSelectedScheduleListString.ToString().LastIndexOf(";"), 1);

                        // A new connection is opened here; the finally block below closes it even
                        // when the reader throws.
                        Conn = GetFENMEROConn();
                        Command = new SqlCommand("GetBacklogData", Conn);
                        // The timeout comes straight from the configuration captured in the
                        // constructor, without SetCommandTimeout's fallback.
                        Command.CommandTimeout = m_oSchConfig.CommandTimeOut;  // set the command timeout (in seconds)
                        Command.CommandType = CommandType.StoredProcedure;
                        // Example: checked A with no views and B with one view send
                        // "A,,,,;B,<from>,<fromWhere>,<join>,<where>,<summary>". The last
                        // semicolon was removed above.
                        AddParams(ref Command, "@Schedules", SqlDbType.VarChar, oSelectedScheduleListString.ToString());

                        // The last day included in the report, as built by PrintBacklogReport from
                        // GetDate.
                        AddParams(ref Command, "@SelectedDate", SqlDbType.DateTime, selectedDate);

                        // Reads one BacklogData per row. Null text columns keep the empty-string
                        // defaults, and null quantities become 0, so every quantity written to the
                        // XML is a number.
                        DR = Command.ExecuteReader();
                        while (DR.Read())
                        {
                            BacklogData oBacklogData = new BacklogData();
                            if (DR["ScheduleName"] != System.DBNull.Value)
                            {
                                oBacklogData.ScheduleName = Convert.ToString(DR["ScheduleName"]);
                            }

                            if (DR["InfoStatus"] != System.DBNull.Value)
                            {
                                // The integer is cast directly to the enum: 0 becomes Current, 1
                                // Previous, 2 MonthToDate and 3 YearToDate.
                                oBacklogData.InfoStatus = (BacklogEnum.InfoStatus)(Convert.ToInt32(DR["InfoStatus"]));
                            }

                            if (DR["Date"] != System.DBNull.Value)
                            {
                                // Kept as text, so its format decides whether GenerateBacklogXml's
                                // "01" comparison matches.
                                oBacklogData.Date = Convert.ToString(DR["Date"]);
                            }

                            if (DR["SoldQty"] != System.DBNull.Value)
                            {
                                oBacklogData.SoldQty = Convert.ToInt32(DR["SoldQty"]);
                            }
                            else
                            {
                                // Setting 0 explicitly mirrors the constructor default, so a null
                                // column and a missing value both print as 0.
                                oBacklogData.SoldQty = 0;
                            }

                            if (DR["CompletedQty"] != System.DBNull.Value)
                            {
                                oBacklogData.CompletedQty = Convert.ToInt32(DR["CompletedQty"]);
                            }
                            else
                            {
                                oBacklogData.CompletedQty = 0;
                            }

                            if (DR["ScheduledQty"] != System.DBNull.Value)
                            {
                                oBacklogData.ScheduledQty = Convert.ToInt32(DR["ScheduledQty"]);
                            }
                            else
                            {
                                oBacklogData.ScheduledQty = 0;
                            }

                            oBacklogDataCol.Add(oBacklogData);
                        }
                        // The reader is closed before the connection is closed in finally.
                        DR.Close();
                    }
                    else
                    {
                        ZALDETIABox.Show("At least one schedule needs to be checked.", "Warning", MessageBoxButtons.OK);
                        // Leaves the lock and skips the query; the finally block finds Conn still
                        // null.
                        return null;
                    }
                }
                catch (Exception e)
                {
                    ErrorHandler oErrHandler = new ErrorHandler(e);
                    oErrHandler.ShowDialog();
                    oErrHandler.Dispose();
                }
                finally
                {
                    if (Conn != null)
                    {
                        // Closes the connection opened above. Conn stays null when no schedule was
                        // checked or when the connection failed, and then there is nothing to
                        // close.
                        Conn.Close();
                    }
                }
                // The list is empty rather than null when the procedure returned no rows.
                return oBacklogDataCol;
            }
        }

        /// <summary>
        /// This method saves the selected schedule- view set into the database.
        /// </summary>
        /// <param name="iMSID">schedule ID</param>
        /// <param name="iViewID">view ID</param>
        private void SaveViewPreference(Int32 iMSID, Int32 iViewID)
        {
            // Stores one schedule-view pairing for the current user. Errors are rethrown to
            // btnAdd_Click, whose handler shows them, so nothing is added in memory when the
            // database call fails.
            SqlConnection oWTSconn = null;
            SqlCommand oFENMEROCommand = null;

            try
            {
                oWTSconn = GetFENMEROConn();
                oFENMEROCommand = new SqlCommand("SaveBacklogViewPreference", oWTSconn);
                oFENMEROCommand.CommandType = CommandType.StoredProcedure;

                // The user ID is sent as a uniqueidentifier, so the saved pairing belongs to this
                // user.
                AddParams(ref oFENMEROCommand, "@UserID", SqlDbType.UniqueIdentifier, m_oUser.UserID);
                AddParams(ref oFENMEROCommand, "@MasterScheduleID", SqlDbType.Int, iMSID);
                AddParams(ref oFENMEROCommand, "@ViewID", SqlDbType.Int, iViewID);
                SetCommandTimeout(ref oFENMEROCommand);

                // Runs before the in-memory list changes, because btnAdd_Click updates
                // BacklogViews and lvView only after this returns.
                oFENMEROCommand.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                if (oWTSconn != null)
                {
                    oWTSconn.Close();
                    oWTSconn.Dispose();
                }
            }
        }

        /// <summary>
        /// Removes one view from the schedule currently selected in clbSchedules. The schedule
        /// comes from that selection, not from a parameter, so this must be called while the owning
        /// schedule is selected, as btnRemove_Click does.
        /// </summary>
        private void DeleteViewPreference(Int32 iViewID)
        {
            SqlConnection oWTSconn = null;
            SqlCommand oFENMEROCommand = null;

            try
            {
                oWTSconn = GetFENMEROConn();
                oFENMEROCommand = new SqlCommand("DeleteBacklogViewPreference", oWTSconn);
                oFENMEROCommand.CommandType = CommandType.StoredProcedure;

                AddParams(ref oFENMEROCommand, "@ViewID", SqlDbType.Int, iViewID);
                // A null SelectedItem makes this cast and member access throw, and the exception
                // reaches btnRemove_Click's handler.
                AddParams(ref oFENMEROCommand, "@MasterScheduleID", SqlDbType.Int, ((BacklogSchedule)this.clbSchedules.SelectedItem).MSID);
                SetCommandTimeout(ref oFENMEROCommand);
                oFENMEROCommand.ExecuteNonQuery();
            }
            catch (Exception)
            {
                // Rethrown so btnRemove_Click skips the in-memory removal when the database call
                // failed.
                throw;
            }
            finally
            {
                if (oWTSconn != null)
                {
                    oWTSconn.Close();
                    oWTSconn.Dispose();
                }
            }
        }

        /// <summary>
        /// Turns a schedule's views into SQL clause sets. All definitions are fetched in one call
        /// by a comma-separated ID list, then GenerateFilteredWhereClause runs on each returned
        /// definition. The result holds one five-string list per returned row, and errors propagate
        /// to GetBacklogData's handler.
        /// </summary>
        private List<List<string>> GetFilterValues(List<BacklogView> backlogViews)
        {
            StringBuilder oSW = new StringBuilder();
            SqlCommand oCommand;
            SqlDataReader oDR;

            // One BaseView serves every row; SetDefinition is called with each row's XML before
            // its clauses are built from it.
            BaseView oView = new BaseView();
            List<string> oFilteredSqlClausesCol = new List<string>();
            List<List<string>> oFilteredSqlClauses = new List<List<string>>();

            // Opened outside the try, so a failure to connect propagates directly. Once it is
            // open, the finally block closes it.
            SqlConnection oWTSconn = GetFENMEROConn();
            try
            {
                foreach (BacklogView oBacklogView in backlogViews)
                {
                    // Builds an ID list such as "12,15,7". Callers pass a nonempty list: with
                    // none, LastIndexOf returns -1 and Remove throws to the caller.
                    oSW.Append(oBacklogView.ViewID.ToString() + ",");
                }
                //remove last comma
                oSW.Remove(oSW.ToString().LastIndexOf(","), 1);

                // One call covers all the schedule's views, rather than one call per view.
                oCommand = new SqlCommand("GetViewDefinitionXml", oWTSconn);
                oCommand.CommandTimeout = m_oSchConfig.CommandTimeOut;  // set the command timeout (in seconds)
                oCommand.CommandType = CommandType.StoredProcedure;
                AddParams(ref oCommand, "@ViewIDs", SqlDbType.VarChar, oSW.ToString());
                oDR = oCommand.ExecuteReader();

                while (oDR.Read())
                {
                    if (oDR["DefinitionXml"] != System.DBNull.Value)
                    {
                        oView.SetDefinition(Convert.ToString(oDR["DefinitionXml"]));

                        // The same object is handled through IView, so the row's Name can be set;
                        // GenerateFilteredWhereClause puts that name at the start of the filter
                        // summary.
                        IView oViewObject = oView;
                        if (oDR["Name"] != System.DBNull.Value)
                        {
                            oViewObject.Name = Convert.ToString(oDR["Name"]);
                        }

                        oFilteredSqlClausesCol = GenerateFilteredWhereClause(oViewObject);
                    }

                    // Adds one clause list per returned row, in the order the procedure returns
                    // them.
                    oFilteredSqlClauses.Add(oFilteredSqlClausesCol);
                }
                oDR.Close();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                oWTSconn.Close();
            }
            return oFilteredSqlClauses;
        }

        /// <summary>
        /// Builds five strings from one view's filtered fields: joins that hang off Q and LI,
        /// filter conditions on those tables, joins that hang off ASeq, MS, PSeq and WO, filter
        /// conditions on that second group, and readable filter text. Fields without filters add
        /// nothing. Q, LI, MS and ASeq are referred to but never joined here, so the query the
        /// fragments go into must define them.
        /// </summary>
        private List<string> GenerateFilteredWhereClause(IView View)
        {
            StringBuilder sbWhereClauseFrom = new StringBuilder();
            StringBuilder sbWhereClauseJoin = new StringBuilder();
            ViewField oViewField = null;
            string sSqlClause = string.Empty;
            string sSqlJoin1 = string.Empty;
            string sSqlJoin2 = string.Empty;
            string sSqlTableAlias1 = string.Empty;
            string sSqlTableAlias2 = string.Empty;
            string sSqlWhere = string.Empty;
            string sSqlFromWhere = string.Empty;
            string sSqlWhere2 = string.Empty;
            string sbSqlAssemInstrWhereClaus = string.Empty;
            string sbSqlPartInstrWhereClaus = string.Empty;
            // Numbers the instruction aliases. Each filtered instruction field increments the
            // counter, so the first field uses AInstr1 and the next AInstr2; the part counter
            // works the same way.
            Int32 iViewAssemblyInstruction = 1;
            Int32 iViewPartInstruction = 1;
            StringBuilder sbViewFilters = new StringBuilder();
            string _sbViewFilters = string.Empty;

            // Each flag records that a table had a filter; after the loop the flags decide which
            // joins are appended and in what order.
            bool exist_assemblyColumns = false;
            bool exist_assemblyInstructionColumns = false;
            bool exist_batchColumns = false;
            bool exist_clientColumns = false;
            bool exist_partColumns = false;
            bool exist_partInstructionColumns = false;
            bool exist_partSequenceColumns = false;
            bool exist_shipmentColumns = false;
            bool exist_workorderGroupColumns = false;
            bool exist_InternalshipmentColumns = false;
            bool exist_shippingMethodColumns = false;
            bool exist_shippingZoneColumns = false;
            bool filtersExist = false;
            List<string> oFilteredSqlClausesCol = new List<string>();

            // The summary starts like " 'Open Orders' - Filter: ", and each condition is appended
            // to it followed by " AND ".
            sbViewFilters.Append(" '" + View.Name + "' - Filter: ");

            for (int i = 0; i < View.Fields.Count; i++)
            {
                oViewField = View.Fields[i];
                // DBColumnName becomes the column after the table alias; BackendName serves as the
                // instruction Name and as summary text.
                sSqlClause = oViewField.DBColumnName;
                sSqlWhere = oViewField.BackendName;
                // The instruction join strings are reset for each field.
                sSqlJoin1 = string.Empty;
                sSqlJoin2 = string.Empty;

                // Each case prefixes the column with the alias its join uses and picks the string
                // to extend. Tables joined through sbWhereClauseJoin get their conditions in
                // sSqlWhere2; tables joined through sbWhereClauseFrom get theirs in sSqlFromWhere.
                switch (oViewField.DBTable)
                {
                    // Assembly
                    case ViewFieldDBTable.Assembly:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_assemblyColumns = true;
                            // The Assm alias matches the Assemblies join added after the loop when
                            // exist_assemblyColumns is set.
                            m_oDataAccess.GenerateFilterClause(oViewField, "Assm." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Assembly Instruction
                    case ViewFieldDBTable.AssemblyInstruction:
                        if (oViewField.Filters.Count > 0)
                        {
                            // Instructions are stored as name and value rows: BackendName selects
                            // the instruction Name, and the field's filter applies to
                            // InstructionValue.
                            if (exist_assemblyInstructionColumns == true)
                            {
                                // A later instruction filter joins another copy of the table under
                                // the next numbered alias on the same AssemblyID, so the assembly
                                // must also have this named instruction matching its filter.
                                // Single quotes are doubled so the name stays one SQL literal.
                                sSqlJoin1 += " INNER JOIN dbo.AssemblyInstructions AInstr" + iViewAssemblyInstruction.ToString() + " ON (AInstr" + iViewAssemblyInstruction.ToString() + ".AssemblyID = AInstr1.AssemblyID AND";
                                sSqlJoin1 += " AInstr" + iViewAssemblyInstruction.ToString() + ".Name = '" + sSqlWhere.Replace("'", "''") + "' ";
                                m_oDataAccess.GenerateFilterClause(oViewField, "AInstr" + iViewAssemblyInstruction.ToString() + ".InstructionValue", ref sSqlJoin1);
                                sSqlJoin1 = sSqlJoin1 + ")";

                                sbViewFilters.Append("(" + sSqlWhere + oViewField.Filters[0].ToString() + ") AND ");
                            }
                            else
                            {
                                // The first instruction filter becomes the WHERE condition of the
                                // AInstr1 subquery assembled after the loop.
                                sSqlTableAlias1 += " AInstr1.Name = '" + sSqlWhere.Replace("'", "''") + "' ";
                                m_oDataAccess.GenerateFilterClause(oViewField, "AInstr1.InstructionValue", ref sSqlTableAlias1);
                                sbViewFilters.Append("(" + sSqlWhere + oViewField.Filters[0].ToString() + ") AND ");
                            }
                            exist_assemblyInstructionColumns = true;
                            iViewAssemblyInstruction = iViewAssemblyInstruction + 1;

                            filtersExist = true;
                        }
                        break;
                    // Assembly Sequence
                    case ViewFieldDBTable.AssemblySequence:
                        if (oViewField.Filters.Count > 0)
                        {
                            // ASeq and ATMS set no join flag; their aliases must already exist in
                            // the surrounding query.
                            m_oDataAccess.GenerateFilterClause(oViewField, "ASeq." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");

                            filtersExist = true;
                        }
                        break;
                    // Auto Transmit Machine
                    case ViewFieldDBTable.AssemblyToMasterSchedule:
                        if (oViewField.Filters.Count > 0)
                        {
                            m_oDataAccess.GenerateFilterClause(oViewField, "ATMS." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");

                            filtersExist = true;
                        }
                        break;
                    // Batch
                    case ViewFieldDBTable.Batch:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_batchColumns = true;
                            m_oDataAccess.GenerateFilterClause(oViewField, "Batch." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Client
                    case ViewFieldDBTable.Clients:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_clientColumns = true;
                            // Client conditions go into sSqlFromWhere, and the matching Clients
                            // join on Q is added to sbWhereClauseFrom after the loop.
                            m_oDataAccess.GenerateFilterClause(oViewField, "C." + sSqlClause, ref sSqlFromWhere);
                            sbViewFilters.Append(sSqlFromWhere + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Line Item Master
                    case ViewFieldDBTable.LineItemMaster:
                        if (oViewField.Filters.Count > 0)
                        {
                            // LIM and LI set no join flag either, so the surrounding query must
                            // provide those aliases.
                            m_oDataAccess.GenerateFilterClause(oViewField, "LIM." + sSqlClause, ref sSqlFromWhere);
                            sbViewFilters.Append(sSqlFromWhere + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Line Item
                    case ViewFieldDBTable.LineItems:
                        if (oViewField.Filters.Count > 0)
                        {
                            m_oDataAccess.GenerateFilterClause(oViewField, "LI." + sSqlClause, ref sSqlFromWhere);
                            sbViewFilters.Append(sSqlFromWhere + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Part
                    case ViewFieldDBTable.Part:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_partColumns = true;
                            m_oDataAccess.GenerateFilterClause(oViewField, "P." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Part Instruction
                    case ViewFieldDBTable.PartInstruction:
                        if (oViewField.Filters.Count > 0)
                        {
                            // Uses the same scheme as assembly instructions, keyed on PartID, with
                            // the aliases PInstr1, PInstr2 and so on.
                            if (exist_partInstructionColumns == true)
                            {
                                sSqlJoin2 += " INNER JOIN dbo.PartInstructions PInstr" + iViewPartInstruction.ToString() + " ON (PInstr" + iViewPartInstruction.ToString() + ".PartID = PInstr1.PartID AND";
                                sSqlJoin2 += " PInstr" + iViewPartInstruction.ToString() + ".Name = '" + sSqlWhere.Replace("'", "''") + "' ";
                                m_oDataAccess.GenerateFilterClause(oViewField, "PInstr" + iViewPartInstruction.ToString() + ".InstructionValue", ref sSqlJoin2);
                                sSqlJoin2 = sSqlJoin2 + ")";

                                sbViewFilters.Append("(" + sSqlWhere + oViewField.Filters[0].ToString() + ") AND ");
                            }
                            else
                            {
                                sSqlTableAlias2 += " PInstr1.Name = '" + sSqlWhere.Replace("'", "''") + "' ";
                                m_oDataAccess.GenerateFilterClause(oViewField, "PInstr1.InstructionValue", ref sSqlTableAlias2);
                                sbViewFilters.Append("(" + sSqlWhere + oViewField.Filters[0].ToString() + ") AND ");
                            }
                            exist_partInstructionColumns = true;
                            iViewPartInstruction = iViewPartInstruction + 1;

                            filtersExist = true;
                        }
                        break;
                    // Part Sequence
                    case ViewFieldDBTable.PartSequence:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_partSequenceColumns = true;
                            m_oDataAccess.GenerateFilterClause(oViewField, "PSeq." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Quote
                    case ViewFieldDBTable.Quotes:
                        if (oViewField.Filters.Count > 0)
                        {
                            // Filters on ContactName and QuoteHeaderComp add no condition and no
                            // summary text, and they do not set filtersExist.
                            if (sSqlClause != "ContactName" && sSqlClause != "QuoteHeaderComp")
                            {
                                m_oDataAccess.GenerateFilterClause(oViewField, "Q." + sSqlClause, ref sSqlFromWhere);
                                sbViewFilters.Append(sSqlFromWhere + " AND ");
                                filtersExist = true;
                            }
                        }
                        break;
                    // Shipment
                    case ViewFieldDBTable.Shipments:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_shipmentColumns = true;
                            // The driver name is filtered by its BackendName as it stands, without
                            // the Shp prefix; other shipment columns use the Shp alias.
                            if (oViewField.BackendName == "ShipmentDriverName")
                            {
                                m_oDataAccess.GenerateFilterClause(oViewField, oViewField.BackendName, ref sSqlWhere2);
                            }
                            else
                            {
                                m_oDataAccess.GenerateFilterClause(oViewField, "Shp." + sSqlClause, ref sSqlWhere2);
                            }
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // InternalShipment
                    case ViewFieldDBTable.InternalShipments:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_InternalshipmentColumns = true;
                            // Follows the same rule as regular shipments: the driver name goes
                            // unprefixed, and the other columns use the IntShp alias.
                            if (oViewField.BackendName == "InternalShipmentDriverName")
                            {
                                m_oDataAccess.GenerateFilterClause(oViewField, oViewField.BackendName, ref sSqlWhere2);
                            }
                            else
                            {
                                m_oDataAccess.GenerateFilterClause(oViewField, "IntShp." + sSqlClause, ref sSqlWhere2);
                            }
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Work Order Group
                    case ViewFieldDBTable.WorkOrderGroup:
                        if (oViewField.Filters.Count > 0)
                        {
                            exist_workorderGroupColumns = true;
                            m_oDataAccess.GenerateFilterClause(oViewField, "WOG." + sSqlClause, ref sSqlWhere2);
                            sbViewFilters.Append(sSqlWhere2 + " AND ");
                            filtersExist = true;
                        }
                        break;
                    // Work Order
                    case ViewFieldDBTable.WorkOrders:
                        if (oViewField.Filters.Count > 0)
                        {
                            // Shipping method and zone conditions target the lookup tables' Name
                            // columns and go into sSqlFromWhere, because their joins are placed in
                            // sbWhereClauseFrom.
                            if (oViewField.BackendName == "WOShippingMethod")
                            {
                                if (oViewField.Filters.Count > 0)
                                    exist_shippingMethodColumns = true;

                                m_oDataAccess.GenerateFilterClause(oViewField, "ShippingMethod.Name", ref sSqlFromWhere);
                                sbViewFilters.Append(sSqlFromWhere + " AND ");
                            }/****************** ShippingZone JOIN ******************/
                            else if (oViewField.BackendName == "WOShippingZone")
                            {
                                if (oViewField.Filters.Count > 0)
                                    exist_shippingZoneColumns = true;

                                m_oDataAccess.GenerateFilterClause(oViewField, "ShippingZone.Name", ref sSqlFromWhere);
                                sbViewFilters.Append(sSqlFromWhere + " AND ");
                            }
                            else
                            {
                                // Other work order columns use the WO alias and go into
                                // sSqlWhere2.
                                m_oDataAccess.GenerateFilterClause(oViewField, "WO." + sSqlClause, ref sSqlWhere2);
                                sbViewFilters.Append(sSqlWhere2 + " AND ");
                            }
                            filtersExist = true;
                        }
                        break;
                    default:
                        break;
                }
            }

            if (exist_assemblyColumns)
            {
                // Joins are appended in a fixed order, so each one follows any join its ON clause
                // refers to, for example PSeq before the PInstr subquery and WOG before the
                // Shipments joins.
                sbWhereClauseJoin.Append(" INNER JOIN dbo.Assemblies Assm ON Assm.AssemblyID = ASeq.AssemblyID");
            }

            if (exist_assemblyInstructionColumns)
            {
                // The subquery yields the assemblies whose AInstr1 row passes the first
                // instruction filter and whose joined instruction rows pass theirs; it is joined
                // back on ASeq.AssemblyID.
                sbSqlAssemInstrWhereClaus += " SELECT AInstr1.AssemblyID";
                sbSqlAssemInstrWhereClaus += " FROM dbo.AssemblyInstructions AInstr1 ";
                if (sSqlJoin1 != string.Empty)
                {
                    sbSqlAssemInstrWhereClaus += sSqlJoin1;
                }
                sbSqlAssemInstrWhereClaus += " WHERE" + sSqlTableAlias1;
                sbWhereClauseJoin.Append(" INNER JOIN (" + sbSqlAssemInstrWhereClaus + ") AInstr ON AInstr.AssemblyID = ASeq.AssemblyID");
            }

            if (exist_batchColumns)
            {
                // Batches hang off the master schedule alias MS, not off the assembly.
                sbWhereClauseJoin.Append(" INNER JOIN dbo.Batches Batch ON Batch.MasterScheduleID = MS.MasterScheduleID");
            }

            if (exist_clientColumns)
            {
                sbWhereClauseFrom.Append(" INNER JOIN dbo.Clients C ON C.ClientID = Q.ClientID");
            }

            // The WorkOrders join from LI is added only for shipping method or zone filters, ahead
            // of the lookup joins that refer to WO.
            if (exist_shippingMethodColumns || exist_shippingZoneColumns)
            {
                sbWhereClauseFrom.Append(" INNER JOIN dbo.WorkOrders WO ON WO.LineItemID = LI.LineItemID ");

                if (exist_shippingMethodColumns)
                {
                    sbWhereClauseFrom.Append(" INNER JOIN dbo.ShippingMethods ShippingMethod ON ShippingMethod.ShippingMethodID = WO.ShippingMethodID");
                }/****************** ShippingZone JOIN ******************/
                if (exist_shippingZoneColumns)
                {
                    sbWhereClauseFrom.Append(" INNER JOIN dbo.ShippingZone ShippingZone ON ShippingZone.ShippingZoneID = WO.ShippingZoneID");
                }
            }

            if (exist_partColumns)
            {
                sbWhereClauseJoin.Append(" INNER JOIN dbo.Parts P ON P.ParentAssmID = ASeq.AssemblyID");
            }

            // Part instructions are matched through PSeq.PartID, so a part instruction filter on
            // its own also adds the PartSequences join.
            if (exist_partSequenceColumns || exist_partInstructionColumns)
            {
                sbWhereClauseJoin.Append(" INNER JOIN dbo.PartSequences PSeq ON PSeq.AssemblySequenceID = ASeq.AssemblySequenceID");

                if (exist_partInstructionColumns)
                {
                    sbSqlPartInstrWhereClaus += " SELECT PInstr1.PartID";
                    sbSqlPartInstrWhereClaus += " FROM dbo.PartInstructions PInstr1 ";

                    if (sSqlJoin2 != string.Empty)
                    {
                        sbSqlPartInstrWhereClaus += sSqlJoin2;
                    }
                    sbSqlPartInstrWhereClaus += " WHERE" + sSqlTableAlias2;
                    sbWhereClauseJoin.Append(" INNER JOIN (" + sbSqlPartInstrWhereClaus + ") PInstr ON PInstr.PartID = PSeq.PartID");
                }
            }

            // Shipments are reached through WOG.ShipmentID, so shipment filters also add the
            // WorkOrderGroups join. Regular and internal shipments both join Shipments and differ
            // only in whether InternalShipmentStatus is null.
            if (exist_workorderGroupColumns || exist_shipmentColumns || exist_InternalshipmentColumns)
            {
                sbWhereClauseJoin.Append(" INNER JOIN dbo.WorkOrderGroups WOG ON WOG.WorkOrderGroupID = WO.WorkOrderGroupID");

                if (exist_shipmentColumns)
                {
                    sbWhereClauseJoin.Append(" INNER JOIN dbo.Shipments Shp ON Shp.ShipmentID = WOG.ShipmentID AND Shp.InternalShipmentStatus IS NULL");
                }

                if (exist_InternalshipmentColumns)
                {
                    sbWhereClauseJoin.Append(" INNER JOIN dbo.Shipments IntShp ON IntShp.ShipmentID = WOG.ShipmentID AND IntShp.InternalShipmentStatus IS NOT NULL");
                }
            }

            // The order of these entries must match the fields GetBacklogData writes after the
            // schedule name.
            oFilteredSqlClausesCol.Add(sbWhereClauseFrom.ToString());
            oFilteredSqlClausesCol.Add(sSqlFromWhere);
            oFilteredSqlClausesCol.Add(sbWhereClauseJoin.ToString());
            oFilteredSqlClausesCol.Add(sSqlWhere2);

            //Remove last And from the FilterValues string
            if (filtersExist)
                _sbViewFilters = sbViewFilters.Remove(sbViewFilters.ToString().LastIndexOf(" AND "), 5).ToString();
            else
                _sbViewFilters = sbViewFilters.Append(" None").ToString();

            //Add the text of the filters used for this view
            oFilteredSqlClausesCol.Add(_sbViewFilters);

            // With filters, the text ends in " AND " and that last 5-character separator is cut
            // off. Without filters it reads " 'Open Orders' - Filter:  None".
            return oFilteredSqlClausesCol;
        }

        /// <summary>
        /// This method returns a correct date base on the Month and Year provided. CAVEAT: cbxMonth.SelectedIndex starts with 0
        /// </summary>
        /// <param name="monthIndex">cbxMonth Selected Index</param>
        /// <param name="year">selected year</param>
        /// <returns>DateTime</returns>
        private DateTime GetDate(Int32 monthIndex, Int32 year)
        {
            //The current month returns today's date
            if (DateTime.Today.Month == monthIndex + 1 && DateTime.Today.Year == year)
            {
                // The month in progress ends at today rather than at the month's last day.
                return DateTime.Today;
            }

            // Otherwise the result is the month's last day, built as an M/d/yyyy string and parsed
            // with the invariant culture, which reads the month first. For example, monthIndex 1
            // in a leap year gives "2/29/<year>" and monthIndex 10 gives "11/30/<year>".
            return System.Convert.ToDateTime(Convert.ToString(monthIndex + 1) + "/" + Convert.ToString(DateTime.DaysInMonth(year, monthIndex + 1)) + "/" + year.ToString(), CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Runs the print path in order: choose the XML path, fetch the data, write the XML, gather
        /// the Backlog report definitions, show the chooser wired to reporting logic that reads
        /// that XML, then delete the file. Errors are shown in a dialog, and finally restores the
        /// cursor.
        /// </summary>
        private void PrintBacklogReport()
        {
            this.Cursor = Cursors.WaitCursor;
            try
            {
                string reportDataDefinitionFolder = string.Empty;
	            // In a terminal session with a shared application folder, the file goes to the
	            // terminal server database directory; otherwise it is written next to this
	            // assembly's file.
	            if (m_oSchConfig.SharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
                {
				    reportDataDefinitionFolder = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + "BacklogReport.xml";
                }
                else
                {
                    string executingAssemblyPath = typeof(FormBacklogReport).Assembly.Location;
                    // Takes the directory part of the assembly location up to its last separator
                    // and appends the file name.
                    reportDataDefinitionFolder = executingAssemblyPath.Substring(0, executingAssemblyPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)) + "\\" + "BacklogReport.xml"; 
                }

	            List<BacklogData> oBacklogDataCol = new List<BacklogData>();
                // SelectedIndex equals the month number minus one because of the enum order, which
                // is the form GetDate expects.
                DateTime selectedDate = GetDate(cbxMonth.SelectedIndex, Convert.ToInt32(nudYear.Value));

                // Rebuilds the date through an invariant M/d/yyyy parse; the result is
                // selectedDate's calendar date at midnight.
                oBacklogDataCol = GetBacklogData(System.Convert.ToDateTime(Convert.ToString(selectedDate.Month) + "/" + Convert.ToString(selectedDate.Day) + "/" + Convert.ToString(selectedDate.Year), CultureInfo.InvariantCulture));

                // Null (no schedule checked) or an empty result means no file is written and no
                // chooser is shown.
                if (oBacklogDataCol != null && oBacklogDataCol.Count != 0)
                {
                    GenerateBacklogXml(selectedDate, oBacklogDataCol, reportDataDefinitionFolder);

                    System.Collections.ArrayList activeReports;
                    System.Collections.ArrayList activeReportsCol = new ArrayList();
                    bool hasReportAD = false;
                    bool hasReportSpecific = false;

                    // Default reports and the user's schedule reports are merged into one list;
                    // each GetReportAndSubReports call sets its ref flag to say whether it found a
                    // report.
                    activeReports = m_oDataAccess.GetAllScheduleDefaultActiveReports(m_oUser, SchedulerActiveReportTypes.Backlog);
                    activeReportsCol = ViewReporting.GetReportAndSubReports(activeReports, ref hasReportAD, SchedulerActiveReportTypes.Backlog);

                    activeReports = m_oDataAccess.GetAllScheduleActiveReports(true, m_oUser, SchedulerActiveReportTypes.Backlog);
                    activeReportsCol.AddRange(ViewReporting.GetReportAndSubReports(activeReports, ref hasReportSpecific, SchedulerActiveReportTypes.Backlog));

                    if (hasReportAD || hasReportSpecific)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        ReportingLogic oReporting = new ReportingLogic(m_oDataAccess, null, m_oSchConfig, activeReportsCol, null);
                        // The chooser's print and view events go to ReportingLogic methods whose
                        // DataSourcePath is the XML file written above.
                        oReporting.DataSourcePath = reportDataDefinitionFolder;

                        ReportChooser oReportChooser = new ReportChooser(activeReportsCol);
                        oReportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(oReporting.PrintReportsWithoutCreatingData);
                        oReportChooser.ViewReport += new ReportChooser.OnViewReportHandler(oReporting.ViewReportWithoutCreatingData);
                        // The wait cursor is removed before the modal chooser opens, so the user
                        // is not shown a busy pointer while choosing.
                        this.Cursor = Cursors.Default;//hide the wait cursor before showing the report chooser
                        oReportChooser.ShowDialog(this);
                        oReportChooser.Close();
                        oReportChooser.Dispose();
                    }
                    else
                    {
                        ZALDETIABox.Show("Could not find a Backlog report; check Setup->Reports to make sure that you have one defined.", "Error", MessageBoxButtons.OK);
                    }

	                // The file is deleted only after the chooser has closed, and only in this
	                // branch, where it was written.
	                if (System.IO.File.Exists(reportDataDefinitionFolder))
	                {
		                System.IO.File.Delete(reportDataDefinitionFolder);
                        //File created for reporting should be deleted
	                }
                }
            }
            catch (System.Exception oError)
            {
                ErrorHandler oError2 = new ErrorHandler(oError);
                oError2.ShowDialog();
                oError2.Dispose();
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// This method create the xml to be used when the print/review button is clicked.
        /// </summary>
        private void GenerateBacklogXml(DateTime selectedDate, List<BacklogData> backlogData, string Path)
        {
            // isCurrMonthRec turns false once a schedule's Days element is open, so the next
            // Previous row must close it. isAlreadyAddedDay1 turns true once the current schedule
            // has a Day. isAlreadyCurrMonth is true between a YearToDate row and the first Current
            // row.
            bool isCurrMonthRec     = true;
            bool isAlreadyAddedDay1 = false;
            bool isAlreadyCurrMonth = false;
            XmlTextWriter oXmlWriter = null;
            try
            {
                // Creates or overwrites the file at Path.
                oXmlWriter = new XmlTextWriter(Path, null);
                oXmlWriter.Formatting = Formatting.Indented;

                // The output is BacklogReport holding LastDateIncluded and Schedules. Each
                // Schedule holds ScheduleName, the prior, month-to-date and year-to-date
                // quantities, then Days, made of Day elements with Date, SoldQty, CompletedQty and
                // ScheduledQty.
                oXmlWriter.WriteStartElement("BacklogReport");
                    oXmlWriter.WriteStartElement("LastDateIncluded");
                        // Formatted as a short date in the current culture.
                        oXmlWriter.WriteString(selectedDate.ToShortDateString());
                    oXmlWriter.WriteEndElement();

                    oXmlWriter.WriteStartElement("Schedules");

                        foreach (BacklogData backlog in backlogData)
                        {
                            // Rows are expected per schedule in the order Previous, MonthToDate,
                            // YearToDate, then the Current day rows. A Previous row starts each
                            // schedule, so schedule A's Days stay open until schedule B's Previous
                            // row closes them.
                            if (backlog.InfoStatus.Equals(BacklogEnum.InfoStatus.Previous))
                            {
                                //adding Day = 1 to all schedules that don't have that record previously
                                if (isCurrMonthRec == false)
                                {
                                    // A schedule that reached its next Previous row without any
                                    // day row gets a zero Day 01, so every Days element holds at
                                    // least one Day.
                                    if (!isAlreadyAddedDay1)
                                    {
                                        oXmlWriter.WriteStartElement("Day");
                                            oXmlWriter.WriteStartElement("Date");
                                                oXmlWriter.WriteString("01");
                                            oXmlWriter.WriteEndElement();
                                            oXmlWriter.WriteStartElement("SoldQty");
                                                oXmlWriter.WriteString("0");
                                            oXmlWriter.WriteEndElement();
                                            oXmlWriter.WriteStartElement("CompletedQty");
                                                oXmlWriter.WriteString("0");
                                            oXmlWriter.WriteEndElement();
                                            oXmlWriter.WriteStartElement("ScheduledQty");
                                                oXmlWriter.WriteString("0");
                                            oXmlWriter.WriteEndElement();
                                        oXmlWriter.WriteEndElement();
                                    }
                                    //End the Days tag then the Schedule
                                    oXmlWriter.WriteEndElement();
                                    oXmlWriter.WriteEndElement();
                                }

                                // This Schedule element stays open across the MonthToDate,
                                // YearToDate and day rows that follow, until the next Previous row
                                // or the end of the data.
                                oXmlWriter.WriteStartElement("Schedule");
                                    //add schedule
                                    oXmlWriter.WriteStartElement("ScheduleName");
                                        oXmlWriter.WriteString(backlog.ScheduleName);
                                    oXmlWriter.WriteEndElement();

                                    //add last year qty
                                    oXmlWriter.WriteStartElement("PriorSoldQty");
                                        oXmlWriter.WriteString(Convert.ToString(backlog.SoldQty));
                                    oXmlWriter.WriteEndElement();

                                    oXmlWriter.WriteStartElement("PriorCompletedQty");
                                        oXmlWriter.WriteString(Convert.ToString(backlog.CompletedQty));
                                    oXmlWriter.WriteEndElement();

                                //reset var to false for the next schedule
                                isAlreadyAddedDay1 = false;
                            }
                            else if (backlog.InfoStatus.Equals(BacklogEnum.InfoStatus.MonthToDate))
                            {
                                oXmlWriter.WriteStartElement("MonthToDateSoldQty");
                                    oXmlWriter.WriteString(Convert.ToString(backlog.SoldQty));
                                oXmlWriter.WriteEndElement();

                                oXmlWriter.WriteStartElement("MonthToDateCompletedQty");
                                    oXmlWriter.WriteString(Convert.ToString(backlog.CompletedQty));
                                oXmlWriter.WriteEndElement();

                            }
                            else if (backlog.InfoStatus.Equals(BacklogEnum.InfoStatus.YearToDate))
                            {
                                oXmlWriter.WriteStartElement("YearToDateSoldQty");
                                    oXmlWriter.WriteString(Convert.ToString(backlog.SoldQty));
                                oXmlWriter.WriteEndElement();

                                oXmlWriter.WriteStartElement("YearToDateCompletedQty");
                                    oXmlWriter.WriteString(Convert.ToString(backlog.CompletedQty));
                                oXmlWriter.WriteEndElement();

                                //Add the day records on this condition
                                oXmlWriter.WriteStartElement("Days");
                                // Days is opened here and closed either when the next schedule
                                // starts or after the loop.
                                isCurrMonthRec = false;

                                isAlreadyCurrMonth = true;
                            }
                            else
                            {
                                if (isAlreadyCurrMonth)
                                {
                                    // If the first day row is not day 01, a zero Day 01 goes
                                    // before it, so every schedule's Days starts on day 01. For
                                    // example, a first row dated "05" produces Day 01 with zeros
                                    // and then Day 05. The comparison is textual, so "1" would not
                                    // match.
                                    if (backlog.Date != "01")
                                    {
                                        oXmlWriter.WriteStartElement("Day");
                                            oXmlWriter.WriteStartElement("Date");
                                                oXmlWriter.WriteString("01");
                                            oXmlWriter.WriteEndElement();
                                            oXmlWriter.WriteStartElement("SoldQty");
                                                oXmlWriter.WriteString("0");
                                            oXmlWriter.WriteEndElement();
                                            oXmlWriter.WriteStartElement("CompletedQty");
                                                oXmlWriter.WriteString("0");
                                            oXmlWriter.WriteEndElement();
                                            oXmlWriter.WriteStartElement("ScheduledQty");
                                                oXmlWriter.WriteString("0");
                                            oXmlWriter.WriteEndElement();
                                        oXmlWriter.WriteEndElement();	
                                    }
                                    //Check if it is already added
                                    isAlreadyCurrMonth = false;
                                }

                                //Current information
                                oXmlWriter.WriteStartElement("Day");
                                    //add day
                                    oXmlWriter.WriteStartElement("Date");
                                        // The date text is written exactly as the procedure
                                        // returned it.
                                        oXmlWriter.WriteString(backlog.Date);
                                    oXmlWriter.WriteEndElement();
                                    //add sold and completed qty
                                    oXmlWriter.WriteStartElement("SoldQty");
                                        oXmlWriter.WriteString(Convert.ToString(backlog.SoldQty));
                                    oXmlWriter.WriteEndElement();
                                    oXmlWriter.WriteStartElement("CompletedQty");
                                        oXmlWriter.WriteString(Convert.ToString(backlog.CompletedQty));
                                    oXmlWriter.WriteEndElement();
                                    //add sched qty
                                    oXmlWriter.WriteStartElement("ScheduledQty");
                                        // Only day rows carry ScheduledQty; the Previous,
                                        // MonthToDate and YearToDate rows write sold and completed
                                        // quantities only.
                                        oXmlWriter.WriteString(Convert.ToString(backlog.ScheduledQty));
                                    oXmlWriter.WriteEndElement();
                                oXmlWriter.WriteEndElement();

                                //Set this var to True, indicating there is atleast 1 day record for this schedule
                                isAlreadyAddedDay1 = true;
                            }
                        }

                        //Adding a day to the last schedule if it has none
                        if (!isAlreadyAddedDay1)
                        {
                            // This mirrors the zero placeholder used when a new schedule starts,
                            // applied here to the last schedule.
                            oXmlWriter.WriteStartElement("Day");
                                oXmlWriter.WriteStartElement("Date");
                                    oXmlWriter.WriteString("01");
                                oXmlWriter.WriteEndElement();
                                oXmlWriter.WriteStartElement("SoldQty");
                                    oXmlWriter.WriteString("0");
                                oXmlWriter.WriteEndElement();
                                oXmlWriter.WriteStartElement("CompletedQty");
                                    oXmlWriter.WriteString("0");
                                oXmlWriter.WriteEndElement();
                                oXmlWriter.WriteStartElement("ScheduledQty");
                                    oXmlWriter.WriteString("0");
                                oXmlWriter.WriteEndElement();
                            oXmlWriter.WriteEndElement();
                        }
                        //End the Days and Schedule tag
                        oXmlWriter.WriteEndElement();
                        oXmlWriter.WriteEndElement();
                    // This call and the next one close Schedules and BacklogReport, after the last
                    // schedule's Days and Schedule have been closed.
                    oXmlWriter.WriteEndElement();
                oXmlWriter.WriteEndElement();
                
                oXmlWriter.Flush();
                oXmlWriter.Close();
                // Nulled after closing so the finally block does not close it again; after an
                // exception, finally closes the writer and the exception goes on to
                // PrintBacklogReport.
                oXmlWriter = null;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                if (oXmlWriter != null)
                    oXmlWriter.Close();
            }
        }
        #endregion

        #region Protected/Private Methods

        /// <summary>
        /// Returns an open connection built from the configuration's connection string; the caller
        /// owns it and must close it.
        /// </summary>
        protected SqlConnection GetFENMEROConn()
        {
            SqlConnection oWTSconn = new SqlConnection();
            oWTSconn.ConnectionString = m_oDataAccess.SchedulerConfiguration.FENMEROConnectionString;
            oWTSconn.Open();

            return oWTSconn;
        }

        /// <summary>
        /// This method adds the parameters to the SQL Command parameter given
        /// </summary>
        private void AddParams(ref SqlCommand Command, string PropertyName,
                                        SqlDbType Type, object Value)
        {
            // Adds a typed parameter, then looks it up by name to assign the value.
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        private void SetCommandTimeout(ref SqlCommand oCommand)
        {
            // Without a configuration the timeout falls back to 600 seconds.
            if (m_oDataAccess.SchedulerConfiguration != null)
                oCommand.CommandTimeout = m_oDataAccess.SchedulerConfiguration.CommandTimeOut;  // set the command timeout (in seconds)
            else
                oCommand.CommandTimeout = 600;
        }

        #endregion Private Methods

        #region Button Events

        /// <summary>
        /// Sends the IDs of the checked schedules as a comma list such as "3,8,12"; with none
        /// checked the list is an empty string. Save is disabled afterwards, even when the call
        /// failed, and the next check change enables it again.
        /// </summary>
        private void btnSaveDefault_Click(object sender, System.EventArgs e)
        {
            SqlConnection oWTSconn = null;
            SqlCommand oFENMEROCommand = null;

            StringBuilder sbMITransaction = new StringBuilder();

            if (this.clbSchedules.CheckedItems.Count > 0)
            {
                foreach (BacklogSchedule oBacklogSchedule in this.clbSchedules.CheckedItems)
                {
                    sbMITransaction.Append(oBacklogSchedule.MSID.ToString() + ",");
                }
                //remove last comma
                sbMITransaction.Remove(sbMITransaction.ToString().LastIndexOf(","), 1);
            }

            try
            {
                oWTSconn = GetFENMEROConn();
                oFENMEROCommand = new SqlCommand("SaveSelectedSchedulesForBacklog", oWTSconn);
                oFENMEROCommand.CommandType = CommandType.StoredProcedure;

                AddParams(ref oFENMEROCommand, "@MSIDList", SqlDbType.VarChar, sbMITransaction.ToString());
                SetCommandTimeout(ref oFENMEROCommand);
                oFENMEROCommand.ExecuteNonQuery();
            }
            catch (Exception oErr)
            {
                ErrorHandler oError = new ErrorHandler(oErr);
                oError.ShowDialog();
                oError.Dispose();
            }
            finally
            {
                if (oWTSconn != null)
                {
                    oWTSconn.Close();
                    oWTSconn.Dispose();
                }
            }
            // Runs after the finally block whatever the outcome, so a failed save also disables
            // the button.
            btnSaveDefault.Enabled = false;
        }

        private void clbSchedules_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // During construction m_isFirst is still true, so only changes after loading enable
            // Save.
            if (!m_isFirst)
            {
                btnSaveDefault.Enabled = true;
            }
        }

        /// <summary>
        /// Print Button Click
        /// </summary>
        private void btnPrint_Click(object sender, System.EventArgs e)
        {
            try
            {
                // PrintBacklogReport catches its own errors; this handler covers anything that
                // escapes it.
                PrintBacklogReport();
            }
            catch (Exception oErr)
            {
                ErrorHandler oError = new ErrorHandler(oErr);
                oError.ShowDialog();
                oError.Dispose();
            }
        }

        /// <summary>
        /// Close Button Click
        /// </summary>
        private void btnClose_Click(object sender, System.EventArgs e)
        {
            // btnClose is also the form's CancelButton with DialogResult.Cancel, so Esc closes the
            // form the same way.
            this.Close();
        }
       
        /// <summary>
        /// Attaches a view picked in FormManageViews to the selected schedule: the view is stored
        /// in the database, appended to the schedule's BacklogViews and shown in lvView. A schedule
        /// must be selected, and a view already attached is rejected by ID.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            try
            {
                if (this.clbSchedules.SelectedItem != null)
                {
                    FormManageViews viewForm = new FormManageViews(m_oDataAccess, m_oAppObject, ViewTypes.Default, true);
                    if (viewForm.ShowDialog() == DialogResult.OK)
                    {
                        if (viewForm.SelectedViewObject != null)
                        {
                            // Checking the schedule raises ItemCheck, which enables Save because
                            // loading has finished.
                            this.clbSchedules.SetItemChecked(this.clbSchedules.SelectedIndex, true);
                            if (!IsViewExist(viewForm.SelectedViewObject.ID, ((BacklogSchedule)this.clbSchedules.SelectedItem).BacklogViews))
                            {
                                // The database save comes first; if it throws, the handler below
                                // shows the error and nothing is added in memory or on screen.
                                SaveViewPreference(((BacklogSchedule)this.clbSchedules.SelectedItem).MSID, viewForm.SelectedViewObject.ID);

                                BacklogView oBacklogView = new BacklogView();
                                oBacklogView.ViewID = Convert.ToInt32(viewForm.SelectedViewObject.ID);
                                oBacklogView.ViewName = viewForm.SelectedViewObject.Name;
                                oBacklogView.ViewDesc = viewForm.SelectedViewObject.Description;

                                ((BacklogSchedule)this.clbSchedules.SelectedItem).BacklogViews.Add(oBacklogView);

                                // The view is appended to both BacklogViews and lvView, which
                                // keeps the two in the same order, as btnRemove_Click's RemoveAt
                                // requires.
                                this.lvView.Items.Add(new ListViewItem(new string[]{viewForm.SelectedViewObject.Name,
                                                                                    viewForm.SelectedViewObject.Description}));
                                // The view ID is kept in the Tag, where btnEdit_Click and
                                // btnRemove_Click read it.
                                this.lvView.Items[lvView.Items.Count-1].Tag = viewForm.SelectedViewObject.ID;
                            }
                            else
                            {
                                ZALDETIABox.Show("This View has already been added.", "Warning", MessageBoxButtons.OK);
                            }
                        }
                    }
                    // The dialog is closed and disposed whether or not a view was chosen.
                    viewForm.Close();
                    viewForm.Dispose();
                    viewForm = null;
                }
                else
                {
                    ZALDETIABox.Show("Please select a schedule where the View is going to be added.", "Warning", MessageBoxButtons.OK);
                }
            }
            catch (Exception oErr)
            {
                ErrorHandler oError = new ErrorHandler(oErr);
                oError.ShowDialog();
                oError.Dispose();
            }
        }
        
        private void btnEdit_Click(object sender, EventArgs e)
        {
            try
            {
                // lvView has MultiSelect off, so a count of 1 means a view is selected.
                if (lvView.SelectedItems.Count == 1)
                {
                    // The view is loaded again by the ID in the item's Tag, so the editor works on
                    // the stored definition.
                    IView oView = m_oDataAccess.GetViewByID(Convert.ToInt32(lvView.SelectedItems[0].Tag));
                    FormSetupView oFormView = new FormSetupView(oView, m_oDataAccess, m_oAppObject.User, false, ViewTypes.Default);
                    oFormView.Text = "Edit View - " + oView.Name;
                    oFormView.StartPosition = FormStartPosition.WindowsDefaultLocation;
                    oFormView.ShowDialog(this);
                    oFormView.Close();
                    oFormView.Dispose();
                }
                else
                {
                    ZALDETIABox.Show("Please select a View to edit.", "Warning", MessageBoxButtons.OK);
                }
            }
            catch (Exception oErr)
            {
                ErrorHandler oError = new ErrorHandler(oErr);
                oError.ShowDialog();
                oError.Dispose();
            }
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            try
            {
                if (lvView.SelectedItems.Count == 1)
                {
                    // Checks the selected schedule as Add does, which enables Save through
                    // ItemCheck.
                    this.clbSchedules.SetItemChecked(this.clbSchedules.SelectedIndex, true);
                    
                    // The database row is deleted first. The in-memory view is then removed at the
                    // same index as the list item, which works because lvView is built from
                    // BacklogViews in order.
                    DeleteViewPreference(Convert.ToInt32(lvView.SelectedItems[0].Tag));

                    ((BacklogSchedule)this.clbSchedules.SelectedItem).BacklogViews.RemoveAt(lvView.SelectedIndices[0]);

                    lvView.SelectedItems[0].Remove();
                }
                else
                {
                    ZALDETIABox.Show("Please select a View to remove.", "Warning", MessageBoxButtons.OK);
                }
            }
            catch (Exception oError)
            {
                ErrorHandler oErrHandler = new ErrorHandler(oError);
                oErrHandler.ShowDialog();
                oErrHandler.Dispose();
            }
        }

        /// <summary>
        /// A linear search by view ID; an empty list returns false.
        /// </summary>
        private bool IsViewExist(Int32 AddedViewID, List<BacklogView> backlogViews)
        {
            foreach (BacklogView oBacklogView in backlogViews)
            {
                if (oBacklogView.ViewID == AddedViewID)
                    return true;
            }
            return false;
        }

        #endregion Button Events

        #region Other Events
        private void clbSchedules_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // lvView is rebuilt for each selection, so it always shows the selected schedule's
                // views in BacklogViews order.
                lvView.Items.Clear();

                BacklogSchedule oBacklogSchedule = new BacklogSchedule();
                oBacklogSchedule = (BacklogSchedule)this.clbSchedules.SelectedItem;

                int ndx = 0;
                foreach (BacklogView oBacklogView in oBacklogSchedule.BacklogViews)
                {
                    this.lvView.Items.Add(new ListViewItem(new string[] { oBacklogView.ViewName, oBacklogView.ViewDesc }));
                    // ndx is the index of the item just added, so each Tag receives its own view's
                    // ID.
                    this.lvView.Items[ndx].Tag = oBacklogView.ViewID;
                    ndx++;
                }
            }
            catch (Exception oErr)
            {
                ErrorHandler oError = new ErrorHandler(oErr);
                oError.ShowDialog();
                oError.Dispose();
            }
        }
        #endregion 
    }
}
