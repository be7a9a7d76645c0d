/*
 * Edits the conditions of a rule in the iGridConditions grid, where conditions are grouped into
 * numbered OR cases under group header rows (any row whose Type is not Normal) built by
 * iGridConditions.Group(). A case with no conditions holds one read-only placeholder row tagged
 * "PlaceHolderRow", so the case stays visible and validation can report it. m_iCurrentCase holds
 * the highest case number, and CleanUpCases renumbers cases so they stay contiguous after
 * deletions. AddCase, RemoveSelectedRow, CleanUpCases, DoPaste and ReloadCustomFunctions finish by
 * calling GroupAndKeepCollapseState, which saves each group's expanded state by case number in
 * m_dicCollapseState, regroups, and restores it. LoadRuleDetails fills the grid and shows columns
 * by rule type, AreRuleDetailsValid checks the rows, and SaveDetailsToRule writes them back
 * through UpdateRuleConditions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using WeltaRiaEditor.RuleBuilder.UI.Core;
using WeltaRiaEditor.RuleBuilder.UI.Core.Base;
using WeltaRiaEditor.RuleBuilder.UI.FormCommon;
using WeltaRiaEditor.RuleBuilder.UI.Helpers;
using WeltaRiaEditor.RuleBuilder.UI.Properties;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.Base;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls.Base;

using iGrid = TenTec.Windows.iGridLib.iGrid;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.RuleBuilder.UI;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls;
using System.Globalization;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    public partial class StandardConditionControl : BaseControl
    {
        /// <summary>
        /// Builds a code from the tree indexes of up to four nested nodes in tvAvailableFields,
        /// looked up by key level by level: "PN" plus the four-digit index of the top node, then
        /// "SN" plus a four-digit index for each deeper level given. For example, a top node at
        /// index 2 and a child at index 15 give "PN0002SN0015". An empty sNode1 returns an empty
        /// string, and each empty later argument ends the walk at that level.
        /// </summary>
        private string GetFieldAuxValue(string sNode1,
                                        string sNode2,
                                        string sNode3 = "",
                                        string sNode4 = "")
        {
            //create a string that can be used to retrieve the treenode path from the condition after the rule has been modified
            string sOptionNode = "";

            //Class
            if (sNode1 != "")
            {
                // The TreeNodeCollection string indexer finds a node by its Name and returns null
                // when no node has that key, so a node removed from the tree since the condition
                // was saved takes the else branch.
                if (tvAvailableFields.Nodes[sNode1] != null)
                {
                    // PadLeft only adds zeros up to four characters, so an index of 10000 or more
                    // gives a five-digit part and the code gets longer.
                    sOptionNode = "PN" + tvAvailableFields.Nodes[sNode1].Index.ToString().PadLeft(4, '0');

                    //DataSource
                    if (sNode2 != "")
                    {
                        // Each deeper lookup repeats the full path from the root; only the levels
                        // that were found reach this point.
                        if (tvAvailableFields.Nodes[sNode1].Nodes[sNode2] != null)
                        {
                            sOptionNode += "SN" + tvAvailableFields.Nodes[sNode1].Nodes[sNode2].Index.ToString().PadLeft(4, '0');

                            //Field
                            if (sNode3 != "")
                            {
                                if (tvAvailableFields.Nodes[sNode1].Nodes[sNode2].Nodes[sNode3] != null)
                                {
                                    sOptionNode += "SN" + tvAvailableFields.Nodes[sNode1].Nodes[sNode2].Nodes[sNode3].Index.ToString().PadLeft(4, '0');

                                    //Sub Field
                                    if (sNode4 != "")
                                    {
                                        if (tvAvailableFields.Nodes[sNode1].Nodes[sNode2].Nodes[sNode3].Nodes[sNode4] != null)
                                        {
                                            sOptionNode += "SN" + tvAvailableFields.Nodes[sNode1].Nodes[sNode2].Nodes[sNode3].Nodes[sNode4].Index.ToString().PadLeft(4, '0');
                                        }
                                        else
                                        {
                                            // A missing node at any level appends a DELETED marker
                                            // and stops there, so nothing after it is added; for
                                            // example a missing fourth node gives
                                            // "PN0002SN0015SN0003SNDELETED".
                                            sOptionNode += "SNDELETED";
                                        }
                                    }
                                }
                                else
                                {
                                    sOptionNode += "SNDELETED";
                                }
                            }
                        }
                        else
                        {
                            sOptionNode += "SNDELETED";
                        }
                    }
                }
                else
                {
                    // A missing top node gives just "PNDELETED", since sOptionNode is still empty
                    // at this point.
                    sOptionNode += "PNDELETED";
                }
            }

            return sOptionNode;
        }

        /// <summary>
        /// Starts a new OR case: the counter goes up first, so the new placeholder row takes the
        /// next case number, for example case 3 when two cases exist.
        /// </summary>
        private void AddCase()
        {
            m_iCurrentCase++;

            // Rows.Add appends the row at the end of the grid; the regroup at the end of this
            // method moves it under its own case header.
            TenTec.Windows.iGridLib.iGRow oNewRow = iGridConditions.Rows.Add();

            // The placeholder is read-only, so the user cannot type into the prompt text; it is
            // replaced when a condition is added to the case.
            oNewRow.CellStyle.ReadOnly = iGBool.True;
            oNewRow.Cells["Case"].Value = m_iCurrentCase;

            //populate the rest of the fields in the row
            oNewRow.Cells["Field"].Value = Strings.AddAConditionToThisCase;

            //mark the row as a placeholder so validation will know what to do with it
            oNewRow.Tag = "PlaceHolderRow";

            // The Case column header text is set to Strings.OrCase each time a case is added.
            iGridConditions.Cols["Case"].Text = Strings.OrCase;

            //show the blank row in the new case to give the user a visual prompt of what to do next
            SelectNewCondition(oNewRow);

            // Reposition the new row
            GroupAndKeepCollapseState();
        }

        /// <summary>
        /// Records, for each group header row, whether it is expanded, keyed by the case number
        /// read from the row just below the header. The index check stops it from reading past the
        /// last row, and a header with a null case below it is skipped. Only the first header seen
        /// for a case is stored, because an existing key is never overwritten.
        /// </summary>
        private void SaveCollapseState()
        {
            // Store the state so that we can restore it after grouping
            foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
            {
                // Ignore new rows
                if (oGridRow.Type != iGRowType.Normal && iGridConditions.Rows.Count > (oGridRow.Index + 1) && iGridConditions.Rows[oGridRow.Index + 1].Cells["Case"].Value != null && !m_dicCollapseState.ContainsKey(iGridConditions.Rows[oGridRow.Index + 1].Cells["Case"].Value.ToString()))
                {
                    // The key is the case value as a string, such as "2", which
                    // RestoreCollapseState builds the same way after regrouping.
                    m_dicCollapseState.Add(iGridConditions.Rows[oGridRow.Index + 1].Cells["Case"].Value.ToString(), oGridRow.Expanded);
                }
            }
        }

        /// <summary>
        /// Applies the saved expanded states to the header rows produced by the latest Group()
        /// call, matching each header to its case through the row below it. Headers whose case has
        /// no saved state, such as one just added, keep the state Group() gave them.
        /// </summary>
        private void RestoreCollapseState()
        {
            // If there are rows and we track some state, restore it
            foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
            {
                // Ignore new rows
                if (oGridRow.Type != iGRowType.Normal && iGridConditions.Rows.Count > (oGridRow.Index) && m_dicCollapseState.ContainsKey(iGridConditions.Rows[oGridRow.Index + 1].Cells["Case"].Value.ToString()))
                {
                    // Setting Expanded here restores what the user had open or closed before the
                    // grid was rebuilt.
                    oGridRow.Expanded = m_dicCollapseState[iGridConditions.Rows[oGridRow.Index + 1].Cells["Case"].Value.ToString()];
                }
            }

            // Update first group header since that column will now be hidden
            if (iGridConditions.Rows.Count > 0 && iGridConditions.Rows[0].Type != iGRowType.Normal)
            {
                // Cells[-1] holds the group row's text; the first header is given Strings.Case1 as
                // its text.
                iGridConditions.Rows[0].Cells[-1].Value = Strings.Case1;
            }
            
            // A fresh dictionary clears the saved states, so the next SaveCollapseState starts
            // empty; SaveCollapseState never overwrites a key, so without this old states would
            // stay in place.
            m_dicCollapseState = new Dictionary<string, bool>();
        }

        /// <summary>
        /// The order matters: states must be read from the old header rows before Group() rebuilds
        /// them and applied to the new ones after.
        /// </summary>
        private void GroupAndKeepCollapseState()
        {
            // Saves before Group() because the header rows are rebuilt by it and the current
            // Expanded values would be lost.
            SaveCollapseState();
            this.iGridConditions.Group();
            RestoreCollapseState();
        }

        /// <summary>
        /// Clears every selection in the grid, then selects the row's Field cell, makes the row
        /// current and gives the grid focus, so the user's next action starts on that row.
        /// </summary>
        private void SelectNewCondition(TenTec.Windows.iGridLib.iGRow oNewRow)
        {
            iGridHelper.ClearGridSelections(iGridConditions, true, true);
            oNewRow.Cells["Field"].Selected = true;
            iGridConditions.CurRow = oNewRow;
            iGridConditions.Focus();
        }

        /// <summary>
        /// Deletes the current selection and does nothing when there is no current row. With more
        /// than one row selected, only condition rows that all share one case are deleted; with one
        /// row, a condition row is deleted, a placeholder is left alone, and a header row deletes
        /// its whole case. Any deletion then regroups the grid.
        /// </summary>
        private void RemoveSelectedRow()
        {
            if (iGridConditions.CurRow != null)
            {
                TenTec.Windows.iGridLib.iGSelectedRowsCollection oSelectedRows = iGridConditions.SelectedRows;

                if (oSelectedRows.Count > 1)
                {
                    // Row indexes are collected first and removed after the loop, so the
                    // selected-rows collection is not changed while it is being enumerated.
                    List<int> iRowsToDelete = new List<int>();
                    bool bMulti = true;
                    // Holds the case of the first condition row seen; -1 means no condition row
                    // has been seen yet.
                    int iCaseToAddTo = -1;

                    foreach (TenTec.Windows.iGridLib.iGRow oRow in oSelectedRows)
                    {
                        // Normal rows are conditions or placeholders; any other type is a group
                        // header.
                        if (oRow.Type == iGRowType.Normal)
                        {
                            if (oRow.Tag.ToString() != "PlaceHolderRow")
                            {
                                // The Case cell must hold a boxed int for this cast to work;
                                // AddCase and AddPlaceHolderIfNeeded store ints there.
                                int iCurrentCase = (int)oRow.Cells["Case"].Value;
                                if (iCaseToAddTo == -1)
                                {
                                    iCaseToAddTo = iCurrentCase;
                                    iRowsToDelete.Add(oRow.Index);
                                }
                                else
                                {
                                    if (iCaseToAddTo == iCurrentCase)
                                    {
                                        iRowsToDelete.Add(oRow.Index);
                                    }
                                    else
                                    {
                                        // A selected condition row from a second case cancels the
                                        // whole delete; bMulti false leads to the message below
                                        // and nothing is removed.
                                        bMulti = false;
                                        break;
                                    }
                                }
                            }
                            else
                            {
                                // Selected placeholders are skipped, so they are neither deleted
                                // nor checked for their case.
                                continue;
                            }
                        }
                        else
                        {
                            // A header row in the selection cancels everything: the list is
                            // cleared and bMulti is set true, so only this message is shown and
                            // the delete step below has nothing to remove.
                            MessageBox.Show(this, Strings.CannotDeleteBothCaseRowNCodition, this.ParentForm?.Text);
                            iRowsToDelete.Clear();
                            bMulti = true;
                            break;
                        }
                    }

                    if (!bMulti)
                    {
                        MessageBox.Show(this, Strings.CannotDeleteMultipleConditionrows, this.ParentForm?.Text);
                    }
                    else
                    {
                        //delete rows
                        if (iRowsToDelete.Count > 0)
                        {
                            //Sort the list
                            iRowsToDelete.Sort();
                            //Make it descending
                            iRowsToDelete.Reverse();

                            foreach (int iRow in iRowsToDelete)
                            {
                                iGridConditions.Rows.RemoveAt(iRow);
                            }

                            // If those deletions emptied the case, a placeholder is put back so
                            // the case stays in the grid.
                            AddPlaceHolderIfNeeded(iCaseToAddTo);
                        }
                    }
                }
                else 
                {
                    // With a single selection, the current row decides what happens.
                    if (iGridConditions.CurRow.Type == iGRowType.Normal)
                    {
                        if (iGridConditions.CurRow.Tag.ToString() != "PlaceHolderRow")
                        {
                            //get the case number before deleting the row
                            int iCaseToAddTo = (int)iGridConditions.CurRow.Cells["Case"].Value;
                            //delete the row
                            iGridConditions.Rows.RemoveAt(iGridConditions.CurRow.Index);
                            //make sure there is still a placeholder so the user knows this case still needs conditions or cannot be removed
                            AddPlaceHolderIfNeeded(iCaseToAddTo);
                        }
                        else
                        {
                            //dont do anything - cannot delete the placeholder
                        }
                    }
                    else
                    {
                        //they are trying to remove the case header
                        string sCaseToRemove = "";
                        // The case number is read from the header text after the colon, skipping
                        // the colon and the character after it; for text ending in ": 3" the
                        // result is "3", which is then compared with the Case cells as strings.
                        sCaseToRemove = iGridConditions.CurRow.Cells[-1].Value.ToString().Substring(iGridConditions.CurRow.Cells[-1].Value.ToString().IndexOf(':') + 2);

                        // Walks from the last row up to the header and removes every condition and
                        // placeholder row of that case; going backwards keeps the indexes still to
                        // be checked valid after each removal.
                        for (int iRowToCheck = iGridConditions.Rows.Count - 1; iRowToCheck >= iGridConditions.CurRow.Index; iRowToCheck--)
                        {
                            if (iGridConditions.Rows[iRowToCheck].Type == iGRowType.Normal && iGridConditions.Rows[iRowToCheck].Cells["Case"].Value.ToString() == sCaseToRemove)
                            {
                                iGridConditions.Rows.RemoveAt(iRowToCheck);
                            }
                        }

                        // The removed case leaves a gap in the numbering, which CleanUpCases
                        // closes; no placeholder is added, so the case disappears.
                        CleanUpCases();
                    }
                }

                // Regrouping rebuilds the headers after any change above and keeps the expanded
                // state of the remaining cases.
                GroupAndKeepCollapseState();
            }
        }

        /// <summary>
        /// Appends a placeholder row for the case when no Normal row of that case remains.
        /// Placeholders count as rows of the case, so a case that still has its placeholder never
        /// gets a second one; bAddPlaceHolder turns true when a row of the case is found.
        /// </summary>
        private void AddPlaceHolderIfNeeded(int iCaseToAddTo)
        {
            //Look for remaining non-placeholder rows in the same case
            bool bAddPlaceHolder = false;

            // Header rows are skipped because their Case cell is not read; only Normal rows carry
            // a case number.
            foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
            {
                if (oGridRow.Type == iGRowType.Normal)
                {
                    if ((int)oGridRow.Cells["Case"].Value == iCaseToAddTo)
                    {
                        //found a matching case so no need to place a placeholder
                        bAddPlaceHolder = true;
                        break;
                    }
                }
            }

            // For example, deleting the only condition of case 2 leaves no row with case 2, so a
            // placeholder for case 2 is added.
            if (!bAddPlaceHolder)
            {
                //add the placeholder over again into this case
                TenTec.Windows.iGridLib.iGRow oNewRow = iGridConditions.Rows.Add();

                oNewRow.CellStyle.ReadOnly = iGBool.True;
                oNewRow.Cells["Case"].Value = iCaseToAddTo;
                oNewRow.Cells["Field"].Value = Strings.AddAConditionToThisCase;
                // The tag is what every other method uses to recognise this row as a placeholder.
                oNewRow.Tag = "PlaceHolderRow";                
            }
        }

        /// <summary>
        /// setup a new rule
        /// </summary>
        /// <returns></returns>
        private SimpleRule SetupNewRuleToUse()
        {
            // m_iNumOfAndOrRules is pre-incremented, so each rule made here gets the next order
            // number, for example 4 after three earlier rules.
            SimpleRule oNewRule = new SimpleRule()
            {
                RuleConditionSearchString = "",
                RuleConditionSearchType = RuleConditionSearchType.None,
                RuleOrder = ++m_iNumOfAndOrRules,
                ConditionTypes = SimpleRuleConditionDesignations.GetDefault(),
                ID = -1,
                Source = new SimpleRuleQuestion()
            };

            return oNewRule;
        }

        /// <summary>
        /// Removes the placeholder of a case once that case also holds a real condition row. The
        /// test runs after each row, so the removal happens as soon as both kinds have been seen,
        /// and only one placeholder is removed. This method does not regroup the grid.
        /// </summary>
        private void RemovePlaceHolderIfNeeded(int iCaseToRemoveFrom)
        {
            int iPlaceHolderRowIndex = -1;
            bool bRowToRemoveIsPresent = false;

            foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
            {
                if (oGridRow.Type == iGRowType.Normal)
                {
                    if ((int)oGridRow.Cells["Case"].Value == iCaseToRemoveFrom)
                    {
                        // Any Normal row of the case that is not a placeholder shows that the case
                        // now has a real condition.
                        if (oGridRow.Tag.ToString() != "PlaceHolderRow")
                        {
                            bRowToRemoveIsPresent = true;
                        }

                        if (oGridRow.Tag.ToString() == "PlaceHolderRow")
                        {
                            iPlaceHolderRowIndex = oGridRow.Index;
                        }
                    }
                }

                if (iPlaceHolderRowIndex != -1 && bRowToRemoveIsPresent)
                {
                    // The method returns right after RemoveAt, so the foreach does not go on over
                    // the changed row collection.
                    iGridConditions.Rows.RemoveAt(iPlaceHolderRowIndex);
                    return;
                }
            }
        }

        /// <summary>
        /// Closes gaps in case numbering after cases are removed and sets m_iCurrentCase to the
        /// highest case left. For example, with cases 1, 2 and 4 and m_iCurrentCase 4: x=3 is not
        /// found, so case 4 becomes 3, x drops back to 2 and the limit to 3; the next pass finds
        /// case 3, giving m_iCurrentCase 3.
        /// </summary>
        private void CleanUpCases()
        {
            int iActualCount = 0;

            //step one
            //get the current actual number of cases, tracking the last case number found
            for (int x = 1; x <= m_iCurrentCase; x++)
            {
                bool bFound = false;

                foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
                {
                    if (oGridRow.Type == iGRowType.Normal)
                    {
                        if ((int)oGridRow.Cells["Case"].Value == x)
                        {
                            bFound = true;
                            // iActualCount keeps the last case number found; after renumbering
                            // this equals the number of cases left, and it stays 0 when the grid
                            // has no Normal rows.
                            iActualCount = x;
                            break;
                        }
                    }
                }

                //for any case not found in the above loop start from the greater than one found in the indexer to decrement all the greater indexes appropriately
                if (!bFound)
                {
                    foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
                    {
                        if (oGridRow.Type == iGRowType.Normal)
                        {
                            // Every Normal row in a higher case moves down by one, placeholders
                            // included, so the cases above the gap shift down together.
                            if ((int)oGridRow.Cells["Case"].Value > x)
                            {
                                oGridRow.Cells["Case"].Value = (int)oGridRow.Cells["Case"].Value - 1;
                            }
                        }
                    } 

                    //drop the indexes by one since we found a missing one
                    x--;
                    // Repeating x and lowering the limit lets the same number be checked again
                    // after the shift, so a second gap right after the first is also closed.
                    m_iCurrentCase--;
                }
            }

            // With an empty grid the loop ends with m_iCurrentCase at 0, and iActualCount 0 gives
            // the same value here.
            m_iCurrentCase = iActualCount;

            GroupAndKeepCollapseState();
        }


        /// <summary>
        /// Copies to the clipboard through iGridCopyPasteManager: selected cells when no whole row
        /// is selected, otherwise the selected condition rows. Header rows and placeholders are
        /// left out of a row copy.
        /// </summary>
        private void DoCopy()
        {
            // If no rows are selected copy what we can
            if (iGridConditions.SelectedRows.Count == 0)
            {
                // With nothing selected at all, nothing is copied.
                if (iGridConditions.SelectedCells.Count != 0)
                {
                    iGridCopyPasteManager oCopyMgr = new iGridCopyPasteManager();
                    if (oCopyMgr.CanCopyCellsToClipboard(iGridConditions))
                        oCopyMgr.CopyCellsToClipboard(iGridConditions);
                }
            }
            else
            {
                iGridCopyPasteManager oCopyMgr = new iGridCopyPasteManager();

                // The two lists run in parallel: each copied row sits at the same position as its
                // Tag string.
                List<TenTec.Windows.iGridLib.iGRow> pCopiedRows = new List<TenTec.Windows.iGridLib.iGRow>(iGridConditions.SelectedRows.Count);
                List<string> pCopiedRowsActionString = new List<string>(iGridConditions.SelectedRows.Count);
                int iConditionRows = 0;
                // Rows are walked in grid order instead of selection order, so the copied rows
                // keep the order they have in the grid.
                foreach (iGRow oRow in iGridConditions.Rows)
                {
                    if (oRow.Selected && oRow.Type == iGRowType.Normal && oRow.Tag.ToString() != "PlaceHolderRow")
                    {
                        pCopiedRows.Add(oRow);
                        // The Tag string of each row is passed along with the row to
                        // CopyRowsToClipboard.
                        pCopiedRowsActionString.Add(oRow.Tag.ToString());

                        iConditionRows++;
                    }
                }

                oCopyMgr.CopyRowsToClipboard(pCopiedRows, pCopiedRowsActionString);

            }

        }

        /// <summary>
        /// Pastes from the clipboard into the grid, preferring whole rows over cells when both can
        /// be pasted, then regroups the grid.
        /// </summary>
        private void DoPaste()
        {
            // Force update of grid from any manual edits
            iGridConditions.CommitEditCurCell();

            // A new manager is made for each paste, so the handlers attached below only see this
            // paste.
            iGridCopyPasteManager oCopyMgr = new iGridCopyPasteManager();

            // These two fields are reset before every paste; m_bInsertingCopiedRows is then set
            // true only when rows are pasted.
            this.m_iPreviousCopiedRowCase = -1;
            this.m_bInsertingCopiedRows = false;

            //rows or cells differ in the way they're applied
            if (oCopyMgr.CanPasteRowsFromClipboard(iGridConditions))
            {
                m_bInsertingCopiedRows = true;
                // The handlers are attached just for the paste call and detached right after;
                // removal with new delegate instances works because delegates compare equal when
                // target and method match.
                oCopyMgr.RequestRowForPaste += new iGridCopyPasteManager.RequestRowForPasteHandler(oPasteMgr_RequestRowForPaste);
                oCopyMgr.BeforeCommitPaste += new iGBeforeCommitEditEventHandler(oPasteMgr_BeforeCommitPaste);
                oCopyMgr.AfterCommitPaste += new iGAfterCommitEditEventHandler(oPasteMgr_AfterCommitPaste);

                // PasteRowsFromClipboard is called on the grid with true as its second argument.
                oCopyMgr.PasteRowsFromClipboard(iGridConditions, true);

                oCopyMgr.RequestRowForPaste -= new iGridCopyPasteManager.RequestRowForPasteHandler(oPasteMgr_RequestRowForPaste);
                oCopyMgr.BeforeCommitPaste -= new iGBeforeCommitEditEventHandler(oPasteMgr_BeforeCommitPaste);
                oCopyMgr.AfterCommitPaste -= new iGAfterCommitEditEventHandler(oPasteMgr_AfterCommitPaste);
            }
            else if (oCopyMgr.CanPasteCellsFromClipboard(iGridConditions))
            {
                oCopyMgr.BeforeCommitPaste += new iGBeforeCommitEditEventHandler(oPasteMgr_BeforeCommitPaste);
                oCopyMgr.AfterCommitPaste += new iGAfterCommitEditEventHandler(oPasteMgr_AfterCommitPaste);

                oCopyMgr.PasteCellsFromClipboard(iGridConditions);

                oCopyMgr.BeforeCommitPaste -= new iGBeforeCommitEditEventHandler(oPasteMgr_BeforeCommitPaste);
                oCopyMgr.AfterCommitPaste -= new iGAfterCommitEditEventHandler(oPasteMgr_AfterCommitPaste);
            }

            // Regrouping runs even when nothing could be pasted.
            GroupAndKeepCollapseState();
        }


        /// <summary>
        /// Greys the cell and makes it read-only and not selectable; EnableCell undoes all three
        /// settings.
        /// </summary>
        private void DisableCell(TenTec.Windows.iGridLib.iGCell Cell)
        {
            Cell.BackColor = System.Drawing.Color.LightGray;
            Cell.ReadOnly = iGBool.True;
            Cell.Selectable = iGBool.False;
        }

        private void EnableCell(TenTec.Windows.iGridLib.iGCell Cell)
        {
            // SystemColors.Window follows the user's colour scheme, so the restored cell matches
            // other editable cells.
            Cell.BackColor = System.Drawing.SystemColors.Window;
            Cell.ReadOnly = iGBool.False;
            Cell.Selectable = iGBool.True;
        }

        /// <summary>
        /// Turns the cell into an editable check box whose bool value is taken from oCondition,
        /// centred in the cell.
        /// </summary>
        private void PopulateVisibilityCondition(bool oCondition, TenTec.Windows.iGridLib.iGCell Cell)
        {
            Cell.Type = iGCellType.Check;
            Cell.ReadOnly = iGBool.False;

            Cell.ValueType = typeof(bool);

            Cell.Value = oCondition;
            Cell.ImageAlign = iGContentAlignment.MiddleCenter;
        }

        /// <summary>
        /// Brings custom function conditions in line with the current function definitions: it
        /// rebuilds the field tree, removes conditions whose function no longer has a name, and
        /// updates the tag and Field text of those whose name changed. Nothing happens when
        /// CustomFunctionType is NoCustomFunction.
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            if (CustomFunctionType != CustomFunctionTypes.NoCustomFunction)
            {
                PopulateAvailableFieldTreeView();

                // Rows are walked from the bottom up because a row may be removed at index i; rows
                // below i have already been checked, so any placeholder appended at the end is not
                // checked.
                for (int i = (iGridConditions.Rows.Count - 1); i >= 0; i--)
                {
                    TenTec.Windows.iGridLib.iGRow gr = iGridConditions.Rows[i];
                    // Ignore placeholders
                    if (gr.Type == iGRowType.Normal && gr.Tag.ToString() != "PlaceHolderRow")
                    {
                        // The Tag is '^'-separated. Field 1 set to the CustomFunction column marks a custom function
                        // condition, field 2 holds the function ID and field 3 the name saved with
                        // the condition. A non-empty field 1 that is not a number makes
                        // Convert.ToInt32 throw.
                        string[] tagCellInfo = gr.Tag.ToString().Split("^".ToCharArray());
                        // Is this custom function 
                        if (tagCellInfo[1] != "" && Convert.ToInt32(tagCellInfo[1]) == Convert.ToInt32(RuleLookupColumnTypes.CustomFunction))
                        {
                            // Is this a custom function condition since this could be one of many user function types
                            int iFuncID = Convert.ToInt32(tagCellInfo[2]);

                            // Name from paradigm default database
                            string sFuncName = _appObject.DataAccess.GetCustomFunctionName(iFuncID); ;
                            // Name saved originally
                            string sOldDescrVal = tagCellInfo[3];

                            // A null name from GetCustomFunctionName leads to the removal of the
                            // condition, with a placeholder added back if its case becomes empty.
                            if (sFuncName == null)
                            {
                                // Function definition is deleted - need to auto remove this condition
                                int iRow = Convert.ToInt32(gr.Cells["Case"].Value);
                                iGridConditions.Rows.RemoveAt(i);
                                AddPlaceHolderIfNeeded(iRow);
                            }
                            else if (sFuncName != sOldDescrVal)
                            {
                                // Function definition name changed - need to manually update this condition
                                tagCellInfo[3] = sFuncName;

                                // Rejoins the parts with '^' after replacing part 3, so only the
                                // saved name changes and every other part of the tag is kept in
                                // place.
                                String sNewTagValue = tagCellInfo[0];
                                for (int TagVal = 1; TagVal < tagCellInfo.Length; TagVal++)
                                {
                                    sNewTagValue += "^" + tagCellInfo[TagVal];
                                }

                                gr.Tag = sNewTagValue;

                                // The visible Field text is rebuilt from
                                // Strings.CustomFunctionReturnValue with the new name.
                                gr.Cells["Field"].Value = String.Format(Strings.CustomFunctionReturnValue, sFuncName);
                            }
                        }
                    }
                }

                // Regrouping runs even when no row changed.
                GroupAndKeepCollapseState();
            }
        }

        /// <summary>
        /// Checks every Normal row and adds a message for each problem it finds. A placeholder, a
        /// null Value cell or more than 99 Normal rows stops the walk; any other failed cell check
        /// makes later cells and later rows skip their cell checks, while the row-level checks
        /// still run on later rows.
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bIsValid = true;
            int iConditionCount = 0;

            foreach (TenTec.Windows.iGridLib.iGRow oGridRow in iGridConditions.Rows)
            {
                if (oGridRow.Type == iGRowType.Normal)
                {
                    // The count includes placeholder rows, but a placeholder ends the walk at
                    // once, so in practice it counts condition rows.
                    iConditionCount++;
                    if (oGridRow.Tag.ToString() == "PlaceHolderRow")
                    {
                        // The message names the case of the empty case's placeholder row.
                        ValidationErrors.AddMessage(String.Format(Strings.RuleHasNoConditions, oGridRow.Cells["Case"].Value.ToString()));
                        bIsValid = false;
                        break;
                    }
                    else
                    {
                        if (oGridRow.Cells["Value"].Value == null)
                        {
                            ValidationErrors.AddMessage(Strings.RuleWithIncompleteConditions);
                            bIsValid = false;
                            break;
                        }
                        else
                        {
                            // The 100th Normal row reached fails this test.
                            if (iConditionCount > 99)
                            {
                                ValidationErrors.AddMessage(Strings.RuleWithTooManyConditions);
                                bIsValid = false;
                                break;
                            }

                            // Each cell is checked by its column key; columns not listed in the
                            // switch are not checked.
                            foreach (TenTec.Windows.iGridLib.iGCell oCell in oGridRow.Cells)
                            {
                                if (!bIsValid)
                                {
                                    break;
                                }

                                switch (oCell.ColKey)
                                {
                                    case "Field":
                                        if (oCell.Value == null || oCell.Value.ToString() == string.Empty)
                                        {
                                            // The row's grid index is put in this message, not its
                                            // case number.
                                            ValidationErrors.AddMessage(string.Format(Strings.RuleHasNoFieldValue, oGridRow.Index.ToString()));
                                            bIsValid = false;
                                        }
                                        break;
                                    case COLKEY_RELATIONSHIP:
                                        // A relationship is missing when the cell is empty or
                                        // GetSelectedRelationship returns ConditionTypes.None.
                                        if (oCell.Value == null || this.GetSelectedRelationship(oGridRow) == ConditionTypes.None)
                                        {
                                            ValidationErrors.AddMessage(String.Format(Strings.RuleHasNoRelationTypeSpecified, oGridRow.Cells["Field"].Value.ToString()));
                                            bIsValid = false;
                                        }
                                        else if (iGridHelper.GetCellDropDownControl(oCell) != null && oCell.AuxValue == null)
                                        {
                                            ValidationErrors.AddMessage(String.Format(Strings.RuleHasInvalidRelationTypeSpecified, oGridRow.Cells["Field"].Value.ToString()));
                                            bIsValid = false;
                                        }
                                        break;
                                    case "Value":
                                        bool bUsesLike;
                                        bUsesLike = this.UsesLikeOrNotLike(oGridRow);
                                        // With Like or Not Like the value needs a wildcard: "AB*"
                                        // or "A?C" passes, "AB" fails.
                                        if (bUsesLike)
                                        {
                                            if (oCell.Value == null || oCell.Value.ToString().Length <= 0)
                                            {
                                                ValidationErrors.AddMessage(String.Format(Strings.ConditionHasNoSpecifiedValue, oGridRow.Cells["Field"].Value.ToString()));
                                                bIsValid = false;
                                            }
                                            else
                                            {
                                                if (oCell.Value.ToString().Contains("*") == false && oCell.Value.ToString().Contains("?") == false)
                                                {
                                                    ValidationErrors.AddMessage(String.Format(Strings.ConditionHasInvalidSpecifiedValue, oGridRow.Cells["Field"].Value.ToString()));
                                                    bIsValid = false;
                                                }
                                            }
                                        }
                                        else
                                        {
                                            if (oCell.Value == null || oCell.Value.ToString().Length <= 0)
                                            {
                                                ValidationErrors.AddMessage(String.Format(Strings.ConditionHasNoSpecifiedValue, oGridRow.Cells["Field"].Value.ToString()));
                                                bIsValid = false;
                                            }
                                            else if (iGridHelper.GetCellDropDownControl(oCell) != null && oCell.AuxValue == null)
                                            {
                                                ValidationErrors.AddMessage(String.Format(Strings.ConditionHasInvalidValueChooseFromDropdown, oGridRow.Cells["Field"].Value.ToString()));
                                                bIsValid = false;
                                            }
                                        }

                                        // The format checks below run only while nothing has
                                        // failed so far.
                                        if (bIsValid)
                                        {
                                            string[] tagCellInfo = oGridRow.Tag.ToString().Split("^".ToCharArray());
                                            QuestionConditionTypes eQuestionType = QuestionConditionTypes.None;
                                            // Tag part 5 holds the question type as an int; a
                                            // shorter tag or a part that does not parse leaves the
                                            // type at None.
                                            if (tagCellInfo.Length > 5)
                                            {
                                                try
                                                {
                                                    eQuestionType = (QuestionConditionTypes)int.Parse(tagCellInfo[5]);
                                                }
                                                catch
                                                {
                                                }
                                            }
                                            // Verify input data format
                                            if (eQuestionType == QuestionConditionTypes.Numeric)
                                            {
                                                float fTemp = 0;

                                                // float.TryParse without a culture uses the current
                                                // culture, so "1.5" passes where the decimal
                                                // separator is a point and "abc" fails everywhere.
                                                if (!float.TryParse(oCell.Value.ToString(), out fTemp))
                                                {
                                                    ValidationErrors.AddMessage(Strings.NumericConditonRequireNumeric);
                                                    bIsValid = false;
                                                }
                                            }
                                            else if (oCell.DropDownControl != null && oCell.DropDownControl.GetType() == typeof(iGDropDownList) && oCell.Text.Trim().Length > 0)
                                            {
                                                ((iGDropDownList)oCell.DropDownControl).SelectedItem = ((iGDropDownList)oCell.DropDownControl).GetItemByText(oCell.Text);

                                                // A value that matches no list item only adds a
                                                // message here; bIsValid is left true, so it does
                                                // not fail the validation.
                                                if (((iGDropDownList)oCell.DropDownControl).SelectedItem == null && !bUsesLike)
                                                {
                                                    ValidationErrors.AddMessage(Strings.ValueEnteredHasSpacing);
                                                }
                                            }
                                        }
                                        break;
                                    case COLKEY_CHECKWHERE:
                                        // The check-where column is checked only while it is
                                        // visible and the cell is editable; otherwise the cell is
                                        // ignored.
                                        if (this.iGridConditions.Cols[COLKEY_CHECKWHERE].Visible && oCell.ReadOnly == iGBool.False)
                                        {
                                            if (oCell.Value == null)
                                            {
                                                ValidationErrors.AddMessage(Strings.ConditonHasNoCheckWhereValueSelected);
                                                bIsValid = false;
                                            }
                                            else
                                            {
                                                if (iGridHelper.GetCellDropDownControl(oCell) != null && oCell.AuxValue == null)
                                                {
                                                    ValidationErrors.AddMessage(String.Format(Strings.ConditonHasInvalidCheckWhereValueSpecified, oGridRow.Cells["Field"].Value.ToString()));
                                                    bIsValid = false;
                                                }
                                            }
                                        }
                                        break;
                                    case COLKEY_WITHPRODUCTTYPE:
                                        // Product type is optional: an empty cell passes, and only
                                        // a typed value that has no AuxValue from the drop-down
                                        // fails.
                                        if (this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].Visible && oCell.ReadOnly == iGBool.False && oCell.Value != null && oGridRow.Cells[COLKEY_WITHPRODUCTTYPE].Value.ToString().Length > 0)
                                        {
                                            if (iGridHelper.GetCellDropDownControl(oCell) != null && oCell.AuxValue == null)
                                            {
                                                ValidationErrors.AddMessage(String.Format(Strings.ConditionHasInvalidProductType, oGridRow.Cells["Field"].Value.ToString()));
                                                bIsValid = false;
                                            }
                                        }
                                        break;
                                    case COLKEY_WITHSUBUNITNAME:
                                        if (this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].Visible && oCell.ReadOnly == iGBool.False && oCell.Value != null)
                                        {
                                            // Sub unit names are limited to 50 characters; a
                                            // 51-character name fails.
                                            if (oCell.Value.ToString().Length > 50)
                                            {
                                                ValidationErrors.AddMessage(String.Format(Strings.ConditionHasInvalidSubUnitName, oGridRow.Cells["Field"].Value.ToString()));
                                                bIsValid = false;
                                            }
                                        }
                                        break;  
                                }
                            }
                        }
                    }
                }
            }

            return bIsValid;
        }

        /// <summary>
        /// The fixed width added to the parent form when the visibility column is shown.
        /// </summary>
        private int GetConditionVisibleColumnWidth()
        {
            return 90;
        }

        /// <summary>
        /// The width added to the form for the check-where, product type and sub unit columns: 240
        /// normally, or 150 when the visibility column is already visible and has added its 90.
        /// </summary>
        private int GetConditionTargetFilterColumnsCombinedWidth()
        {
            int iCombinedWidth = 240;

            if (iGridConditions.Cols[COLKEY_VISIBILITY].Visible == true)
            {
                iCombinedWidth -= GetConditionVisibleColumnWidth();
            }

            return iCombinedWidth;
        }

        /// <summary>
        /// Loads a rule into the control: it sets the disable check box label, adds or removes the
        /// parent culture field, shows extra columns by rule type and widens the form for them,
        /// then fills the grid from the rule's conditions. It always returns true.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bIsSuccessful = true;
            this.SourceRuleDefinition = SourceRuleDef;

            if (SourceRuleDef != null && SourceRuleDef.IsGroup)
            {
                chkDisableRuleBox.Text = Strings.DisableGroup;
            }
            else
            {
                chkDisableRuleBox.Text = Strings.DisableRule;
            }

            // Check if override rule to see if parent language select field should be visible
            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
            {
                TreeNode tnParentCulture = new TreeNode();
                tnParentCulture.Name = "ParentCulture";
                tnParentCulture.Text = Strings.ParentCulture;

                if (_appObject.Config.TranslatorCultures != null && _appObject.Config.TranslatorCultures.Count > 0)
                {
                    List<CultureInfo> lstCultures = new List<CultureInfo>();
                    foreach (string sLanguageCode in _appObject.Config.TranslatorCultures)
                    {
                        int iLcid;

                        // A configured code may be a numeric LCID or a culture name; both paths do
                        // the same mapping after building the CultureInfo.
                        if (int.TryParse(sLanguageCode, out iLcid))
                        {
                            try
                            {
                                CultureInfo ciTemp = new CultureInfo(iLcid);
                                // A specific culture is replaced by its parent unless the parent
                                // is the invariant culture, so "fr-CA" becomes "fr" while "fr"
                                // stays as it is.
                                if (ciTemp.Parent.LCID != CultureInfo.InvariantCulture.LCID)
                                {
                                    ciTemp = ciTemp.Parent;
                                }

                                // The Contains check means codes that map to the same culture,
                                // such as "fr-CA" and "fr-FR", add it only once.
                                if (!lstCultures.Contains(ciTemp))
                                {
                                    lstCultures.Add(ciTemp);
                                }
                            }
                            catch
                            {
                                
                            }
                        }
                        else
                        {
                            try
                            {
                                CultureInfo ciTemp = new CultureInfo(sLanguageCode);
                                if (ciTemp.Parent.LCID != CultureInfo.InvariantCulture.LCID)
                                {
                                    ciTemp = ciTemp.Parent;
                                }

                                if (!lstCultures.Contains(ciTemp))
                                {
                                    lstCultures.Add(ciTemp);
                                }
                            }
                            catch
                            {
                            }
                        }
                    }

                    // The list is sorted with CultureComparer before it fills the drop-down items.
                    lstCultures.Sort(new CultureComparer());

                    oAvailableParentCultures.Items.Clear();

                    foreach (CultureInfo ciLang in lstCultures)
                    {
                        // Each item uses the culture name as its value and the display name as its
                        // text.
                        oAvailableParentCultures.Items.Add(ciLang.Name, ciLang.DisplayName);
                    }

                    // The key check stops a second ParentCulture node being added when details are
                    // loaded again.
                    if (!tvAvailableFields.Nodes["QuoteHeader"].Nodes.ContainsKey(tnParentCulture.Name))
                    {
                        tvAvailableFields.Nodes["QuoteHeader"].Nodes.Add(tnParentCulture);
                    }

                }
                else if (tvAvailableFields.Nodes["QuoteHeader"].Nodes.ContainsKey(tnParentCulture.Name))
                {
                    tvAvailableFields.Nodes["QuoteHeader"].Nodes.RemoveByKey(tnParentCulture.Name);
                }
            }

            switch (SourceRuleDef.RuleType)
            {
                case SimpleRuleTypes.HiddenNotAvailable:
                case SimpleRuleTypes.AvailableNotVisible:
                    // These two rule types show the visibility column and widen the form by the
                    // column's width.
                    this.m_bSetVisibilityColumnData = true;

                    iGridConditions.Cols[COLKEY_VISIBILITY].Visible = true;
                    Form oVisibleParentForm = this.iGridConditions.FindForm();
                    if (oVisibleParentForm != null) // unit test check
                    {
                        oVisibleParentForm.Width += this.GetConditionVisibleColumnWidth();
                    }
                    break;
            }
             
            // Three states: null leaves the check-where, sub unit and product type columns as they
            // are, false or true shows them and picks the drop-down labels.
            Boolean? bWindowBased;
            
            switch (SourceRuleDef.RuleType)
            {
                case SimpleRuleTypes.RequireUnit:
                case SimpleRuleTypes.RestrictUnit:
                case SimpleRuleTypes.SpecifyUnit:
                case SimpleRuleTypes.ExecuteDataTransferRule:
                case SimpleRuleTypes.CopyOption:
                case SimpleRuleTypes.ExecuteRSReport:
                case SimpleRuleTypes.ExecuteAngularRS:
                    bWindowBased = null;
                    break;
                case SimpleRuleTypes.CalculateNumericHeaderField:
                case SimpleRuleTypes.CalculateNumericTableField:
                case SimpleRuleTypes.CalculateOptionLevelNumeric:
                case SimpleRuleTypes.CalculateStringHeaderField:
                case SimpleRuleTypes.CalculateStringTableField:
                case SimpleRuleTypes.CalculateOptionLevelString:
                case SimpleRuleTypes.CalculateDateHeaderField:
                case SimpleRuleTypes.CalculateDateTableField:
                case SimpleRuleTypes.CalculateOptionLevelDate:
                case SimpleRuleTypes.AlertAuthorizeToPrice:
                case SimpleRuleTypes.Incentive:
                case SimpleRuleTypes.ConditionalCalculatedIncentive:
                case SimpleRuleTypes.LookupValueTypeIncentive:
                case SimpleRuleTypes.DisplayIncentiveValueMessage:
                case SimpleRuleTypes.DisplayIncentivePercentageMessage:
                case SimpleRuleTypes.DisplayFixedIncentiveMessage:
                case SimpleRuleTypes.DisplayPercentageOfIncentiveMessage:
                case SimpleRuleTypes.UpdatePricingRollUp:
                case SimpleRuleTypes.SetProductLevelDescription:
                case SimpleRuleTypes.CalculatePriceUsingPOPSell:
                case SimpleRuleTypes.ApplyPriceFactor:
                case SimpleRuleTypes.ExecuteCostingService:
                case SimpleRuleTypes.PriceByCounterPricingRule:
                case SimpleRuleTypes.PriceByPriceTable:
                case SimpleRuleTypes.ApplyDiscount:
                case SimpleRuleTypes.SetQuoteHeaderDescriptionToDisplayProperty:
                case SimpleRuleTypes.DisplayMessage:
                case SimpleRuleTypes.DisplayUnitDetailsMessage:
                case SimpleRuleTypes.RequireOption:
                case SimpleRuleTypes.WarnIfOptionMissing:
                case SimpleRuleTypes.ExecuteFunction:
                case SimpleRuleTypes.ExecuteCrossCheck:
                    bWindowBased = false;
                    break;
                default:
                    bWindowBased = true;
                    break;
            }

            // ShowWindowConditions being false overrides the rule type and keeps the three columns
            // as they are.
            if (!this.ShowWindowConditions)
            {
                bWindowBased = null;
            }

            if (bWindowBased != null)
            {
                // The drop-down is built before the columns are shown, so the check-where cells
                // already have their list.
                PopulateCheckWhereDropdown((Boolean)bWindowBased);
                this.iGridConditions.Cols[COLKEY_CHECKWHERE].Visible = true;
                this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].Visible = true;
                this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].Visible = true;

                Form oParentForm = this.iGridConditions.FindForm();

                if (oParentForm != null) // unit test check
                {
                   oParentForm.Width += this.GetConditionTargetFilterColumnsCombinedWidth();
                }
            }
            
            // Conditions are read in this order: for each OR rule its AND rules then the rule
            // itself, then the top-level AND rules, then the condition information itself.
            if (this.SourceRuleDefinition.ConditionInformation != null)
            {
                if (this.SourceRuleDefinition.ConditionInformation.OrRules != null)
                {
                    foreach (SimpleRule oOrRule in this.SourceRuleDefinition.ConditionInformation.OrRules)
                    {
                        if (oOrRule.AndedRules != null)
                        {
                            foreach (SimpleRule oAndRule in oOrRule.AndedRules)
                            {
                                this.GetRuleConditions(oAndRule);
                            }
                        }
                        this.GetRuleConditions(oOrRule);
                        // m_iCurrentCase is advanced once per OR rule, after that rule's
                        // conditions have been read.
                        this.m_iCurrentCase++;
                    }
                }

                if (this.SourceRuleDefinition.ConditionInformation.AndedRules != null)
                {
                    foreach (SimpleRule oAndRule in this.SourceRuleDefinition.ConditionInformation.AndedRules)
                    {
                        this.GetRuleConditions(oAndRule);
                    }
                }

                this.GetRuleConditions(this.SourceRuleDefinition.ConditionInformation);
            }

            // With no rows loaded the case counter is reset to 0, so the first AddCase creates
            // case 1.
            if (this.iGridConditions.Rows.Count == 0)
            {
                this.m_iCurrentCase = 0;
            }

            // The check box is set last, from SourceRuleDef.Disabled.
            this.chkDisableRuleBox.Checked = SourceRuleDef.Disabled;

            return bIsSuccessful;
        }

        /// <summary>
        /// Builds the check-where drop-down with four targets; the labels of the first two depend
        /// on WindowBased, and the last two are the same either way.
        /// </summary>
        private void PopulateCheckWhereDropdown(bool WindowBased)
        {
            iGDropDownList oCheckWhereDropDownList = new iGDropDownList();
            oCheckWhereDropDownList.Items.Add(new iGDropDownListItem(ConditionTargetType.FirstObject, WindowBased ? Strings.ThisUnitOrSubunit : Strings.FirstUnitOrSubunit));
            oCheckWhereDropDownList.Items.Add(new iGDropDownListItem(ConditionTargetType.AnySubObject, WindowBased ? Strings.AnySubunitInThisUnit : Strings.AnySubunitInFirstUnit ));
            oCheckWhereDropDownList.Items.Add(new iGDropDownListItem(ConditionTargetType.AnySubObjectOfAnyObject, Strings.AnyUnitSubunit));
            oCheckWhereDropDownList.Items.Add(new iGDropDownListItem(ConditionTargetType.AnyObject, Strings.AnyUnit));

            //allow only an explicit match when entering text
            oCheckWhereDropDownList.SearchAsType.DropDownMode = iGSearchAsTypeMode.Match;

            //set the combobox to be the default
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].CellStyle.DropDownControl = oCheckWhereDropDownList;
            // ReadOnlyDropDownListControl means the cell value can only be picked from the list.
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].CellStyle.TypeFlags = iGCellTypeFlags.ReadOnlyDropDownListControl;
        }

        /// <summary>
        /// Saves the grid through UpdateRuleConditions(false); any exception it throws is caught,
        /// its message is added to SaveErrors and false is returned.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bIsSaveSuccessful = true;

            try
            {
                this.UpdateRuleConditions(false);
            }
            catch (Exception ex)
            {
                bIsSaveSuccessful = false;
                SaveErrors.AddMessage(String.Format(Strings.RuleUpdateEncounteredError, ex.Message));
            }

            return bIsSaveSuccessful;
        }

    }

}
