/*
 * Shows, for a chosen nomenclature version, every question group, question and answer in a
 * three-level tree grid, with the ID and order of each rule mapped to each answer. Answers that no
 * rule covers are highlighted. Picking a version parses its ID, loads and sorts that version's
 * rules, rebuilds all rows and then applies the visibility filter; the refresh button repeats
 * those three steps in the same order. Rows are laid out depth first (a group, then its questions,
 * then their answers), and the filter depends on that order and on each row's Tag type. A checkbox
 * narrows the view to answers without rules and the groups and questions above them, and Ctrl+C,
 * Ctrl+A or a right-click menu copy the selected rows or all rows to the clipboard.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.LanguageLibraries.Editor;
using CommonLibrary;
using ProductLibraries.Common;
using ProductLibraries.Editor.PkLib;
using RemoteDataAccessSQL;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor
{
    public class FormNomenclatureMappingExceptionReport : Form
    {
        #region Variables

        /// <summary>
        /// Supplies the form icon and the data access calls for versions, rules and questions.
        /// </summary>
        EditorAppObject m_oAO = null;
        /// <summary>
        /// Rules of the current version, sorted by NomenclatureRuleCompare in LoadRules.
        /// CreateAnswerRow reads this list, so it must be loaded before rows are built, and its
        /// order sets the order of IDs in each answer's rules cell.
        /// </summary>
        NomenclatureRuleList m_oRuleList;
        /// <summary>
        /// Stays -1 until a version is selected; after that it holds the integer before the first
        /// hyphen of the version name.
        /// </summary>
        int m_iCurrentVersionID = -1;
        string m_sCurrentVersionName = string.Empty;

        /// <summary>
        /// Right-click menu for the grid, built in the constructor and shown by
        /// grdQARuleMapping_MouseUp.
        /// </summary>
        private ContextMenu m_ctmGrid;
        /// <summary>
        /// Templates for the four row kinds, built in SetupControls before any row is added.
        /// </summary>
        private iGRowPattern m_oGroupRowPattern = null;
        private iGRowPattern m_oNoRulesRowPattern = null;
        private iGRowPattern m_oQuestionRowPattern = null;
        private iGRowPattern m_oAnswerRowPattern = null;

        // Column Keys
        const string COLKEY_DISPNAME = "dn";
        const string COLKEY_BACKNAME = "bn";
        /// <summary>
        /// Key of the rules column. Its "No Rules" text is the marker that both CreateAnswerRow and
        /// SetRowVisiblePropery test.
        /// </summary>
        const string COLKEY_RULES = "ru";

        // Designer Controls
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem nomenclatureVersionToolStripMenuItem;
        private System.Windows.Forms.ToolStripComboBox tcbVersions;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.GroupBox grbWindowAnswers;
        private TenTec.Windows.iGridLib.iGrid grdQARuleMapping;
        private System.Windows.Forms.CheckBox chkShowAnswers;
        private System.Windows.Forms.ToolStrip toolStripGrid;
        private System.Windows.Forms.ToolStripButton tsbExpand;
        private System.Windows.Forms.ToolStripButton tsbCollapse;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripButton tsbRefresh;
        #endregion

        #region Constructor / Dispose
        /// <summary>
        /// Throws ApplicationException, through SetupControls, when defaultVersion is given but is
        /// not in the version list.
        /// </summary>
        public FormNomenclatureMappingExceptionReport(EditorAppObject AO, string defaultVersion)
        {
            InitializeComponent();

            m_oAO = AO;

            if (m_oAO != null && m_oAO.AppIcon != null)
            {
                this.Icon = m_oAO.AppIcon;
            }

            // Selecting a version here raises SelectedIndexChanged, so the grid is already filled
            // when the constructor returns.
            this.SetupControls(defaultVersion);

            // Setup the Context Menu
            m_ctmGrid = new ContextMenu();
            m_ctmGrid.MenuItems.Add("Copy Selected", new System.EventHandler(ctmGrid_CopySelected_Click));
            m_ctmGrid.MenuItems.Add("Copy All", new System.EventHandler(ctmGrid_CopyAll_Click));

            // Setup any Shortcuts
            foreach (MenuItem item in m_ctmGrid.MenuItems)
            {
                // The Name is set from the caption so the switch below can match each item.
                item.Name = item.Text;
                switch (item.Name)
                {
                    case "Copy Selected":
                        item.Shortcut = Shortcut.CtrlC;
                        break;
                    case "Copy All":
                        item.Shortcut = Shortcut.CtrlA;
                        break;
                }

                // The same keys are also handled directly in grdQARuleMapping_KeyDown.
                item.ShowShortcut = true;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer layout: most sizes, texts and images come from the form's resources through
        /// ApplyResources, and this method wires the event handlers defined below.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNomenclatureMappingExceptionReport));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.nomenclatureVersionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tcbVersions = new System.Windows.Forms.ToolStripComboBox();
            this.panel4 = new System.Windows.Forms.Panel();
            this.chkShowAnswers = new System.Windows.Forms.CheckBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.grbWindowAnswers = new System.Windows.Forms.GroupBox();
            this.grdQARuleMapping = new TenTec.Windows.iGridLib.iGrid();
            this.toolStripGrid = new System.Windows.Forms.ToolStrip();
            this.tsbExpand = new System.Windows.Forms.ToolStripButton();
            this.tsbCollapse = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbRefresh = new System.Windows.Forms.ToolStripButton();
            this.menuStrip1.SuspendLayout();
            this.panel4.SuspendLayout();
            this.grbWindowAnswers.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdQARuleMapping)).BeginInit();
            this.toolStripGrid.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.nomenclatureVersionToolStripMenuItem,
            this.tcbVersions});
            resources.ApplyResources(this.menuStrip1, "menuStrip1");
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Stretch = false;
            // 
            // nomenclatureVersionToolStripMenuItem
            // 
            this.nomenclatureVersionToolStripMenuItem.Name = "nomenclatureVersionToolStripMenuItem";
            resources.ApplyResources(this.nomenclatureVersionToolStripMenuItem, "nomenclatureVersionToolStripMenuItem");
            // 
            // tcbVersions
            // 
            this.tcbVersions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tcbVersions.Name = "tcbVersions";
            resources.ApplyResources(this.tcbVersions, "tcbVersions");
            this.tcbVersions.SelectedIndexChanged += new System.EventHandler(this.tcbVersions_SelectedIndexChanged);
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.chkShowAnswers);
            this.panel4.Controls.Add(this.btnClose);
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Name = "panel4";
            // 
            // chkShowAnswers
            // 
            resources.ApplyResources(this.chkShowAnswers, "chkShowAnswers");
            this.chkShowAnswers.Name = "chkShowAnswers";
            this.chkShowAnswers.UseVisualStyleBackColor = true;
            this.chkShowAnswers.CheckedChanged += new System.EventHandler(this.chkShowAnswers_CheckedChanged);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // grbWindowAnswers
            // 
            this.grbWindowAnswers.Controls.Add(this.grdQARuleMapping);
            resources.ApplyResources(this.grbWindowAnswers, "grbWindowAnswers");
            this.grbWindowAnswers.Name = "grbWindowAnswers";
            this.grbWindowAnswers.TabStop = false;
            // 
            // grdQARuleMapping
            // 
            resources.ApplyResources(this.grdQARuleMapping, "grdQARuleMapping");
            this.grdQARuleMapping.Header.AllowPress = false;
            this.grdQARuleMapping.Header.HotTrackFlags = TenTec.Windows.iGridLib.iGHdrHotTrackFlags.None;
            this.grdQARuleMapping.Name = "grdQARuleMapping";
            this.grdQARuleMapping.ReadOnly = true;
            this.grdQARuleMapping.RowHeader.Visible = true;
            this.grdQARuleMapping.RowSelectionInCellMode = TenTec.Windows.iGridLib.iGRowSelectionInCellModeTypes.MultipleRows;
            this.grdQARuleMapping.SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiExtended;
            this.grdQARuleMapping.CurCellChanged += new System.EventHandler(this.grdQARuleMapping_CurCellChanged);
            this.grdQARuleMapping.KeyDown += new System.Windows.Forms.KeyEventHandler(this.grdQARuleMapping_KeyDown);
            this.grdQARuleMapping.MouseUp += new System.Windows.Forms.MouseEventHandler(this.grdQARuleMapping_MouseUp);
            // 
            // toolStripGrid
            // 
            this.toolStripGrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbExpand,
            this.tsbCollapse,
            this.toolStripSeparator4,
            this.tsbRefresh});
            this.toolStripGrid.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow;
            resources.ApplyResources(this.toolStripGrid, "toolStripGrid");
            this.toolStripGrid.Name = "toolStripGrid";
            // 
            // tsbExpand
            // 
            this.tsbExpand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.tsbExpand, "tsbExpand");
            this.tsbExpand.Name = "tsbExpand";
            this.tsbExpand.Click += new System.EventHandler(this.tsbExpand_Click);
            // 
            // tsbCollapse
            // 
            this.tsbCollapse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.tsbCollapse, "tsbCollapse");
            this.tsbCollapse.Name = "tsbCollapse";
            this.tsbCollapse.Click += new System.EventHandler(this.tsbCollapse_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            resources.ApplyResources(this.toolStripSeparator4, "toolStripSeparator4");
            // 
            // tsbRefresh
            // 
            this.tsbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbRefresh.Image = Properties.Resources.XPRefresh;
            resources.ApplyResources(this.tsbRefresh, "tsbRefresh");
            this.tsbRefresh.Name = "tsbRefresh";
            this.tsbRefresh.Click += new System.EventHandler(this.tsbRefresh_Click);
            // 
            // FormNomenclatureMappingExceptionReport
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.toolStripGrid);
            this.Controls.Add(this.grbWindowAnswers);
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.menuStrip1);
            this.Name = "FormNomenclatureMappingExceptionReport";
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.grbWindowAnswers.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdQARuleMapping)).EndInit();
            this.toolStripGrid.ResumeLayout(false);
            this.toolStripGrid.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        #region Methods

        /// <summary>
        /// Order matters: the row patterns and columns must exist before LoadVersions selects an
        /// item, because that selection raises SelectedIndexChanged, which builds rows from them.
        /// </summary>
        private void SetupControls(string defaultVersion)
        {
            #region Setup Grid Info

            // Group Row Pattern
            m_oGroupRowPattern = grdQARuleMapping.DefaultRow.Clone();
            m_oGroupRowPattern.CellStyle = new iGCellStyle();
            m_oGroupRowPattern.CellStyle.BackColor = Color.Goldenrod;
            // Levels 0, 1 and 2 nest groups, questions and answers into a tree; only the two
            // parent levels get tree buttons.
            m_oGroupRowPattern.Level = 0;
            m_oGroupRowPattern.TreeButton = iGTreeButtonState.VisibleWhenAppropriate;

            // Question Row Pattern
            m_oQuestionRowPattern = grdQARuleMapping.DefaultRow.Clone();
            // Cloning gives this pattern its own style object, so setting Khaki here does not
            // recolour group rows.
            m_oQuestionRowPattern.CellStyle = m_oGroupRowPattern.CellStyle.Clone();
            m_oQuestionRowPattern.CellStyle.BackColor = Color.Khaki;
            m_oQuestionRowPattern.Level = 1;
            m_oQuestionRowPattern.TreeButton = iGTreeButtonState.VisibleWhenAppropriate;

            // Answer Row Pattern
            m_oAnswerRowPattern = grdQARuleMapping.DefaultRow.Clone();
            m_oAnswerRowPattern.CellStyle = m_oQuestionRowPattern.CellStyle.Clone();
            m_oAnswerRowPattern.CellStyle.BackColor = Color.White;
            m_oAnswerRowPattern.Level = 2;

            // No Rules Row Pattern
            m_oNoRulesRowPattern = grdQARuleMapping.DefaultRow.Clone();
            m_oNoRulesRowPattern.CellStyle = m_oAnswerRowPattern.CellStyle.Clone();
            // Cyan marks answers with no rules. It keeps the answer level so these rows nest the
            // same way as other answers.
            m_oNoRulesRowPattern.CellStyle.BackColor = Color.Cyan;
            m_oNoRulesRowPattern.Level = 2;

            this.BuildQuestionAnswerGrid();

            #endregion

            // On false, no item is selected, so no rows are loaded and LoadVersions has already
            // arranged for the form to close.
            if (LoadVersions())
            {
                if (defaultVersion != null)
                {
                    if (tcbVersions.Items.Contains(defaultVersion))
                    {
                        tcbVersions.SelectedItem = defaultVersion;
                    }
                    else
                    {
                        // Thrown during construction, so the form is never shown.
                        throw new ApplicationException("The specified version " + defaultVersion + " no longer exists.");
                    }
                }
                else
                    tcbVersions.SelectedItem = tcbVersions.Items[0];
            }
        }

        /// <summary>
        /// Defines three string columns that are addressed by key. The widths are only starting
        /// values, because LoadWindowAnswerRows auto-sizes the columns after every reload.
        /// </summary>
        private void BuildQuestionAnswerGrid()
        {
            // Cells
            grdQARuleMapping.DefaultCol.AllowGrouping = false;
            grdQARuleMapping.DefaultCol.AllowMoving = true;
            grdQARuleMapping.DefaultCol.AllowSizing = true;
            grdQARuleMapping.DefaultCol.ColHdrStyle.TextAlign = iGContentAlignment.MiddleLeft;
            grdQARuleMapping.DefaultCol.CellStyle.SingleClickEdit = iGBool.False;
            // Empty text in a cell is stored as DBNull rather than as an empty string.
            grdQARuleMapping.DefaultCol.CellStyle.EmptyStringAs = iGEmptyStringAs.DBNull;

            // Add Columns
            grdQARuleMapping.Cols.AddRange(3);
            // i runs 0, 1, 2, so the columns appear in the order they are configured below.
            int i = 0;

            #region Display Name column
            grdQARuleMapping.Cols[i].Key = COLKEY_DISPNAME;
            grdQARuleMapping.Header.Cells[0, i].Value = "Display Name";
            grdQARuleMapping.Cols[i].CellStyle.ValueType = typeof(string);
            grdQARuleMapping.Cols[i].Width = 130;
            i++;
            #endregion

            #region Backend Name column
            grdQARuleMapping.Cols[i].Key = COLKEY_BACKNAME;
            grdQARuleMapping.Header.Cells[0, i].Value = "Backend Name";
            grdQARuleMapping.Cols[i].CellStyle.ValueType = typeof(string);
            grdQARuleMapping.Cols[i].Width = 130;
            i++;
            #endregion

            #region Rules column
            grdQARuleMapping.Cols[i].Key = COLKEY_RULES;
            grdQARuleMapping.Header.Cells[0, i].Value = "Rule ID (Order)";
            grdQARuleMapping.Cols[i].CellStyle.ValueType = typeof(string); 
            grdQARuleMapping.Cols[i].Width = 65;
            i++;
            #endregion

            grdQARuleMapping.Header.Height = 30;
        }

        /// <summary>
        /// Returns true with the combo box filled, or false after a message when the list is null
        /// or empty. It runs from the constructor, before the window handle exists, so in that case
        /// Close is deferred to the Load event.
        /// </summary>
        private bool LoadVersions()
        {
            List<string> versions = m_oAO.DataAccess.LoadAllNomenclatureVersions();
            tcbVersions.Items.Clear();
            if (versions != null && versions.Count > 0)
            {
                foreach (string version in versions)
                {
                    tcbVersions.Items.Add(version);
                }
            }
            else
            {
                MessageBox.Show("There are no Nomenclature versions available for this environment.", "Setup Required", MessageBoxButtons.OK);
                if (this.IsHandleCreated)
                    this.Close();
                else
                    this.Load += (s, e) => this.Close();
                return false;
            }

            return true;
        }

        private void chkShowAnswers_CheckedChanged(object sender, EventArgs e)
        {
            // Only re-applies visibility to the existing rows; nothing is reloaded.
            this.SetRowVisiblePropery();
            grdQARuleMapping.Refresh();
        }

        /// <summary>
        /// Shows or hides rows for the "show only answers without rules" filter. A group or
        /// question row stays visible only if some answer row after it, before the next row of the
        /// same kind, is visible. That decision for each group or question row is made when the
        /// next row of that kind is reached, and for the last ones after the loop.
        /// </summary>
        private void SetRowVisiblePropery()
        {
            bool groupRowVisible = true; // any grouprow must be initialized to true so the first group row will be processed.
            bool questionRowVisible = true; // any questionrow must be initialized to true so the first question row will be processed.

            // Index of the group or question row whose visibility is still pending, or -1 before
            // the first one. A true flag means no visible answer has been seen since that pending
            // row.
            int groupVisRow = -1;
            int questionVisRow = -1;
            // Example with the filter on: G1, Q1, A1 "3 (1)", Q2, A2 "No Rules", G2, Q3, A3 "5
            // (2)". A1 is hidden. At Q2 the flag is still true, so Q1 is hidden. A2 is shown and
            // clears both flags. At G2, G1 is shown; at Q3, Q2 is shown. A3 is hidden, so after
            // the loop G2 and Q3 are hidden.
            foreach (iGRow row in grdQARuleMapping.Rows)
            {
                // The row kind is read from the Tag's type name; rows with any other tag type fall
                // to the default case and are left unchanged.
                string rowTypeString = row.Tag.GetType().Name;
                switch (rowTypeString)
                {
                    case "FullQuestionGroup":
                        if (groupRowVisible == true)
                        {
                            // No answer was shown since the previous group, so that group is
                            // hidden. A group with no answer rows is therefore hidden even with
                            // the filter off. The new group becomes pending.
                            if (groupVisRow != -1)
                            {
                                grdQARuleMapping.Rows[groupVisRow].Visible = false;
                            }

                            //Set the Vis counter and set the previous group to the visible var
                            groupRowVisible = true;
                            groupVisRow = row.Index;
                        }
                        else
                        {
                            // A shown answer followed the previous group, so it is made visible
                            // and the flag is reset for the new group.
                            grdQARuleMapping.Rows[groupVisRow].Visible = true;
                            groupRowVisible = true;
                            groupVisRow = row.Index;
                        }
                        break;
                    case "FullQuestion":
                        if (questionRowVisible == true)
                        {
                            if (questionVisRow != -1)
                            {
                                grdQARuleMapping.Rows[questionVisRow].Visible = false;
                            }

                            // Set the Vis Counter and set the qurstion rows to the var
                            questionRowVisible = true;
                            questionVisRow = row.Index;
                        }
                        else
                        {
                            grdQARuleMapping.Rows[questionVisRow].Visible = true;
                            questionRowVisible = true;
                            questionVisRow = row.Index;
                        }
                        break;
                    case "FullAnswer":
                        // With the filter off every answer is shown; with it on, only answers
                        // whose rules cell reads "No Rules" are shown. A shown answer clears both
                        // flags, so its pending question and group will be kept.
                        if (chkShowAnswers.Checked && (row.Cells[COLKEY_RULES].Text != "No Rules"))
                        {
                            row.Visible = false;
                        }
                        else
                        {
                            row.Visible = true;
                            questionRowVisible = false;
                            groupRowVisible = false;
                        }
                        break;
                    default:
                        break;
                }

            }

            // The last group and question rows are never followed by a row of their own kind, so
            // they are settled here.
            if (groupVisRow != -1)
            {
                grdQARuleMapping.Rows[groupVisRow].Visible = !groupRowVisible;
            }
            if (questionVisRow != -1)
            {
                grdQARuleMapping.Rows[questionVisRow].Visible = !questionRowVisible;
            }

            grdQARuleMapping.Refresh();

        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void tsbExpand_Click(object sender, EventArgs e)
        {
            // Expanding or collapsing only happens when the grid has rows.
            if (grdQARuleMapping.Rows != null && grdQARuleMapping.Rows.Count > 0)
            {
                grdQARuleMapping.Rows.ExpandAll();
            }
        }

        private void tsbCollapse_Click(object sender, EventArgs e)
        {
            if (grdQARuleMapping.Rows != null && grdQARuleMapping.Rows.Count > 0)
            {
                grdQARuleMapping.Rows.CollapseAll();
            }
        }

        /// <summary>
        /// Reloads the rules for the version ID already stored, without re-reading the version
        /// list. Rules must come first because the rows read them, and the filter must come last
        /// because it walks the rows.
        /// </summary>
        private void tsbRefresh_Click(object sender, EventArgs e)
        {
            LoadRules();
            LoadWindowAnswerRows();
            SetRowVisiblePropery();
        }

        private void tcbVersions_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (tcbVersions.SelectedItem != null)
            {
                m_sCurrentVersionName = tcbVersions.SelectedItem.ToString();
                // For a name such as "12-Spring", the text before the first hyphen, "12", becomes
                // the ID. A name with no hyphen makes IndexOf return -1, and Substring then
                // throws.
                m_iCurrentVersionID = int.Parse(m_sCurrentVersionName.Substring(0, m_sCurrentVersionName.IndexOf("-")));
                LoadRules();
            }

            // Rows and filter are rebuilt even when no item is selected.
            LoadWindowAnswerRows();
            SetRowVisiblePropery();
        }

        private void LoadRules()
        {
            m_oRuleList = m_oAO.DataAccess.LoadNomenclatureRules(m_iCurrentVersionID);
            m_oRuleList.Sort(new NomenclatureRuleCompare());
        }

        /// <summary>
        /// Rebuilds every row from scratch. Layout, window and grille groups are merged and sorted
        /// by GroupOrder; OrderBy is stable, so groups with equal GroupOrder keep their load order.
        /// </summary>
        private void LoadWindowAnswerRows()
        {
            grdQARuleMapping.Rows.Clear();
            FullQuestionGroupList allQgList = new FullQuestionGroupList();
            allQgList.AddRange(m_oAO.DataAccess.LoadBareboneLayoutQuestions());
            allQgList.AddRange(m_oAO.DataAccess.LoadBareboneWindowQuestions());
            allQgList.AddRange(m_oAO.DataAccess.LoadBareboneGrilleQuestions());
            List<FullQuestionGroup> orderedQgList = new FullQuestionGroupList(allQgList.OrderBy(qg => qg.GroupOrder));

            //Wrapping questions are not included in allQuestionGroupList above but are
            //needed for rule editing.  Add them to the end to preserve group order of
            //the others and to take advantage of the sensitives to user permissions built into 
            //the data access boneless handling.
            orderedQgList.AddRange(m_oAO.DataAccess.LoadBareboneWrappingQuestions());
            
            // Rows are added depth first, each group followed by its questions and each question
            // by its answers. SetRowVisiblePropery relies on this order.
            foreach (FullQuestionGroup fqg in orderedQgList)
            {
                this.CreateQuestionGroupRow(fqg);
                foreach (FullQuestion fq in fqg.Questions)
                {
                    this.CreateQuestionRow(fq);
                    foreach (FullAnswer fa in fq.Answers)
                    {
                        this.CreateAnswerRow(fa, fq);
                    }
                }
            }
            // Fits each column to the newly loaded text.
            grdQARuleMapping.Cols[COLKEY_DISPNAME].AutoWidth();
            grdQARuleMapping.Cols[COLKEY_BACKNAME].AutoWidth();
            grdQARuleMapping.Cols[COLKEY_RULES].AutoWidth();
        }

        /// <summary>
        /// Adds a level-0 row tagged with the group itself. The Tag type name is how
        /// SetRowVisiblePropery and the copy code recognise the row kind.
        /// </summary>
        private void CreateQuestionGroupRow(FullQuestionGroup questiongroup)
        {
            iGRow row = grdQARuleMapping.Rows.Add(m_oGroupRowPattern);
            row.Tag = questiongroup;
            row.Cells[COLKEY_DISPNAME].Value = questiongroup.GroupName;
            row.Cells[COLKEY_DISPNAME].ReadOnly = iGBool.False;
            row.Cells[COLKEY_BACKNAME].Value = questiongroup.BackendName;
            row.Cells[COLKEY_BACKNAME].ReadOnly = iGBool.False;
            row.Cells[COLKEY_RULES].Value = string.Empty;
            row.Cells[COLKEY_RULES].ReadOnly = iGBool.False;
            // Expanded so the group's child rows show after a reload.
            row.Expanded = true;
        }

        /// <summary>
        /// Adds a level-1 row tagged with the question; it is expanded so its answers show.
        /// </summary>
        private void CreateQuestionRow(FullQuestion question)
        {
            iGRow row = grdQARuleMapping.Rows.Add(m_oQuestionRowPattern);
            row.Tag = question;
            row.Cells[COLKEY_DISPNAME].Value = question.DisplayName;
            row.Cells[COLKEY_DISPNAME].ReadOnly = iGBool.False;
            row.Cells[COLKEY_BACKNAME].Value = question.BackendName;
            row.Cells[COLKEY_BACKNAME].ReadOnly = iGBool.False;
            row.Cells[COLKEY_RULES].Value = string.Empty;
            row.Cells[COLKEY_RULES].ReadOnly = iGBool.False;
            row.Expanded = true;
        }

        /// <summary>
        /// Builds the rules text for one answer and adds its row, choosing the cyan pattern when no
        /// rule covers the answer.
        /// </summary>
        private void CreateAnswerRow(FullAnswer answer, FullQuestion question)
        {
            // Sentinel value: it is shown as-is when no rule matches, and it is also the text the
            // filter and the pattern choice below compare against.
            string rules = "No Rules";

            foreach (NomenclatureRule rule in m_oRuleList)
            {
                foreach (FullQuestion foundQuestion in rule.MappedQuestions)
                {
                    // A rule covers this answer when one of its mapped questions matches by
                    // FullQuestion.SameQuestion and that question lists an answer with the same
                    // AnswerID. Each match adds one entry.
                    if (FullQuestion.SameQuestion(foundQuestion, question))
                    {
                        foreach (FullAnswer foundAnswer in foundQuestion.Answers)
                        {
                            if (foundAnswer.AnswerID == answer.AnswerID)
                            {
                                // Example: rule 7 with order 2 and rule 9 with order 5 give "7
                                // (2), 9 (5)", listed in m_oRuleList's sorted order.
                                if (rules.Equals("No Rules"))
                                {
                                    //we haven't listed any rules yet, so this is the first.  Don't bother with the comma.
                                    rules = rule.ID.ToString() + " (" + rule.RuleOrder.ToString() + ")";
                                }
                                else
                                {
                                    //add a comma before and a space
                                    rules = rules + ", " + rule.ID.ToString() + " (" + rule.RuleOrder.ToString() + ")";
                                }
                            }
                        }
                    }
                }
            }

            iGRowPattern currentPattern = rules.Equals("No Rules")? m_oNoRulesRowPattern : m_oAnswerRowPattern;
            iGRow row = grdQARuleMapping.Rows.Add(currentPattern);
            row.Tag = answer;
            row.Cells[COLKEY_DISPNAME].Value = answer.DisplayName;
            row.Cells[COLKEY_DISPNAME].ReadOnly = iGBool.False;
            row.Cells[COLKEY_BACKNAME].Value = answer.BackendName;
            row.Cells[COLKEY_BACKNAME].ReadOnly = iGBool.False;
            row.Cells[COLKEY_RULES].Value = rules;
            row.Cells[COLKEY_RULES].ReadOnly = iGBool.False;
        }

        /// <summary>
        /// With no whole rows selected, copies the selected cells when the copy manager allows it;
        /// with nothing selected, nothing happens. Otherwise it copies the selected rows.
        /// </summary>
        private void DoCopy()
        {
            // call the method to copy rows to clipboard
            if (grdQARuleMapping.SelectedRows.Count == 0)
            {
                if (grdQARuleMapping.SelectedCells.Count > 0)
                {
                    iGridCopyPasteManager cpManager = new iGridCopyPasteManager();
                    if (cpManager.CanCopyCellsToClipboard(grdQARuleMapping))
                    {
                        cpManager.CopyCellsToClipboard(grdQARuleMapping);
                    }
                }
            }
            else
            {
                iGridCopyPasteManager cpManager = new iGridCopyPasteManager();

                // Add selected rows to list for copying
                List<iGRow> selectedRows = new List<iGRow>(grdQARuleMapping.SelectedRows.Count);
                List<string> selectedRowTypes = new List<string>(grdQARuleMapping.SelectedRows.Count);
                for (int i = 0; i < grdQARuleMapping.SelectedRows.Count; i++)
                {
                    selectedRows.Add(grdQARuleMapping.SelectedRows[i]);
                    // The type names are kept index-aligned with selectedRows, so the copy manager
                    // can tell group, question and answer rows apart.
                    selectedRowTypes.Add(grdQARuleMapping.SelectedRows[i].Tag.GetType().Name);
                }

                cpManager.CopyRowsToClipboard(selectedRows, selectedRowTypes);
            }
        }

        /// <summary>
        /// Selects every row, expands collapsed group and question rows so that their children are
        /// included in the copy, copies, and then collapses those rows again. The selection remains
        /// afterwards.
        /// </summary>
        private void DoCopyAllRows()
        {
            List<int> expandedNodes = new List<int>();
            foreach (iGRow row in grdQARuleMapping.Rows)
            {
                row.Selected = true;

                // Make sure to expand any child nodes for proper copy (children will be processed after the parent)
                // Will need to know to collapse them back at the end if they were originally collapsed
                if (row.Tag.GetType().Name != "FullAnswer" && row.Expanded == false)
                {
                    row.Expanded = true;
                    expandedNodes.Add(row.Index);
                }
            }

            this.DoCopy();

            // Now collapse the parents that were originally collapsed
            foreach (int index in expandedNodes)
            {
                // The recorded indexes are still valid here because expanding moves no row.
                grdQARuleMapping.Rows[index].Expanded = false;
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Modifiers must equal Control exactly, so combinations such as Ctrl+Shift+C do not
        /// trigger a copy.
        /// </summary>
        private void grdQARuleMapping_KeyDown(object sender, KeyEventArgs e)
        {
            // Check for Ctrl+C and copy if they pressed it
            if (e.Modifiers == Keys.Control && e.KeyCode == Keys.C)
            {
                // call the method to copy rows to clipboard
                this.DoCopy();
            }
            else if (e.Modifiers == Keys.Control && e.KeyCode == Keys.A)
            {
                this.DoCopyAllRows();
            }
        }

        private void grdQARuleMapping_MouseUp(object sender, MouseEventArgs e)
        {
            // show our context menu if they right-clicked
            if (e.Button == MouseButtons.Right)
            {
                // The menu opens at the point of the click, relative to the grid.
                m_ctmGrid.Show(grdQARuleMapping, e.Location);
            }
        }

        private void ctmGrid_CopySelected_Click(object sender, EventArgs e)
        {
            this.DoCopy();
        }

        private void ctmGrid_CopyAll_Click(object sender, EventArgs e)
        {
            this.DoCopyAllRows();
        }

        private void grdQARuleMapping_CurCellChanged(object sender, EventArgs e)
        {
            // Runs on every current-cell change, passing true and false to the helper.
            iGridHelper.ClearGridSelections(grdQARuleMapping, true, false);
        }
        #endregion
    }
}
