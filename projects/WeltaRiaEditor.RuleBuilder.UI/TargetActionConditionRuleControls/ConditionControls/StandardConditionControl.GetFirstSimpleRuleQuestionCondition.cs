using System;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.RuleBuilder.Core;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    /// <summary>
    /// Use this class as a base to create a condition rule consisting of one or more unique rule conditions.
    /// </summary>
    public partial class StandardConditionControl : BaseControl
    {
        /// <summary>
        /// Returns the Simple Rule Question which was colleced from the rules main criteria page
        /// </summary>
        /// <returns></returns>
        public SimpleRuleQuestion GetFirstSimpleRuleQuestionCondition()
        {

            SimpleRuleQuestion SimpleRuleQuestionCondition = new SimpleRuleQuestion();

            bool bFound = false;
            //Loop through each of the rows in the iGridConditions grid and find the first simple qusetion column

            foreach (iGRow oRow in this.iGridConditions.Rows)
            {
                if (oRow.Type == iGRowType.Data)
                {
                    // The placeholder row stands in for an empty case and has no '^' fields to
                    // parse.
                    if (oRow.Tag.ToString() != "PlaceHolderRow")
                    {
                        string[] StrRowTags;

                        // Tag fields: 1 is the lookup column type, 2 is the question or metadata
                        // type, 3 is a GUID, and 4 and 5 are names. A tag with fewer fields throws
                        // IndexOutOfRange.
                        StrRowTags = oRow.Tag.ToString().Split(Convert.ToChar("^"));

                        if (StrRowTags[1] != "")
                        {
                            switch ((RuleLookupColumnTypes)(Convert.ToInt32(StrRowTags[1])))
                            {
                                // Dimension rows leave bFound false, so the search goes on to the
                                // next row.
                                case RuleLookupColumnTypes.Dimension:
                                    //Do Not do Anything here.  If the fisrst Question was a dimension we want to ignore it
                                    break;
                                case RuleLookupColumnTypes.Question:
                                    SimpleRuleQuestionCondition.QuestionID = new System.Guid(StrRowTags[3]);
                                    SimpleRuleQuestionCondition.GroupName = StrRowTags[4];
                                    SimpleRuleQuestionCondition.QuestionName = StrRowTags[5];
                                    SimpleRuleQuestionCondition.Type = (SimpleRuleQuestionTypes) Convert.ToInt32(StrRowTags[2]);

                                    bFound = true;
                                    break;
                                case RuleLookupColumnTypes.ActionCode:
                                    SimpleRuleQuestionCondition.Type = SimpleRuleQuestionTypes.InternalActionCode;
                                    bFound = true;
                                    break;
                                case RuleLookupColumnTypes.RuleDatabase:
                                    SimpleRuleQuestionCondition.Type = SimpleRuleQuestionTypes.RuleDatabase;
                                    bFound = true;
                                    break;
                                case RuleLookupColumnTypes.Metadata:

                                    //Set the Dimension ID equal to the Meta Data Key
                                    SimpleRuleQuestionCondition.DimensionID = new System.Guid(StrRowTags[3]);

                                    SimpleRuleQuestionCondition.DimensionName = StrRowTags[4];
                                    SimpleRuleQuestionCondition.Type = (SimpleRuleQuestionTypes)Convert.ToInt32(StrRowTags[2]);
                                    bFound = true;
                                    break;
                                default:
                                    break;
                            }
                        }
                        // Only the first row of a matching type is used. If none matches, a
                        // default SimpleRuleQuestion is returned, not null.
                        if (bFound == true)
                        {
                            break;
                        }
                    }
                }
            }
            return SimpleRuleQuestionCondition;
        }

        #region Overrides
        /// <summary>
        /// Sets the source rule of the control.
        /// </summary>
        protected virtual void OnSourceRuleChanged()
        {
            //Populate the available fields treeview
            PopulateAvailableFieldTreeView();
        }

        protected virtual void OnCurrentAvailableFieldChanged()
        {
            //Look at the current node and enable/disable the Associate button based on which node is selected.
            bool bEnable = false;

            TreeNode currentNode = this.tvAvailableFields.SelectedNode;

            // Root nodes are assignable only for detail drawings. The other roots are category
            // headers.
            if (currentNode.Parent == null)
            {
                if (currentNode.Name == NODENAME_DETAIL_DRAWINGS)
                {
                    bEnable = true;
                }
            }
            else
            {
                // Nodes below level 2 are individual dimensions or questions and are always
                // assignable.
                if (currentNode.Level > 2)
                {
                    //if the current node is a dimension or a question then we should allow the user to click the associate button
                    bEnable = true;
                }
                else
                {
                    //Check for LookRows or Functions directly so that the node names do not have to match the key values
                    switch (currentNode.Name)
                    {
                        //METADATA NODES**
                        case NODENAME_CONFIGURATOR_CONTEXT:
                        case NODENAME_INTERNALUSER:
                        case "Series":
                        case "ProductType":
                        case "Shape":
                        case "ShapeType":
                        case "ProductConfiguration":
                        case "BaseProductType":
                        case "SubUnitType":
                        case "SubUnitName":
                        case "GrilleApp":
                        case "GrillePattern":
                        case "CustomSizing":
                        case "WindowLocation":
                        case "MullValueQuestion":
                        case "MullLength":
                        case "MullThickness":
                        case "MullOption":
                        case "MullOrientation":
                        case "MullType":
                        case "WrappingWidth":
                        case "WrappingHeight":
                        case "WindowGroupWidth":
                        case "WindowGroupHeight":
                        case "QuoteEffectiveDate":
                        case "AvailableProductGroup":
                        case "Client":
                        case "ParentCulture":
                        case "ActionCode":
                        case "PricingDiscounts":
                        case "PricingPromotions":
                        case NODENAME_LOOKROW:

                            bEnable = true;
                            break;
                        default:
                            {
                                //Check to see the parent tag value
                                //METADATA NODES**
                                switch (currentNode.Parent.Name)
                                {
                                    case "CustomFunctions":
                                    case "WindowDA":
                                    case "GrillePatternQA":
                                    case "GrilleAppQA":
                                    case "SecondaryTargets":
                                    case "Layout Questions":
                                    case "ExtensibleMullQuestions":
                                    case "CustomCalculations":
                                    case "WindowGroupDimensions":
                                    case "WindowSetDimensions":

                                        //Any Custom Rule that has the functions node as a parent for child rule tag value should should be added because it is a function
                                        bEnable = true;
                                        break;
                                    default:
                                        break;
                                }
                            }
                            break;
                    }
                }

            }

            this.btnAssign.Enabled = bEnable;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The reference to the rule definition is dropped so the disposed control does not
                // keep it alive.
                oSourceRuleDef = null;
                if (iGridConditions != null)
                {
                    try
                    {
                        // The grid is emptied before Dispose. Any failure in the component during
                        // this step is swallowed so that Dispose still runs.
                        iGridConditions.Rows.Clear();
                        iGridConditions.Cols.Clear();
                    }
                    catch {} //This is just a preventtive measure if there was an error occuring in the underlying component
                    iGridConditions.Dispose();
                    iGridConditions = null;
                }

                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Event Handlers

        private void btnAssign_Click(object sender, System.EventArgs e)
        {
            AssignSelectedNode(false);
        }

        private void btnUnassign_Click(object sender, System.EventArgs e)
        {
            RemoveSelectedRow();
        }

        private void tvAvailableFields_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            OnCurrentAvailableFieldChanged();
        }

        private void tvAvailableFields_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Return)
            {
                if (tvAvailableFields.SelectedNode != null)
                {
                    if (btnAssign.Enabled)
                    {
                        // Enter in the tree acts like the Assign button only when that button is
                        // enabled.
                        btnAssign_Click(sender, e);
                    }
                }
            }
        }

        private void tvAvailableFields_NodeMouseDoubleClick(object sender, System.Windows.Forms.TreeNodeMouseClickEventArgs e)
        {
            // A double click assigns only the node that is already selected. This avoids a double
            // click on an expand glyph that does not change the selection.
            if (this.tvAvailableFields.SelectedNode == e.Node)
            {
                if (btnAssign.Enabled)
                {
                    btnAssign_Click(sender, e);
                }
            }
        }


        private void tsbAddCase_Click(object sender, System.EventArgs e)
        {
            AddCase();
        }

        /// <summary>
        /// This is strongly related to the type of grouping collection images for rows/cases
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsbMoveUp_Click(object sender, System.EventArgs e)
        {
            // do we have a placeholder line or a first row?  Get the current case number.  Is case number is greater than 1.
            // then perform the move up action (logic is similar but not the same as tsbMoveDown
            if (this.iGridConditions.CurRow != null && this.iGridConditions.CurRow.Type == iGRowType.Data &&
               this.iGridConditions.CurRow.Tag.ToString() != "PlaceHolderRow" && (Int32)this.iGridConditions.CurRow.Cells["Case"].Value > 1)
            {
                // Collapse state is saved before renumbering because Group rebuilds the group rows
                // and would otherwise lose which cases were collapsed.
                this.SaveCollapseState();

                this.iGridConditions.CurRow.Cells["Case"].Value = ((Int32)this.iGridConditions.CurRow.Cells["Case"].Value) - 1;
                // The row has left case n+1. If that case is now empty, a placeholder keeps the
                // case visible. If the target case held only a placeholder, that placeholder is
                // removed.
                this.AddPlaceHolderIfNeeded((Int32)this.iGridConditions.CurRow.Cells["Case"].Value + 1);
                this.RemovePlaceHolderIfNeeded((Int32)this.iGridConditions.CurRow.Cells["Case"].Value);
                this.iGridConditions.Group();

                this.RestoreCollapseState();
            }
            else //the cusor is on a group name row..  this is a totally different use case
            {
                // if the current row is not the placeholder row, then we current on a groupName row,
                //get the current case, the case for all rows above the current row
                if (this.iGridConditions.CurRow != null && this.iGridConditions.CurRow.Type != iGRowType.Data)
                {
                    // A group row's text is taken to contain ": " followed by the case number, so
                    // the number starts two characters after the colon. Text without a colon
                    // starts at index 1 instead, and non-numeric text makes Convert throw.
                    int iCurrentCase = Convert.ToInt32(this.iGridConditions.CurRow.Cells[-1].Value.ToString().Substring(this.iGridConditions.CurRow.Cells[-1].Value.ToString().IndexOf(":") + 2));

                    if (iCurrentCase > 1)
                    {
                        foreach (iGRow oRow in this.iGridConditions.Rows)
                        {
                            if (oRow.Type == iGRowType.Data) // we are only concerned with data rows vs summary rows.
                            {
                                // The current case and the case above swap numbers in a single
                                // pass. Because of the else-if, a row is never changed twice.
                                if ((Int32)oRow.Cells["Case"].Value == iCurrentCase)
                                {
                                    // Decrement all of the cases with the value of the current case
                                    oRow.Cells["Case"].Value = (iCurrentCase - 1);
                                }
                                else if ((Int32)oRow.Cells["Case"].Value == (iCurrentCase - 1))
                                {
                                    // Increment the value of all the rows with case one less than the current case.  This is the case above the group name row
                                    oRow.Cells["Case"].Value = iCurrentCase;
                                }
                            }
                        }

                        // RE SORT THE GRID DISPLAY
                        this.GroupAndKeepCollapseState();

                        // After regrouping, the group row for the moved case now shows case
                        // iCurrentCase - 1. It is found again so the cursor follows the case.
                        foreach (iGRow oRow in this.iGridConditions.Rows)
                        {
                            if (oRow.Type != iGRowType.Data)
                            {
                                if (Convert.ToInt32(oRow.Cells[-1].Value.ToString().Substring(oRow.Cells[-1].Value.ToString().IndexOf(":") + 2)) == iCurrentCase - 1)
                                {
                                    //This is the group rows for the case that was just moved up
                                    //Select the cell test in the focus column
                                    oRow.Cells[-1].Selected = true;
                                    this.iGridConditions.CurRow = oRow;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This is strongly related to the type of grouping collection images for rows/cases
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsbMoveDown_Click(object sender, System.EventArgs e)
        {
            //Do we have a placeholder or a first row.. Get the current case number is not the maximum case number.
            //Then perform the move down last

            if (this.iGridConditions.CurRow != null && this.iGridConditions.CurRow.Type == iGRowType.Data &&
                this.iGridConditions.CurRow.Tag.ToString() != "PlaceHolderRow" &&
                (Int32)this.iGridConditions.CurRow.Cells["Case"].Value < m_iCurrentCase)
            {
                this.SaveCollapseState();

                this.iGridConditions.CurRow.Cells["Case"].Value = ((Int32)this.iGridConditions.CurRow.Cells["Case"].Value) + 1;
                // This mirrors the move-up steps. The case the row left may need a placeholder,
                // and the case it entered may lose one.
                this.AddPlaceHolderIfNeeded((Int32)this.iGridConditions.CurRow.Cells["Case"].Value - 1);
                this.RemovePlaceHolderIfNeeded((Int32)this.iGridConditions.CurRow.Cells["Case"].Value);
                this.iGridConditions.Group();

                this.RestoreCollapseState();
            }
            else //the cusor is on a group name row..  this is a totally different use case
            {
                // if the current row is not the placeholder row, then we current on a groupName row.
                //get the current case, the case for all rows below, then reindx the cases to be equal
                if (this.iGridConditions.CurRow != null && this.iGridConditions.CurRow.Type != iGRowType.Data)
                {
                    // This uses the same group text parsing as move up, with the number starting
                    // two characters after the colon.
                    int iCurrentCase = Convert.ToInt32(this.iGridConditions.CurRow.Cells[-1].Value.ToString().Substring(this.iGridConditions.CurRow.Cells[-1].Value.ToString().IndexOf(":") + 2));

                    if (iCurrentCase < m_iCurrentCase)
                    {
                        foreach (iGRow oRow in this.iGridConditions.Rows)
                        {
                            if (oRow.Type == iGRowType.Data) // we are only concerned with data rows vs summary rows.
                            {
                                // The current case and the case below swap numbers in one pass,
                                // with the else-if preventing a double change.
                                if ((Int32)oRow.Cells["Case"].Value == iCurrentCase)
                                {
                                    // Increment all of the cases with the value of the current case
                                    oRow.Cells["Case"].Value = (iCurrentCase + 1);
                                }
                                else if ((Int32)oRow.Cells["Case"].Value == (iCurrentCase + 1))
                                {
                                    // Decrement the value of all the rows with case one greater than the current case.  This is the case below  the group name row
                                    oRow.Cells["Case"].Value = iCurrentCase;
                                }
                            }
                        }

                        // RE SORT THE GRID DISPLAY
                        this.GroupAndKeepCollapseState();

                        foreach (iGRow oRow in this.iGridConditions.Rows)
                        {
                            if (oRow.Type != iGRowType.Data)
                            {
                                // The group row now labelled iCurrentCase + 1 is the moved case,
                                // and it becomes current.
                                if (Convert.ToInt32(oRow.Cells[-1].Value.ToString().Substring(oRow.Cells[-1].Value.ToString().IndexOf(":") + 2)) == iCurrentCase + 1)
                                {
                                    //This is the group rows for the case that was just moved down
                                    //Select the cell test in the focus column
                                    oRow.Cells[-1].Selected = true;
                                    this.iGridConditions.CurRow = oRow;
                                    break;
                                }
                            }
                        }
                    }
                }
            }

        }

        private void tsbDelete_Click(object sender, System.EventArgs e)
        {
            RemoveSelectedRow();
        }

        private void tsbExpandAll_Click(object sender, System.EventArgs e)
        {
            foreach (iGRow row in iGridConditions.Rows)
            {
                if (row.Type != iGRowType.Data)
                {
                    row.Expanded = true;
                }
            }
        }

        private void tsbCollapseAll_Click(object sender, System.EventArgs e)
        {
            foreach (iGRow row in iGridConditions.Rows)
            {
                if (row.Type != iGRowType.Data)
                {
                    row.Expanded = false;
                }
            }
        }

        private void tsbCopy_Click(object sender, System.EventArgs e)
        {
            DoCopy();
        }

        private void tsbPaste_Click(object sender, System.EventArgs e)
        {
            DoPaste();
        }

        private void oPasteMgr_AfterCommitPaste(object sender, iGAfterCommitEditEventArgs e)
        {
            if (e.ColIndex == this.iGridConditions.Cols["Case"].Index)
            {
                int iCase;
                
                iCase = (int)(iGridConditions.Cells[e.RowIndex, e.ColIndex].Value ?? -1);

                iGridConditions.Cells[e.RowIndex, e.ColIndex].Value = m_iPasteIntoCase;

                // if inserting rows, increment case #'s if this row in group is less than next row to copy
                if (m_bInsertingCopiedRows && m_iPreviousCopiedRowCase >= 0 && m_iPreviousCopiedRowCase < iCase )
                {
                    int iCaseIncrement = m_iPasteIntoCase + 1;
                    int iNewMaxCase = iCaseIncrement;

                    // Every row, group rows included, is walked here. Any row whose case cell
                    // reads as -1 stays below iCaseIncrement and is left unchanged.
                    foreach (iGRow row in iGridConditions.Rows)
                    {
                        int iRowCase = (int)(row.Cells[e.ColIndex].Value ?? -1);
                        if (iRowCase >= iCaseIncrement)
                        {
                            iRowCase++;
                            row.Cells[e.ColIndex].Value = iRowCase;
                            if (iRowCase > iNewMaxCase)
                            {
                                iNewMaxCase = iRowCase;
                            }
                        }
                    }

                    // This is set after the loop. Otherwise the loop, which also visits this row,
                    // could renumber it along with the others.
                    iGridConditions.Cells[e.RowIndex, e.ColIndex].Value = m_iPasteIntoCase + 1;

                    // m_iCurrentCase tracks the highest case number. The move-down bounds rely on
                    // it, so it must follow the shift.
                    m_iCurrentCase = iNewMaxCase;
                }

                // This is recorded even when no shift happened, so the next pasted row compares
                // against this row's source case.
                m_iPreviousCopiedRowCase = iCase;
            }
            // Pasted cells go through the same post-edit handling as typed edits, so a pasted
            // check-where value still rebuilds its filter columns.
            iGridConditions_AfterCommitEdit(sender, e);
        }

        private void oPasteMgr_BeforeCommitPaste(object sender, iGBeforeCommitEditEventArgs e)
        {
            iGridConditions_BeforeCommitEdit(sender, e);
        }

        private void oPasteMgr_RequestRowForPaste(object sender, iGridCopyPasteManager.RequestRowForPasteEventArgs ea)
        {
            if (!ea.Halt)
            {
                // The row type text is a '^'-separated tag. Field 0 is a backslash-separated path
                // of tree node texts from the root. For a question, field 6 holds the condition
                // type; for metadata, field 5 holds it.
                string[] strRowTags = ea.RowType.ToString().Split("^".ToCharArray());
                string[] strRowTree = strRowTags[0].Split(new string[] { "\\" }, StringSplitOptions.None);

                // The paste halts by default. It is released only once a matching tree node has
                // produced a new grid row.
                ea.Halt = true;

                if (strRowTree.Length > 0)
                {
                    TreeNode n = null;

                    foreach (TreeNode node in tvAvailableFields.Nodes)
                    {
                        if (node.Text == strRowTree[0])
                        {
                            n = node;
                            break;
                        }
                    }

                    if (n != null)
                    {
                        // The path is matched one level at a time by node text. Any level with no
                        // matching child abandons the whole row.
                        for (int i = 1; i < strRowTree.Length; i++)
                        {
                            bool bFound = false;
                            foreach (TreeNode node in n.Nodes)
                            {
                                if (node.Text == strRowTree[i])
                                {
                                    n = node;
                                    bFound = true;
                                    break;
                                }
                            }
                            if (!bFound)
                            {
                                n = null;
                                break;
                            }
                        }
                    }

                    if (n == null)
                    {
                        ea.Halt = true;
                    }
                    else if (n != null)
                    {
                        // The node is selected because AssignSelectedNode works from the tree's
                        // current selection, and it raises AfterSelect like a user click would.
                        tvAvailableFields.SelectedNode = n;
                        RuleLookupColumn oLookupColumn = (RuleLookupColumn) tvAvailableFields.SelectedNode.Tag;

                        if (oLookupColumn != null)
                        {
                            switch (oLookupColumn.ColumnType)
                            {
                                case RuleLookupColumnTypes.Question:
                                    if (strRowTags.Length >= 7)
                                        {
                                        m_oInsertQuestionConditionType = (QuestionConditionTypes)Convert.ToInt32(strRowTags[6]);
                                        }
                                    break;
                                case RuleLookupColumnTypes.Metadata:
                                    if (strRowTags.Length >= 6)
                                    {
                                        m_oInsertQuestionConditionType = (QuestionConditionTypes)Convert.ToInt32(strRowTags[5]);
                                    }
                                    break;
                                default:
                                    break;
                            }
                        }

                        // The insert type is set only for the duration of this assignment, then
                        // put back to Question so a later manual assign is not affected.
                        AssignSelectedNode(true);
                        m_oInsertQuestionConditionType = QuestionConditionTypes.Question;
                        if (iGridConditions.CurRow != null)
                        {
                            ea.Halt = false;
                            // The paste manager writes the copied cells into the row
                            // AssignSelectedNode just made current.
                            ea.RowIndex = iGridConditions.CurRow.Index;
                        }
                    }
                }
            }
        }

        private void iGridConditions_CellClick(object sender, iGCellClickEventArgs e)
        {
            // Row selection is cleared back to front because removing a row from the selection
            // shrinks SelectedRows.
            for (int i = iGridConditions.SelectedRows.Count - 1; i >= 0; i--)
            {
                iGridConditions.SelectedRows[i].Selected = false;
            }

            iGridConditions.CurRow = iGridConditions.Rows[e.RowIndex];

            //Only Make the cell selected if it is not in a data row
            if (iGridConditions.Rows[e.RowIndex].Type != iGRowType.Data)
            {
                for (int i = iGridConditions.SelectedCells.Count - 1; i >= 0; i--)
                {
                    iGridConditions.SelectedCells[i].Selected = false;
                }
                iGridConditions.Rows[e.RowIndex].Cells[e.ColIndex].Selected = true;
            }
        }

        private void iGridConditions_RowHdrClick(object sender, iGRowHdrClickEventArgs e)
        {
            for (int i = iGridConditions.SelectedCells.Count - 1; i >= 0; i--)
            {
                iGridConditions.SelectedCells[i].Selected = false;
            }
            iGridConditions.CurRow = iGridConditions.Rows[e.RowIndex];
        }

        private void iGridConditions_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Only plain Ctrl is matched here, so Ctrl+Shift+C and Ctrl+Shift+V are ignored.
            if ((e.Modifiers == System.Windows.Forms.Keys.Control) && (e.KeyCode == System.Windows.Forms.Keys.C))
            {
                DoCopy();
            }
            else if ((e.Modifiers == System.Windows.Forms.Keys.Control) && (e.KeyCode == System.Windows.Forms.Keys.V))
            {
                DoPaste();
            }
        }

        private void chkDisableRuleBox_CheckedChanged(object sender, EventArgs e)
        {
            if (this.chkDisableRuleBox.Checked)
            {
                this.SourceRuleDefinition.Disabled = true;
            }
            else
            {
                this.SourceRuleDefinition.Disabled = false;
            }
        }
        #endregion

        #region Grid Events

        private void iGridConditions_BeforeCommitEdit(object sender, iGBeforeCommitEditEventArgs e)
        {
        }
        private void iGridConditions_AfterCommitEdit(object sender, iGAfterCommitEditEventArgs e)
        {
            iGCol column = iGridConditions.Cols[e.ColIndex];
            if (column.Key == COLKEY_CHECKWHERE)            //If a new condition target type is chosen, then we need to update sub columns
            {
                object oCurVal = column.Cells[e.RowIndex].Value;
                // Only a real ConditionTargetType value rebuilds the filter columns. A null or
                // other value leaves them as they are.
                if ((oCurVal != null) && (oCurVal is ConditionTargetType))
                {
                    SetupConditionTargetFilterColumns(e.RowIndex, (ConditionTargetType)oCurVal, null);
                }
            }
        }

        #endregion
    }
}
