/*
 * Shows a square grid where each row and each column stands for one window set, and lets the user
 * mark in each cell whether the column's set stacks in the row's set at the top ("T"), at both
 * ("B"), at the sides ("S") or not at all (blank). ReloadStackingBreakout runs once from Load and
 * fills the grid from the window-set query and the inclusion and custom-inclusion data sets,
 * keeping window-set IDs in the row and column Tags. Key presses and clipboard pastes write a
 * letter into a cell and then call SetCellData. SetCellData rewrites that pair's rows in both data
 * sets in memory and flags the form dirty. Nothing reaches the database until FormClosing calls
 * Update on both adapters, either after Save or after the user answers Yes to the unsaved-data
 * prompt.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

using TenTec.Windows.iGridLib;

using ZALDETIA.ProductGroups;
using ZALDETIA.Administrative;
using ZALDETIA.DataAccess;

using ZALDETIA.ChangeControl;
using TormeVex;
using TormeVex.UIControls;
using ZALDETIA.Localization;
using ZALDETIA.Prefs;

#endregion

namespace WeltaRiaEditor
{
    public class frmStackingBreakout : System.Windows.Forms.Form
    {
        #region Member Variables

        private EditorAppObject m_EAO;
        /// <summary>
        /// Set by SetCellData on every edit, even when the new value equals the old one;
        /// FormClosing reads it to decide whether to save or prompt.
        /// </summary>
        private bool m_IsDirty = false;
        /// <summary>
        /// Set only by the Cancel button; it makes FormClosing return at once, so edits are dropped
        /// without a prompt.
        /// </summary>
        private bool m_ClickedCancel = false;

        /// <summary>
        /// Longer names are cut to DISPLAY_NAME_LENGTH - 1 characters plus "...". A 60-character
        /// name shows as 49 characters and "...", 52 in all; the tooltips still show the full name.
        /// </summary>
        private const int DISPLAY_NAME_LENGTH = 50; // Max number of characters to display
        private const int MIN_DISTANCE = 200; // Padding added to the widest col for minimum width

        private System.ComponentModel.IContainer components;
        private iGrid igStackingBreakout;
        private iGCellStyle iGrid1DefaultCellStyle;
        private iGColHdrStyle iGrid1DefaultColHdrStyle;
        private iGCellStyle iGrid1RowTextColCellStyle;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.ContextMenuStrip ctmGridRightClickMenu;
        private System.Windows.Forms.ToolStripMenuItem ctmGridRightClickMenu_Copy;
        private System.Windows.Forms.ToolStripMenuItem ctmGridRightClickMenu_Paste;

        /// <summary>
        /// Tables[0] holds WindowSetID and Name in name order. Row i of this table matches grid row
        /// i and grid column i + 1, and the tooltip handlers depend on that offset.
        /// </summary>
        private DataSet m_dsWindowsets = new DataSet(); 
        /// <summary>
        /// Parallel lists: entry k of each list is the row and column index of one cell from the
        /// last selection, so SelectionChanged can undo its highlight.
        /// </summary>
        private List<int> m_lPrevSelectedCol = new List<int>();
        private List<int> m_lPrevSelectedRow = new List<int>();

        /// <summary>
        /// Replaced in ReloadStackingBreakout by the adapters from DataAccess; the same instances
        /// fill the data sets and later write the changes back in FormClosing.
        /// </summary>
        private SqlDataAdapter m_daInclusions = new SqlDataAdapter();
        private SqlDataAdapter m_daCustomInclusions = new SqlDataAdapter();
        private DataSet m_dsInclusions = new DataSet();
        /// <summary>
        /// Custom inclusion rows carry Location and RuleOverride besides the WindowSetID /
        /// WindowSetIncluded pair.
        /// </summary>
        private DataSet m_dsCustomIncusions = new DataSet();
        #endregion

        #region Constructors
        /// <summary>
        /// creates a new form to edit the stacking breakout
        /// <param name="EAO">Editor Application Object</param>
        /// </summary>
        public frmStackingBreakout(EditorAppObject EAO)
        {
            InitializeComponent();

            // Must be set before Load, which reads the icon, the connection, the data access and
            // the test-mode flag from it.
            m_EAO = EAO;
        }
        #endregion

        private void frmStackingBreakout_Load(object sender, System.EventArgs e)
        {
            if (m_EAO.AppIcon != null)
            {
                this.Icon = m_EAO.AppIcon;
            }

            // The grid is filled before the test-mode check; InitializeForTestMode only disables
            // the Save button, so the grid can still be edited.
            ReloadStackingBreakout();

            // Test/Design Mode - stacking breakout not allowed to be saved
            InitializeForTestMode();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            m_ClickedCancel = true;
            // On a modally shown form, setting DialogResult closes it; FormClosing then sees
            // m_ClickedCancel and skips both the prompt and the save.
            this.DialogResult = DialogResult.Cancel;
        }

        private void ReloadStackingBreakout()
        {
            this.Cursor = Cursors.WaitCursor;

            igStackingBreakout.Rows.Clear();
            igStackingBreakout.Cols.Clear();

            // The using block disposes the connection once Fill returns; the rows stay in
            // m_dsWindowsets.
            using (SqlConnection oConn = m_EAO.GetOpenBrandPPConnection())
            {
                // ORDER BY Name fixes the order that both rows and columns follow, so cell [i, j +
                // 1] pairs set i (the including set) with set j (the included set).
                SqlDataAdapter daWindowSets = new SqlDataAdapter("SELECT WindowSetID, Name FROM WindowSets WHERE ObjectTypeID = 0 OR ObjectTypeID IS NULL ORDER BY Name", oConn);

                // Fill appends to m_dsWindowsets, which is never cleared here; this method is
                // called only from Load.
                daWindowSets.Fill(m_dsWindowsets);
            }

            TenTec.Windows.iGridLib.iGColPattern oColPattern = new TenTec.Windows.iGridLib.iGColPattern();
            oColPattern.ColHdrStyle.TextAlign = iGContentAlignment.MiddleCenter;

            // Column 0 holds the row labels, and its header carries the instructions. The designer
            // freezes this one column (FrozenArea.ColCount = 1), so the labels stay in view when
            // the grid scrolls.
            igStackingBreakout.Cols.Add("Enter \"T\" for top, \"B\" for both, or \"S\"\r\nfor sides in each box in the grid.\r\nLeave non applicable grid locations blank.", oColPattern);

            // With no window sets the grid keeps only the instruction column, and the loops below
            // run zero times.
            if (m_dsWindowsets.Tables[0] != null && m_dsWindowsets.Tables[0].Rows.Count > 0)
            {
                //Using these two counters in this way is a tad cleaner than another foreach loop later on
                int nRowMaxIndex = 0; //Index of the longest row
                int nColMaxIndex = 0; //Index of the widest column

                //Cols and rows will be connected based on index for right now
                for (int i = 0; i < m_dsWindowsets.Tables[0].Rows.Count; i++)
                {
                    if (m_dsWindowsets.Tables[0].Rows[i]["name"].ToString().Length > DISPLAY_NAME_LENGTH)
                    {
                        // Each window set adds one column (index i + 1) and one row (index i), and
                        // the row's label goes into Cells[0].
                        igStackingBreakout.Cols.Add(m_dsWindowsets.Tables[0].Rows[i]["name"].ToString().Substring(0, DISPLAY_NAME_LENGTH - 1) + "...");
                        igStackingBreakout.Rows.Add();
                        igStackingBreakout.Rows[i].Cells[0].Value = m_dsWindowsets.Tables[0].Rows[i]["name"].ToString().Substring(0, DISPLAY_NAME_LENGTH - 1) + "...";
                    }
                    else
                    {
                        igStackingBreakout.Cols.Add(m_dsWindowsets.Tables[0].Rows[i]["name"].ToString());
                        igStackingBreakout.Rows.Add();
                        igStackingBreakout.Rows[i].Cells[0].Value = m_dsWindowsets.Tables[0].Rows[i]["name"].ToString();
                    }

                    // Data cells start white and the label cell uses the control colour, which is
                    // the same colour SelectionChanged restores.
                    igStackingBreakout.Rows[i].CellStyle.BackColor = Color.White;
                    igStackingBreakout.Rows[i].Cells[0].BackColor = SystemColors.Control;
                    igStackingBreakout.Rows[i].Cells[0].Selectable = iGBool.True;
                    igStackingBreakout.Rows[i].CellStyle.ReadOnly = iGBool.False;

                    // The two indexes move together, and only when both the width and the height
                    // at i exceed those at the current maximum index.
                    if (igStackingBreakout.Cols[i].Width > igStackingBreakout.Cols[nColMaxIndex].Width &&
                        igStackingBreakout.Rows[i].Height > igStackingBreakout.Rows[nRowMaxIndex].Height)
                    {
                        nRowMaxIndex = i;
                        nColMaxIndex = i;
                    }
                }

                // Auto-sizing runs before the widths are read, so MinimumSize uses the final
                // sizes.
                igStackingBreakout.Cols.AutoWidth();
                igStackingBreakout.Rows.AutoHeight();

                //Resize form to fit the longest row text and widest column to fit
                this.MinimumSize = new Size(igStackingBreakout.Cols[nColMaxIndex].Width + MIN_DISTANCE, //X for width
                    igStackingBreakout.Cols[nRowMaxIndex].Width + MIN_DISTANCE); //Y for height
            }

            // Kept in fields because FormClosing calls Update on these same adapters.
            m_daInclusions = m_EAO.DataAccess.GetAllInclusions() ;
            m_daCustomInclusions = m_EAO.DataAccess.GetAllCustomInclusions();

            m_daInclusions.Fill(m_dsInclusions);
            m_daCustomInclusions.Fill(m_dsCustomIncusions);

            // The flags are reset for each cell inside the inner loop. oCustomLocation is not
            // reset, but it is read only after a matching custom row has assigned it.
            bool bIncludedUsingRules = false;
            bool bIncludedCustom = false;
            bool bIncludedOverride = false;
            CustomLocation oCustomLocation = CustomLocation.neither;

            for (int i = 0; i < m_dsWindowsets.Tables[0].Rows.Count; i++)
            {
                // SetCellData converts these Tags back to ints to find the pair that a cell stands
                // for.
                igStackingBreakout.Rows[i].Tag = m_dsWindowsets.Tables[0].Rows[i]["WindowSetID"];
                for (int j = 0; j < m_dsWindowsets.Tables[0].Rows.Count; j++)
                {
                    // The column Tag is written again for every row i, with the same value each
                    // time.
                    igStackingBreakout.Cols[j + 1].Tag = m_dsWindowsets.Tables[0].Rows[j]["WindowSetID"];
                    bIncludedUsingRules = false;
                    bIncludedCustom = false;
                    bIncludedOverride = false;
                    // The pair counts as included by rules if any inclusion row has the row set's
                    // ID as WindowSetID and the column set's ID as WindowSetIncluded.
                    DataRow[] drsInclusions = m_dsInclusions.Tables[0].Select("WindowSetID = " + m_dsWindowsets.Tables[0].Rows[i]["WindowSetID"].ToString() + " AND WindowSetIncluded = " + m_dsWindowsets.Tables[0].Rows[j]["WindowSetID"].ToString());
                    if (drsInclusions.Length > 0)
                        bIncludedUsingRules = true;
                    drsInclusions = m_dsCustomIncusions.Tables[0].Select("WindowSetID = " + m_dsWindowsets.Tables[0].Rows[i]["WindowSetID"].ToString() + " AND WindowSetIncluded = " + m_dsWindowsets.Tables[0].Rows[j]["WindowSetID"].ToString());
                    if (drsInclusions.Length > 0)
                    {
                        bIncludedCustom = true;
                        // Only the first matching custom row is read. A null RuleOverride counts
                        // as an override.
                        oCustomLocation = (CustomLocation)Convert.ToInt32(drsInclusions[0]["Location"]);
                        if (drsInclusions[0]["RuleOverride"] != DBNull.Value)
                            bIncludedOverride = (Convert.ToInt32(drsInclusions[0]["RuleOverride"]) == 1);
                        else
                            bIncludedOverride = true;
                    }

                    // Rule row only gives "?" on orange-red. Custom row only gives "S" or blank,
                    // or "?" if its Location is top or both. Both rows give "T" or "B", or "?" if
                    // the Location is side or neither. No rows leaves the cell blank and white.
                    if (bIncludedUsingRules && !bIncludedCustom)
                    {
                        igStackingBreakout.Cells[i, j + 1].Value = "?";
                        igStackingBreakout.Cells[i, j + 1].BackColor = Color.OrangeRed;
                    }
                    else if (!bIncludedUsingRules & bIncludedCustom)
                    {
                        if (oCustomLocation == CustomLocation.both || oCustomLocation == CustomLocation.top)
                        {
                            igStackingBreakout.Cells[i, j + 1].Value = "?";
                            igStackingBreakout.Cells[i, j + 1].BackColor = Color.OrangeRed;
                        }
                        else
                        {
                            switch (oCustomLocation)
                            {
                                case CustomLocation.side:
                                    igStackingBreakout.Cells[i, j + 1].Value = "S";
                                    break;
                                case CustomLocation.neither:
                                    igStackingBreakout.Cells[i, j + 1].Value = "";
                                    break;
                            }

                            // Yellow marks a custom row whose RuleOverride is 1 or null.
                            if (bIncludedOverride)
                                igStackingBreakout.Cells[i, j + 1].BackColor = Color.Yellow;
                        }
                    }
                    else if (bIncludedUsingRules & bIncludedCustom)
                    {
                        if (oCustomLocation == CustomLocation.both || oCustomLocation == CustomLocation.top)
                        {
                            if (oCustomLocation == CustomLocation.top)
                            {
                                igStackingBreakout.Cells[i, j + 1].Value = "T";
                            }
                            else if (oCustomLocation == CustomLocation.both)
                            {
                                igStackingBreakout.Cells[i, j + 1].Value = "B";
                            }

                            if (bIncludedOverride)
                                igStackingBreakout.Cells[i, j + 1].BackColor = Color.Yellow;
                        }
                        else
                        {
                            igStackingBreakout.Cells[i, j + 1].Value = "?";
                            igStackingBreakout.Cells[i, j + 1].BackColor = Color.OrangeRed;
                        }
                    }

                }
            }
            this.Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// Highlights the label cell in column 0 and the column header of each selected cell, so
        /// the pair is easy to read. Selecting cell [2, 5] highlights row 2's label and header 5,
        /// after first restoring the cells saved in the lists.
        /// </summary>
        private void igStackingBreakout_SelectionChanged(object sender, EventArgs e)
        {   
            // paint all previous selected cells light grey
            if (m_lPrevSelectedCol.Count > 0 ) 
            {
                for (int i = 0; i < m_lPrevSelectedCol.Count; i++)
                {
                    igStackingBreakout.Cells[m_lPrevSelectedRow[i], 0].BackColor = SystemColors.Control;
                    igStackingBreakout.Header.Cells[0, m_lPrevSelectedCol[i]].BackColor = SystemColors.Control;
                    igStackingBreakout.Cells[m_lPrevSelectedRow[i], 0].ForeColor = SystemColors.WindowText;
                    igStackingBreakout.Header.Cells[0, m_lPrevSelectedCol[i]].ForeColor = SystemColors.WindowText;
                }
            }

            // The lists are cleared only after the restore loop, so from here on they hold just
            // the current selection.
            m_lPrevSelectedCol.Clear();
            m_lPrevSelectedRow.Clear();

            // paint all current selected cells blue
            for (int i = 0; i < igStackingBreakout.SelectedCells.Count; i++)
            {
                m_lPrevSelectedRow.Add(igStackingBreakout.SelectedCells[i].RowIndex);
                m_lPrevSelectedCol.Add(igStackingBreakout.SelectedCells[i].ColIndex);

                igStackingBreakout.Cells[igStackingBreakout.SelectedCells[i].RowIndex, 0].BackColor = SystemColors.Highlight;
                igStackingBreakout.Header.Cells[0, igStackingBreakout.SelectedCells[i].ColIndex].BackColor = SystemColors.Highlight;
                igStackingBreakout.Cells[igStackingBreakout.SelectedCells[i].RowIndex, 0].ForeColor = Color.White;
                igStackingBreakout.Header.Cells[0, igStackingBreakout.SelectedCells[i].ColIndex].ForeColor = Color.White;
            }
        }

        /// <summary>
        /// The designer makes the grid read-only, so these keys and paste are the only ways to
        /// edit. Any key other than B, S, T, Back or Delete leaves sNewCellValue null, and nothing
        /// changes.
        /// </summary>
        private void igStackingBreakout_KeyDown(object sender, KeyEventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;

            string sNewCellValue = null;

            switch (e.KeyCode)
            {
                case Keys.B:
                    sNewCellValue = "B";
                    break;
                case Keys.S:
                    sNewCellValue = "S";
                    break;
                case Keys.T:
                    sNewCellValue = "T";
                    break;
                case Keys.Back:
                case Keys.Delete:
                    sNewCellValue = "";
                    break;
            }

            if (sNewCellValue != null)
            {
                foreach (iGCell oCell in igStackingBreakout.SelectedCells)
                {
                    // Column 0 holds the labels and is skipped. Each other selected cell is
                    // written and then passed to SetCellData one at a time.
                    if (oCell.ColIndex > 0)
                    {
                        oCell.Value = sNewCellValue;
                        SetCellData(oCell);
                    }
                }
            }
            this.Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// Records one cell's letter in both data sets. It compares the chosen location with the
        /// location the database gives for the pair by rules, and that comparison decides the
        /// override flag and the cell's colour.
        /// </summary>
        private void SetCellData(iGCell oCell)
        {
            m_IsDirty = true;

            int nWindowSetID = -1;
            int nWindowSetIncluded = -1;
            CustomLocation oCustomLocation = CustomLocation.neither;
            CustomLocation oDBLocation;
            bool bIsOverride;

            // A non-string value gives null here; null, "" and any other text fall to neither.
            string sCellValue = oCell.Value as string;

            switch (sCellValue)
            {
                case "B":
                    oCustomLocation = CustomLocation.both;
                    break;
                case "S":
                    oCustomLocation = CustomLocation.side;
                    break;
                case "T":
                    oCustomLocation = CustomLocation.top;
                    break;
                default:
                    oCustomLocation = CustomLocation.neither;
                    break;
            }

            oDBLocation = CustomLocation.neither;


            nWindowSetID = Convert.ToInt32(igStackingBreakout.Rows[oCell.RowIndex].Tag);
            nWindowSetIncluded = Convert.ToInt32(igStackingBreakout.Cols[oCell.ColIndex].Tag);

            // Asks the database for the location that rules give this pair, independent of any
            // edits held in memory.
            oDBLocation = m_EAO.DataAccess.GetStackingForWindowsetCombination(nWindowSetID, nWindowSetIncluded);

            bIsOverride = false;
            
            // Deleting the pair's existing rows in both tables keeps at most one row per pair.
            // Rows loaded from the database become Deleted and are removed on Update; rows added
            // this session are simply dropped.
            foreach (DataRow dr in m_dsCustomIncusions.Tables[0].Select("WindowSetID = " + nWindowSetID.ToString() + " AND WindowSetIncluded = " + nWindowSetIncluded.ToString()))
            {
                dr.Delete();
            }

            foreach (DataRow dr in m_dsInclusions.Tables[0].Select("WindowSetID = " + nWindowSetID.ToString() + " AND WindowSetIncluded = " + nWindowSetIncluded.ToString()))
            {
                dr.Delete();
            }

            // If rules give top and the user types "S", the cell turns yellow and the new custom
            // row gets RuleOverride 1.
            if (oDBLocation != oCustomLocation)
            {
                oCell.BackColor = Color.Yellow;
                bIsOverride = true;
            }
            else
            {
                oCell.BackColor = Color.White;
            }

            // Top or both writes an inclusion row plus a custom row with Location 0 (top) or 2
            // (both). Side writes only a custom row with Location 1. Neither writes a custom row
            // with Location 3, and only when it overrides the rules.
            switch (oCustomLocation)
            {
                case CustomLocation.top:
                case CustomLocation.both:
                    {
                        // The inclusion row exists only for top and both, which matches Reload
                        // showing "T" or "B" only when both tables have a row.
                        DataRow drInclusions = m_dsInclusions.Tables[0].NewRow();
                        drInclusions["WindowSetID"] = nWindowSetID;
                        drInclusions["WindowSetIncluded"] = nWindowSetIncluded;
                        m_dsInclusions.Tables[0].Rows.Add(drInclusions);

                        DataRow drCustomInclusions = m_dsCustomIncusions.Tables[0].NewRow();
                        drCustomInclusions["WindowSetID"] = nWindowSetID;
                        drCustomInclusions["WindowSetIncluded"] = nWindowSetIncluded;
                        if (oCustomLocation == CustomLocation.both)
                            drCustomInclusions["Location"] = 2;
                        else
                            drCustomInclusions["Location"] = 0;

                        if (bIsOverride)
                            drCustomInclusions["RuleOverride"] = 1;
                        else
                            drCustomInclusions["RuleOverride"] = 0;

                        m_dsCustomIncusions.Tables[0].Rows.Add(drCustomInclusions);
                        break;
                    }
                case CustomLocation.side:
                    {
                        DataRow drCustomInclusions = m_dsCustomIncusions.Tables[0].NewRow();
                        drCustomInclusions["WindowSetID"] = nWindowSetID;
                        drCustomInclusions["WindowSetIncluded"] = nWindowSetIncluded;
                        drCustomInclusions["Location"] = 1;

                        if (bIsOverride)
                            drCustomInclusions["RuleOverride"] = 1;
                        else
                            drCustomInclusions["RuleOverride"] = 0;

                        m_dsCustomIncusions.Tables[0].Rows.Add(drCustomInclusions);
                        break;
                    }
                case CustomLocation.neither:
                    {
                        // A blank that matches the rules leaves the pair with no rows at all, so
                        // it reloads as a blank white cell.
                        if (bIsOverride)
                        {
                            DataRow drCustomInclusions = m_dsCustomIncusions.Tables[0].NewRow();
                            drCustomInclusions["WindowSetID"] = nWindowSetID;
                            drCustomInclusions["WindowSetIncluded"] = nWindowSetIncluded;
                            drCustomInclusions["Location"] = 3;
                            drCustomInclusions["RuleOverride"] = 1;

                            m_dsCustomIncusions.Tables[0].Rows.Add(drCustomInclusions);
                        }

                        break;
                    }
            }
        }

        /// <summary>
        /// Performs the actual save: Save sets OK and writes at once, while other user closes of a
        /// dirty form ask first.
        /// </summary>
        private void frmStackingBreakout_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (m_ClickedCancel) return;

            // Other close reasons, such as a Windows shutdown or the owner closing, skip both the
            // prompt and the save.
            if (e.CloseReason == CloseReason.None || e.CloseReason == CloseReason.UserClosing)
            {
                if (m_IsDirty)
                {
                    // The Save button sets DialogResult to OK, so the data is written without
                    // asking.
                    bool bSaveData = this.DialogResult == DialogResult.OK;

                    if (!bSaveData)
                    {
                        // No leaves bSaveData false, and the form closes without saving; Cancel
                        // keeps the form open.
                        switch (MessageBox.Show("There is unsaved data. Would you like to save before closing?", "Stacking Breakout", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
                        {
                            case DialogResult.Cancel:
                                e.Cancel = true;
                                break;
                            case DialogResult.Yes:
                                bSaveData = true;
                                break;
                        }

                    }

                    if (bSaveData)
                    {
                        // Custom inclusions are written first, then inclusions, then the
                        // change-control record. This runs only when the form is dirty.
                        m_daCustomInclusions.Update(m_dsCustomIncusions);
                        m_daInclusions.Update(m_dsInclusions);
                        m_EAO.ChangeControl.SaveStackingChange(ChangeControlObjectTypes.ObjectTypes_WindowConfigurationChanged, string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Test/Design Mode - Disable editing if in test mode
        /// </summary>
        private void InitializeForTestMode()
        {
            if (m_EAO.IsTestOnlyMode)
            {
                btnSave.Enabled = false;
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // Only closes the form with OK; FormClosing does the writing, and only if m_IsDirty is
            // set.
            this.DialogResult = DialogResult.OK;
        }

        private void ctmGridRightClickMenu_Copy_Click(object sender, EventArgs e)
        {
            GridCopyPasteEventArgs eGridCopyPaste = new GridCopyPasteEventArgs(igStackingBreakout, GridControlTypes.iGrid, GridCopyPasteFunctionTypes.Copy);
            DoCopy(eGridCopyPaste);
        }

        private void ctmGridRightClickMenu_Paste_Click(object sender, EventArgs e)
        {
            DoPaste(new GridCopyPasteEventArgs(igStackingBreakout, GridControlTypes.iGrid, GridCopyPasteFunctionTypes.Paste));
        }

        private void DoCopy(GridCopyPasteEventArgs e)
        {
            // Copies only when cells are selected and the manager reports that they can be copied.
            if (igStackingBreakout.SelectedCells.Count > 0)
            {
                iGridCopyPasteManager oCopyPasteManager = new iGridCopyPasteManager();

                if (oCopyPasteManager.CanCopyCellsToClipboard(igStackingBreakout))
                {
                    oCopyPasteManager.CopyCellsToClipboard(igStackingBreakout);
                }
            }
        }
        /// <summary>
        /// pastes the clipboard contents into the selected cells
        /// using the copy/paste capabilities of the iGridLib controls
        /// </summary>
        /// <param name="e"></param>
        private void DoPaste(GridCopyPasteEventArgs e)
        {
            iGridCopyPasteManager oCopyPasteManager = new iGridCopyPasteManager();

            if (oCopyPasteManager.CanPasteCellsFromClipboard(igStackingBreakout))
            {
                try
                {
                    this.Cursor = Cursors.WaitCursor;
                    // The grid is normally read-only; it is opened for the paste and set back to
                    // read-only in finally.
                    igStackingBreakout.ReadOnly = false;

                    foreach (iGCell oSelectedCell in igStackingBreakout.SelectedCells)
                    {
                        // Selected cells take string values during the paste, and finally resets
                        // ValueType to null.
                        oSelectedCell.ValueType = typeof(string);
                        oSelectedCell.Row.CellStyle.ReadOnly = iGBool.True;
                    }
                    // These handlers check each pasted value, and after each commit they call
                    // SetCellData, so pasted cells update the data sets the same way typed ones
                    // do.
                    oCopyPasteManager.BeforeCommitPaste += new iGBeforeCommitEditEventHandler(CopyPasteManager_BeforeCommitPaste);
                    oCopyPasteManager.AfterCommitPaste += new iGAfterCommitEditEventHandler(CopyPasteManager_AfterCommitPaste);

                    oCopyPasteManager.PasteCellsFromClipboard(igStackingBreakout);

                    //Unsubscribe event handler
                    oCopyPasteManager.BeforeCommitPaste -= new iGBeforeCommitEditEventHandler(CopyPasteManager_BeforeCommitPaste);
                    oCopyPasteManager.AfterCommitPaste += new iGAfterCommitEditEventHandler(CopyPasteManager_AfterCommitPaste);
                }
                finally
                {
                    // Runs even if the paste throws, so the grid always returns to read-only with
                    // its cell settings restored.
                    foreach (iGCell oSelectedCell in igStackingBreakout.SelectedCells)
                    {
                        oSelectedCell.ValueType = null;
                        oSelectedCell.Row.CellStyle.ReadOnly = iGBool.False;
                    }

                    igStackingBreakout.ReadOnly = true;
                    this.Cursor = Cursors.Default;
                }
            }
        }

        private void CopyPasteManager_BeforeCommitPaste(object sender, iGBeforeCommitEditEventArgs e)
        {
            string sNewCellValue = null;
            // The match is case-sensitive: "b" or "X" cancels that cell, while "B", "S", "T" and
            // "" are accepted.
            switch (e.NewText)
            {
                case "B":
                case "S":
                case "T":
                case "":
                    sNewCellValue = e.NewText;
                    break;
            }

            if (sNewCellValue != null)
            {
                //override iGrid behaviour
                e.Result = iGEditResult.Acceptable;
            }
            else
            {
                //cancel operation
                e.Result = iGEditResult.Cancel;
            }
        }

        private void CopyPasteManager_AfterCommitPaste(object sender, iGAfterCommitEditEventArgs e)
        {
            // Records the committed cell the same way a key press does, which also marks the form
            // dirty.
            SetCellData(igStackingBreakout.Cells[e.RowIndex, e.ColIndex]);
        }

        private void igStackingBreakout_RequestColHdrToolTipText(object sender, iGRequestColHdrToolTipTextEventArgs e)
        {
            if (e.ColIndex > 0)
            {
                // ColIndex - 1 because column 0 is the label column; the tooltip shows the
                // untruncated name.
                e.Text = m_dsWindowsets.Tables[0].Rows[e.ColIndex - 1]["name"].ToString();
            }
        }

        private void igStackingBreakout_RequestCellToolTipText(object sender, iGRequestCellToolTipTextEventArgs e)
        {
            if (e.ColIndex == 0)
            {
                // Label cells show the full name of the row's window set, which the label itself
                // may have truncated.
                e.Text = m_dsWindowsets.Tables[0].Rows[e.RowIndex]["name"].ToString();
            }
        }

        #region Designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The designer code makes the grid read-only with extended multi-select and a flat,
        /// non-pressable header. It also wires every handler used above and loads layout and text
        /// from resources.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmStackingBreakout));
            this.igStackingBreakout = new iGrid();
            this.ctmGridRightClickMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.ctmGridRightClickMenu_Copy = new System.Windows.Forms.ToolStripMenuItem();
            this.ctmGridRightClickMenu_Paste = new System.Windows.Forms.ToolStripMenuItem();
            this.iGrid1DefaultCellStyle = new iGCellStyle(true);
            this.iGrid1DefaultColHdrStyle = new iGColHdrStyle(true);
            this.iGrid1RowTextColCellStyle = new iGCellStyle(true);
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.igStackingBreakout)).BeginInit();
            this.ctmGridRightClickMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // igStackingBreakout
            // 
            resources.ApplyResources(this.igStackingBreakout, "igStackingBreakout");
            this.igStackingBreakout.ContextMenuStrip = this.ctmGridRightClickMenu;
            this.igStackingBreakout.DefaultCol.AllowGrouping = false;
            this.igStackingBreakout.DefaultCol.AllowMoving = false;
            this.igStackingBreakout.DefaultCol.CellStyle = this.iGrid1DefaultCellStyle;
            this.igStackingBreakout.DefaultCol.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            this.igStackingBreakout.FrozenArea.ColCount = 1;
            this.igStackingBreakout.Header.AllowPress = false;
            this.igStackingBreakout.Header.Appearance = iGControlPaintAppearance.StyleFlat;
            this.igStackingBreakout.Header.Height = ((int)(resources.GetObject("igStackingBreakout.Header.Height")));
            this.igStackingBreakout.Header.HotTrackFlags = 0;
            this.igStackingBreakout.Header.HotTrackFlagsXPStyles = 0;
            this.igStackingBreakout.Header.HotTracking = false;
            this.igStackingBreakout.Header.UseXPStyles = false;
            this.igStackingBreakout.Name = "igStackingBreakout";
            this.igStackingBreakout.ReadOnly = true;
            this.igStackingBreakout.RowResizeMode = 0;
            this.igStackingBreakout.RowTextStartColNear = 1;
            this.igStackingBreakout.SelectionMode = iGSelectionMode.MultiExtended;
            this.igStackingBreakout.SelectionChanged += new System.EventHandler(this.igStackingBreakout_SelectionChanged);
            this.igStackingBreakout.RequestCellToolTipText += new iGRequestCellToolTipTextEventHandler(this.igStackingBreakout_RequestCellToolTipText);
            this.igStackingBreakout.RequestColHdrToolTipText += new iGRequestColHdrToolTipTextEventHandler(this.igStackingBreakout_RequestColHdrToolTipText);
            this.igStackingBreakout.KeyDown += new System.Windows.Forms.KeyEventHandler(this.igStackingBreakout_KeyDown);
            // 
            // ctmGridRightClickMenu
            // 
            this.ctmGridRightClickMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ctmGridRightClickMenu_Copy,
            this.ctmGridRightClickMenu_Paste});
            this.ctmGridRightClickMenu.Name = "ctmGridRightClickMenu";
            resources.ApplyResources(this.ctmGridRightClickMenu, "ctmGridRightClickMenu");
            // 
            // ctmGridRightClickMenu_Copy
            // 
            this.ctmGridRightClickMenu_Copy.Name = "ctmGridRightClickMenu_Copy";
            resources.ApplyResources(this.ctmGridRightClickMenu_Copy, "ctmGridRightClickMenu_Copy");
            this.ctmGridRightClickMenu_Copy.Click += new System.EventHandler(this.ctmGridRightClickMenu_Copy_Click);
            // 
            // ctmGridRightClickMenu_Paste
            // 
            this.ctmGridRightClickMenu_Paste.Name = "ctmGridRightClickMenu_Paste";
            resources.ApplyResources(this.ctmGridRightClickMenu_Paste, "ctmGridRightClickMenu_Paste");
            this.ctmGridRightClickMenu_Paste.Click += new System.EventHandler(this.ctmGridRightClickMenu_Paste_Click);
            // 
            // iGrid1DefaultColHdrStyle
            // 
            this.iGrid1DefaultColHdrStyle.SortInfoVisible = iGBool.True;
            resources.ApplyResources(this.iGrid1DefaultColHdrStyle, "iGrid1DefaultColHdrStyle");
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // frmStackingBreakout
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.igStackingBreakout);
            this.MinimizeBox = false;
            this.Name = "frmStackingBreakout";
            this.ShowInTaskbar = false;
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmStackingBreakout_FormClosing);
            this.Load += new System.EventHandler(this.frmStackingBreakout_Load);
            ((System.ComponentModel.ISupportInitialize)(this.igStackingBreakout)).EndInit();
            this.ctmGridRightClickMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
