/*
 * Turns either a selected node in tvAvailableFields or a saved SimpleRule into condition rows in
 * iGridConditions. AssignSelectedNode first works out which case the user is working in. It stores
 * that case in m_iCurrentCase and m_iPasteIntoCase, then calls one Populate…ConditionRow method
 * chosen from the node's RuleLookupColumn tag, or from the node name when there is no tag. After
 * that it removes the case's placeholder row, optionally regroups, and puts the previous
 * m_iCurrentCase back. GetRuleConditions checks the rule's properties one by one and calls a
 * Populate method for each one that is set. It then regroups and sorts the grid once by its Field
 * column.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;
using System.Xml.XPath;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;

using ZALDETIA.PKTools;
using ZALDETIA.PKToolsForms;
using TormeVex;
using WeltaRiaEditor.PKToolsDataAccess;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.RuleBuilder.Core;
using WeltaRiaEditor.RuleBuilder.UI.Forms;
using WeltaRiaEditor.EditorClassLibrary.BOM;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    public partial class StandardConditionControl : BaseControl
    {
        #region Event Handlers

        /// <summary>
        /// The tree must have a selected node, because its Tag and Name are read without a null
        /// check. When skipRegroup is true, the grid is left ungrouped until
        /// GroupAndKeepCollapseState is called some other way.
        /// </summary>
        private void AssignSelectedNode(bool skipRegroup)
        {
            int iCurrentCase;

            // -1 is only a starting value; every branch below overwrites it before it is used as a
            // row index.
            iCurrentCase = -1;
            // The focused row comes first, then the first selected row, then the last row of the
            // grid.
            if (iGridConditions.CurRow != null)
            {
                iCurrentCase = iGridConditions.CurRow.Index;
            }
            else if (iGridConditions.SelectedRows.Count > 0)
            {
                iCurrentCase = iGridConditions.SelectedRows[0].Index;
            }
            else
            {
                // With an empty grid there is no row to attach to, so a case is added first.
                // Afterwards Rows.Count - 1 is a valid index. If rows exist but none is current or
                // selected, the last row is used.
                if (iGridConditions.Rows.Count <= 0)
                {
                    this.AddCase();
                }
                iCurrentCase = iGridConditions.Rows.Count - 1;
            }


            // Up to here iCurrentCase is a row index; from here on it becomes a case number.
            // Normal rows carry the number in their "Case" cell. Other rows, such as group
            // headers, carry it in their Condition text after a colon.
            if (this.iGridConditions.Rows[iCurrentCase].Type == iGRowType.Normal)
            {
                iCurrentCase = System.Convert.ToInt32(this.iGridConditions.Rows[iCurrentCase].Cells["Case"].Value.ToString());
            }
            else
            {
                // The number is read from two characters after the colon. For example, with the
                // text "Case: 3" the colon is at index 4, so Substring(6) gives "3". If the
                // remaining text does not parse, TryParse sets iCurrentCase to 0.
                Int32.TryParse(this.iGridConditions.Rows[iCurrentCase].Cells[(int)Columns.Condition].Value.ToString().Substring(this.iGridConditions.Rows[iCurrentCase].Cells[(int)Columns.Condition].Value.ToString().IndexOf(':') + 2), out iCurrentCase);
            }

            int iTempCurrentCase = m_iCurrentCase;
            m_iCurrentCase = iCurrentCase;
            m_iPasteIntoCase = iCurrentCase;

            // An untagged node gives null and goes to the name-based branch. A Tag of any other
            // type makes this cast throw.
            RuleLookupColumn oRLC = (RuleLookupColumn)tvAvailableFields.SelectedNode.Tag;
            if (oRLC != null)
            {
                switch ((RuleLookupColumnTypes)oRLC.ColumnType)
                {
                    case RuleLookupColumnTypes.Template:
                    case RuleLookupColumnTypes.TemplateProductType:
                        // The last argument is true only for a TemplateProductType node. A plain
                        // Template node passes false, and both pass a null initial value.
                        PopulateTemplateConditionRow(new SimpleRule(), tvAvailableFields.SelectedNode.Text, oRLC.TemplateType, null, oRLC.ColumnType == RuleLookupColumnTypes.TemplateProductType);
                        break;

                    case RuleLookupColumnTypes.Question:
                    case RuleLookupColumnTypes.QuestionGrille:
                        QuestionConditionTypes eQuestionConditionType;
                        eQuestionConditionType = QuestionConditionTypes.None;
                        // This sets CheckVisibility on the question object that is held by the
                        // node's tag. The change therefore stays on that tag after this call
                        // returns.
                        oRLC.SRQ.CheckVisibility = true;
                        // Maps the question's own type to the kind of condition row. Only
                        // FreeFormNumeric can be built two ways, so it is the only type that may
                        // ask the user.
                        switch (oRLC.SRQ.QuestionType)
                        {
                            case QuestionTypes.MultiChoiceAnswer:
                                eQuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer;
                                break;
                            case QuestionTypes.FreeFormNumeric:
                                // A preset m_oInsertQuestionConditionType skips the dialog. Only
                                // when it is None does the user pick between a multi-choice
                                // condition and a numeric one.
                                if (m_oInsertQuestionConditionType == QuestionConditionTypes.None)
                                {
                                    using (SelectQuestionTypeForm form = new SelectQuestionTypeForm())
                                    {
                                        if (this.ParentForm != null)
                                        {
                                            // The dialog takes the parent form's icon when the
                                            // control is hosted in a form.
                                            form.Icon = this.ParentForm.Icon;
                                        }
                                        form.AvailableQuestionTypes.Add(new KeyValuePair<string, QuestionConditionTypes>(WeltaRiaEditor.PKToolsBusinessLogic.Strings.QuestionConditionTypes_MultiChoiceAnswer, QuestionConditionTypes.MultiChoiceAnswer));
                                        form.AvailableQuestionTypes.Add(new KeyValuePair<string, QuestionConditionTypes>(WeltaRiaEditor.PKToolsBusinessLogic.Strings.QuestionConditionTypes_FreeNumeric, QuestionConditionTypes.FreeNumeric));
                                        // If the dialog is cancelled, eQuestionConditionType stays
                                        // None.
                                        if (form.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                                        {
                                            eQuestionConditionType = form.SelectedQuestionConditionType;
                                        }
                                    }
                                }
                                else
                                {
                                    eQuestionConditionType = m_oInsertQuestionConditionType;
                                }
                                break;
                            case QuestionTypes.FreeFormText:
                                eQuestionConditionType = QuestionConditionTypes.FreeFormText;
                                break;
                            case QuestionTypes.KeyCode:
                                eQuestionConditionType = QuestionConditionTypes.FreeNumeric;
                                break;
                        }
                        // None, from a cancelled dialog or a question type not mapped above,
                        // matches no case, so no row is added. Placeholder removal and regrouping
                        // still run below.
                        switch (eQuestionConditionType)
                        {
                            case QuestionConditionTypes.MultiChoiceAnswer:
                                this.PopulateMultiChoiceQuestionConditionRow(new SimpleRule(), oRLC.SRQ);
                                break;
                            case QuestionConditionTypes.FreeFormText:
                                this.PopulateFreeTextQuestionConditionRow(new SimpleRule(), oRLC.SRQ);
                                break;
                            case QuestionConditionTypes.FreeNumeric:
                                this.PopulateFreeNumericQuestionConditionRow(new SimpleRule(), oRLC.SRQ);
                                break;
                        }
                        break;
                    case RuleLookupColumnTypes.DesignGrille:
                    case RuleLookupColumnTypes.DistributedGrille:
                        this.PopulateGrilleConditionRow(new SimpleRule(), oRLC.SRQ);
                        break;

                    case RuleLookupColumnTypes.SecondaryTarget:
                        this.PopulateSecondaryTargetConditionRow(new SimpleRule(), oRLC.SRQ);
                        break;

                    // Each Mull, Wrapping and WindowGroup row takes its relationship from the
                    // matching ConditionTypes entry of a new SimpleRule. GetRuleConditions instead
                    // passes the entry stored on the loaded rule.
                    case RuleLookupColumnTypes.MullLength:
                        {
                            // The MullLength row is given an initial value of 0, while
                            // MullThickness below passes null.
                            decimal dlValue = default(decimal);
                            this.PopulateDecimalConditionRow(dlValue, (new SimpleRule()).ConditionTypes.MullLengthCondition, Strings.Mull + "\\" + Strings.MullLength, Strings.MullLength, "Mull", "MullLength", RuleLookupColumnTypes.MullLength);
                        }
                        break;

                    case RuleLookupColumnTypes.MullThickness:
                        this.PopulateDecimalConditionRow(null, (new SimpleRule()).ConditionTypes.MullThicknessCondition, Strings.Mull + "\\" + Strings.MullThickness, Strings.MullThickness, "Mull", "MullThickness", RuleLookupColumnTypes.MullThickness);
                        break;

                    case RuleLookupColumnTypes.MullOption:
                        this.PopulateMullOptionConditionRow(new SimpleRule());
                        break;

                    case RuleLookupColumnTypes.MullOrientation:
                        this.PopulateEnumerationConditionRow(null, (new SimpleRule()).ConditionTypes.MullOrientationCondition, Strings.Mull + "\\" + Strings.MullOrientation, Strings.MullOrientation, "Mull", "MullOrientation", oAvailableMullOrientations, AllowedRelationships.EqualOnly, RuleLookupColumnTypes.MullOrientation);
                        break;

                    case RuleLookupColumnTypes.MullType:
                        this.PopulateEnumerationConditionRow(null, (new SimpleRule()).ConditionTypes.MullTypeCondition, Strings.Mull + "\\" + Strings.MullType, Strings.MullType, "Mull", "MullType", oAvailableMullTypes, AllowedRelationships.EqualOrNotEqual, RuleLookupColumnTypes.MullType);
                        break;

                    case RuleLookupColumnTypes.WrappingWidth:
                        // Float rows for width and height always start at 0 here.
                        this.PopulateFloatConditionRow((float?)0, (new SimpleRule()).ConditionTypes.WrappingWidthCondition, Strings.Wrapping + "\\" + Strings.WrappingWidth, Strings.WrappingWidth, "Wrapping", "WrappingWidth", RuleLookupColumnTypes.WrappingWidth);
                        break;

                    case RuleLookupColumnTypes.WrappingHeight:
                        this.PopulateFloatConditionRow((float?)0, (new SimpleRule()).ConditionTypes.WrappingHeightCondition, Strings.Wrapping + "\\" + Strings.WrappingHeight, Strings.WrappingHeight, "Wrapping", "WrappingHeight", RuleLookupColumnTypes.WrappingHeight);
                        break;

                    case RuleLookupColumnTypes.WindowGroupWidth:
                        this.PopulateFloatConditionRow((float?)0, (new SimpleRule()).ConditionTypes.WindowGroupWidthCondition, Strings.WindowGroup + "\\" + Strings.WindowGroupWidth, Strings.WindowGroupWidth, "WindowGroup", "WindowGroupWidth", RuleLookupColumnTypes.WindowGroupWidth);
                        break;

                    case RuleLookupColumnTypes.WindowGroupHeight:
                        this.PopulateFloatConditionRow((float?)0, (new SimpleRule()).ConditionTypes.WindowGroupHeightCondition, Strings.WindowGroup + "\\" + Strings.WindowGroupHeight, Strings.WindowGroupHeight, "WindowGroup", "WindowGroupHeight", RuleLookupColumnTypes.WindowGroupHeight);
                        break;

                    case RuleLookupColumnTypes.Custom:
                        // The node's Name, not its Text, is used as the display name, and the
                        // lookup ID is passed as a string.
                        this.PopulateCustomConditionRow(new SimpleRule(), tvAvailableFields.SelectedNode.Name, oRLC.ID.ToString());
                        break;

                    case RuleLookupColumnTypes.CustomCalculation:
                        this.PopulateCustomCalculationConditionRow(new SimpleRule(), tvAvailableFields.SelectedNode.Name, oRLC.ID.ToString());
                        break;
                }
            }
            else
            {
                // Untagged nodes are told apart only by their Name. Renaming a node in the tree
                // changes which row it creates. The -1, DateTime.MinValue and string.Empty
                // arguments below sit where GetRuleConditions passes the rule's stored value.
                switch (tvAvailableFields.SelectedNode.Name)
                {
                    case "PricingDiscounts":
                        this.PopulateDiscountConditionRow(new SimpleRule(), false);
                        break;
                    case "PricingPromotions":
                        this.PopulateDiscountConditionRow(new SimpleRule(), true);
                        break;
                    case NODENAME_LOOKROW:
                        this.PopulateLookRowConditionRow(new SimpleRule(), -1);
                        break;
                    case "SubUnitName":
                        this.PopulateSubUnitNameConditionRow(new SimpleRule(), Strings.SubUnitName, null);
                        break;

                    case "CustomSizing":
                        this.PopulateCustomSizingConditionRow(new SimpleRule(), -1);
                        break;

                    case "WindowLocation":
                        this.PopulateWindowLocationConditionRow(new SimpleRule(), -1);
                        break;

                    case "ShapeType":
                        // The last flag is true only when the ShapeType node sits under a node
                        // named "WindowSet". GetRuleConditions passes the rule's
                        // TemplateForWindowSet flag in the same position.
                        this.PopulateShapeTypeConditionRow(new SimpleRule(), -1, tvAvailableFields.SelectedNode.Parent.Name == "WindowSet");
                        break;

                    case "QuoteEffectiveDate":
                        this.PopulateQuoteEffectiveDateConditionRow(new SimpleRule(), DateTime.MinValue);
                        break;

                    case "MullLength":
                        // Mull nodes without a tag start with ConditionTypes.Equal, rather than a
                        // relationship taken from a new SimpleRule as in the tagged branch.
                        this.PopulateDecimalConditionRow(null, ConditionTypes.Equal, Strings.Mull + "//" + Strings.MullLength, Strings.MullLength, "Mull", "MullLength", RuleLookupColumnTypes.MullLength);
                        break;

                    case "MullThickness":
                        this.PopulateDecimalConditionRow(null, ConditionTypes.Equal, Strings.Mull + "//" + Strings.MullThickness, Strings.MullThickness, "Mull", "MullThickness", RuleLookupColumnTypes.MullThickness);
                        break;

                    case "MullOption":
                        this.PopulateMullOptionConditionRow(new SimpleRule());
                        break;

                    case "MullOrientation":
                        this.PopulateEnumerationConditionRow(null, ConditionTypes.Equal, Strings.Mull + "//" + Strings.MullOrientation, Strings.MullOrientation, "Mull", "MullOrientation", oAvailableMullOrientations, AllowedRelationships.EqualOnly, RuleLookupColumnTypes.MullOrientation);
                        break;

                    case "MullType":
                        this.PopulateEnumerationConditionRow(null, ConditionTypes.Equal, Strings.Mull + "//" + Strings.MullType, Strings.MullType, "Mull", "MullType", oAvailableMullTypes, AllowedRelationships.EqualOrNotEqual, RuleLookupColumnTypes.MullType);
                        break;

                    case "AvailableProductGroup":
                        this.PopulateProductGroupConditionRow(new SimpleRule(), -1);
                        break;
                    case NODENAME_INTERNALUSER:
                        this.PopulateInternalUserConditionRow(new SimpleRule());
                        break;
                    case NODENAME_CONFIGURATOR_CONTEXT:
                        this.PopulateConfiguratorContextConditionRow(new SimpleRule(), WebConfiguratorContext.ParadigmKnowledgebook);
                        break;
                    case "ParentCulture":
                        this.PopulateParentCultureConditionRow(new SimpleRule(), string.Empty);
                        break;
                    case "Client":
                        this.PopulateClientConditionRow(new SimpleRule());
                        break;

                    case "ActionCode":
                        this.PopulateActionCodeConditionRow(new SimpleRule(), Strings.ActionCode, null);
                        break;
                    case NODENAME_DETAIL_DRAWINGS:
                        PopulateDetailDrawingConditionRow(new SimpleRule());
                        break;
                    default:
                        // The parent can be null here for top-level nodes, hence the check. The
                        // parent's name decides the last flag: false under the CP client groupings
                        // node and true under the PK one. A node under neither parent adds no row.
                        if (this.tvAvailableFields.SelectedNode.Parent != null && this.tvAvailableFields.SelectedNode.Parent.Name == NODENAME_CPCLIENTGROUPINGS)
                        {
                            this.PopulateClientGroupingTypeConditionRow(new SimpleRule(), this.tvAvailableFields.SelectedNode.Text, false);
                        }

                        if (this.tvAvailableFields.SelectedNode.Parent != null && this.tvAvailableFields.SelectedNode.Parent.Name == NODENAME_PKCLIENTGROUPINGS)
                        {
                            this.PopulateClientGroupingTypeConditionRow(new SimpleRule(), this.tvAvailableFields.SelectedNode.Text, true);
                        }
                        break;

                }
            }

            // This uses the case resolved above, which is still in m_iCurrentCase at this point.
            this.RemovePlaceHolderIfNeeded(m_iCurrentCase);

            if (!skipRegroup)
            {
                this.GroupAndKeepCollapseState();
            }

            // Puts back the case that was current before this call, so the temporary override does
            // not leak out.
            m_iCurrentCase = iTempCurrentCase;
        }

        #endregion Event Handlers

        #region Methods

        /// <summary>
        /// Each set property adds its own row, so one rule can fill many rows. The order of the
        /// checks does not fix the final row order, because the grid is sorted by Field at the end.
        /// The template checks use 0 or a None value to mean "not set".
        /// </summary>
        private void GetRuleConditions(SimpleRule Rule)
        {
            // A null TemplateForWindowSet counts as false.
            bool bTemplateForWindowSet = Rule.TemplateForWindowSet.HasValue && Rule.TemplateForWindowSet.Value;
            
            if (Rule.SeriesID != 0)
            {
                this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_Series, TemplateTypes.Series, Rule.SeriesID, bTemplateForWindowSet);
            }

            if (Rule.ProductType != ProductTypes.None)
            {
                this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_ProductType, TemplateTypes.ProductType, Rule.ProductType, bTemplateForWindowSet);
            }

            if (Rule.Shape != WindowTypes.None)
            {
                this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_Shape, TemplateTypes.Shape, Rule.Shape, bTemplateForWindowSet);
            }

            if (Rule.ShapeGroup != ShapeGroups.None)
            {
                this.PopulateShapeTypeConditionRow(Rule, (int)Rule.ShapeGroup, bTemplateForWindowSet);
            }

            if (Rule.ProductConfiguration != ProductConfigurations.None)
            {
                this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_ProductConfiguration, TemplateTypes.ProductConfiguration, Rule.ProductConfiguration, bTemplateForWindowSet);
            }

            if (Rule.BaseProductType != ProductTypes.None)
            {
                this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_BaseProductType, TemplateTypes.BaseProductType, Rule.BaseProductType, bTemplateForWindowSet);
            }

            if (Rule.SubUnitType != SubUnitTypes.None)
            {
                this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_SubUnitType, TemplateTypes.SubUnitType, Rule.SubUnitType, bTemplateForWindowSet);
            }

            if (Rule.SubUnitName != null)
            {
                this.PopulateSubUnitNameConditionRow(Rule, Strings.SubUnitName, Rule.SubUnitName);
            }

            // Int32.MinValue marks LookRow as unset, so 0 and negative rows still produce a
            // condition.
            if (Rule.LookRow > Int32.MinValue)
            {
                PopulateLookRowConditionRow(Rule, Rule.LookRow);
            }

            if (Rule.CustomSizing != CustomSizings.None)
            {
                this.PopulateCustomSizingConditionRow(Rule, (int)Rule.CustomSizing);
            }

            if (Rule.WindowLocation != StandardWindowLocations.None)
            {
                this.PopulateWindowLocationConditionRow(Rule, (int)Rule.WindowLocation);
            }

            // If the function ID is set but the function object is null, the user gets a warning
            // and no custom row is added. The caption is null when there is no parent form.
            if (Rule.CustomConditionFunctionID != 0)
            {
                if (Rule.CustomConditionFunction == null)
                {
                    MessageBox.Show(this, Strings.CustomConditionIsNullMessage, this.ParentForm?.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else
                {
                    this.PopulateCustomConditionRow(Rule, Rule.CustomConditionFunction.Name, Rule.CustomConditionFunctionID.ToString());
                }
            }

            if (Rule.Source != null)
            {
                // Grille sources are recognised by their question type. Every other source is
                // handled by its QuestionConditionType, and None adds nothing.
                if ((Rule.Source.Type == SimpleRuleQuestionTypes.DesignGrille) || (Rule.Source.Type == SimpleRuleQuestionTypes.DistributedGrille))
                {
                    this.PopulateGrilleConditionRow(Rule, Rule.Source);
                }
                else
                {
                    switch (Rule.Source.QuestionConditionType)
                    {
                        case QuestionConditionTypes.MultiChoiceAnswer:
                            this.PopulateMultiChoiceQuestionConditionRow(Rule, Rule.Source);
                            break;
                        case QuestionConditionTypes.FreeFormText:
                            this.PopulateFreeTextQuestionConditionRow(Rule, Rule.Source);
                            break;
                        case QuestionConditionTypes.FreeNumeric:
                            this.PopulateFreeNumericQuestionConditionRow(Rule, Rule.Source);
                            break;
                    }
                }
            }

            if (Rule.QuoteEffectiveDate != DateTime.MinValue)
            {
                this.PopulateQuoteEffectiveDateConditionRow(Rule, Rule.QuoteEffectiveDate);
            }

            // A calculation needs both an object and a non-zero ID; either one missing means no
            // row.
            if ((Rule.CustomCalculation != null) && (Rule.CustomCalculation.ID != 0))
            {
                this.PopulateCustomCalculationConditionRow(Rule, Rule.CustomCalculation.Name, Rule.CustomCalculation.ID.ToString());
            }

            // Nullable Mull, Wrapping and WindowGroup values add a row only when they have a
            // value. Each row is given the value and the relationship stored on the rule.
            if (Rule.MullLength.HasValue)
            {
                this.PopulateDecimalConditionRow(Rule.MullLength.Value, Rule.ConditionTypes.MullLengthCondition, Strings.Mull + "\\" + Strings.MullLength, Strings.MullLength, "Mull", "MullLength", RuleLookupColumnTypes.MullLength);
            }

            if (Rule.MullThickness.HasValue)
            {
                this.PopulateDecimalConditionRow(Rule.MullThickness.Value, Rule.ConditionTypes.MullThicknessCondition, Strings.Mull + "\\" + Strings.MullThickness, Strings.MullThickness, "Mull", "MullThickness", RuleLookupColumnTypes.MullThickness);
            }

            if (Rule.MullOption != null)
            {
                this.PopulateMullOptionConditionRow(Rule);
            }

            if (Rule.MullOrientation.HasValue)
            {
                // The enum value is converted to its integer so it can be matched against the
                // available orientation list.
                this.PopulateEnumerationConditionRow(Convert.ToInt32(Rule.MullOrientation.Value), Rule.ConditionTypes.MullOrientationCondition, Strings.Mull + "\\" + Strings.MullOrientation, Strings.MullOrientation, "Mull", "MullOrientation", oAvailableMullOrientations, AllowedRelationships.EqualOnly, RuleLookupColumnTypes.MullOrientation);
            }

            if (Rule.MullType.HasValue)
            {
                this.PopulateEnumerationConditionRow(Convert.ToInt32(Rule.MullType.Value), Rule.ConditionTypes.MullTypeCondition, Strings.Mull + "\\" + Strings.MullType, Strings.MullType, "Mull", "MullType", oAvailableMullTypes, AllowedRelationships.EqualOrNotEqual, RuleLookupColumnTypes.MullType);
            }

            // This is >= 0, so a product group ID of 0 counts as set and only negative IDs are
            // skipped.
            if (Rule.ProductGroupID >= 0)
            {
                this.PopulateProductGroupConditionRow(Rule, Rule.ProductGroupID);
            }

            if (Rule.WrappingWidth.HasValue)
            {
                this.PopulateFloatConditionRow(Rule.WrappingWidth.Value, Rule.ConditionTypes.WrappingWidthCondition, Strings.Wrapping + "\\" + Strings.WrappingWidth, Strings.WrappingWidth, "Wrapping", "WrappingWidth", RuleLookupColumnTypes.WrappingWidth);
            }

            if (Rule.WrappingHeight.HasValue)
            {
                this.PopulateFloatConditionRow(Rule.WrappingHeight.Value, Rule.ConditionTypes.WrappingHeightCondition, Strings.Wrapping + "\\" + Strings.WrappingHeight, Strings.WrappingHeight, "Wrapping", "WrappingHeight", RuleLookupColumnTypes.WrappingHeight);
            }

            if (Rule.WindowGroupWidth.HasValue)
            {
                this.PopulateFloatConditionRow(Rule.WindowGroupWidth.Value, Rule.ConditionTypes.WindowGroupWidthCondition, Strings.WindowGroup + "\\" + Strings.WindowGroupWidth, Strings.WindowGroupWidth, "WindowGroup", "WindowGroupWidth", RuleLookupColumnTypes.WindowGroupWidth);
            }

            if (Rule.WindowGroupHeight.HasValue)
            {
                this.PopulateFloatConditionRow(Rule.WindowGroupHeight.Value, Rule.ConditionTypes.WindowGroupHeightCondition, Strings.WindowGroup + "\\" + Strings.WindowGroupHeight, Strings.WindowGroupHeight, "WindowGroup", "WindowGroupHeight", RuleLookupColumnTypes.WindowGroupHeight);
            }

            if (Rule.CheckManufacturerUser)
            {
                this.PopulateInternalUserConditionRow(Rule);
            }

            if (Rule.Client != null)
            {
                this.PopulateClientConditionRow(Rule);
            }

            if (Rule.ClientGrouping != null)
            {
                // The grouping type name is looked up through the data access layer from the
                // grouping's ID and its two integration IDs.
                string sClientGroupingType = _appObject.DataAccess.GetClientGroupingTypeForID(Rule.ClientGrouping.ID, Rule.ClientGrouping.IntegrationID, Rule.ClientGrouping.IntegrationID2);
                this.PopulateClientGroupingTypeConditionRow(Rule, sClientGroupingType, false);
            }

            if (Rule.PKClientGroupingID > 0)
            {
                // If the PK grouping can no longer be found, the row shows "**DELETED**" as its
                // type instead of failing.
                ClientInfoForRule selectedClient = _appObject.DataAccess.GetPKClientGroupingByID(Rule.PKClientGroupingID);
                string sClientGroupingType = selectedClient == null ? "**DELETED**" : selectedClient.ClientGroupingType;
                this.PopulateClientGroupingTypeConditionRow(Rule, sClientGroupingType, true);
            }

            if (Rule.ConfiguratorContext.HasValue)
            {
                this.PopulateConfiguratorContextConditionRow(Rule, Rule.ConfiguratorContext.Value);
            }


            if (Rule.ParentCulture != null)
            {
                this.PopulateParentCultureConditionRow(Rule, Rule.ParentCulture);
            }

            if (Rule.ActionCode != null)
            {
                this.PopulateActionCodeConditionRow(Rule, Strings.ActionCode, Rule.ActionCode);
            }

            // Empty or whitespace-only discount text adds no row. The bool picks a normal discount
            // (false) or a promotion (true).
            if (!String.IsNullOrWhiteSpace(Rule.DiscountForCondition))
            {
                PopulateDiscountConditionRow(Rule, false);
            }

            if (!String.IsNullOrWhiteSpace(Rule.PromotionDiscountForCondition))
            {
                PopulateDiscountConditionRow(Rule, true);
            }

            if (Rule.DetailDrawingID > 0)
            {
                PopulateDetailDrawingConditionRow(Rule);
            }

            // This check added for BOM simple rule editing, as it can be 
            //  used from multiple places in the UI.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(this.SourceRuleDefinition.RuleType))
            {
                // The category decides which secondary-target rows apply. It comes from the rule
                // definition being edited, not from the rule passed in.
                BOMRuleCategories eRuleCategory = BOMHelperFunctions.GetBOMRuleCategory(this.SourceRuleDefinition.RuleType);
                switch (eRuleCategory)
                {
                    case BOMRuleCategories.BaseUnitComponent: 
                    case BOMRuleCategories.BaseUnitComponentQty:
                    case BOMRuleCategories.BaseUnitComponentQtyAttribute:
                    case BOMRuleCategories.BaseUnitComponentAttribute:
                    case BOMRuleCategories.ConnectionComponentQty:
                    case BOMRuleCategories.ConnectionComponentQtyAttribute:
                    case BOMRuleCategories.ConnectionComponentAttribute:
                    case BOMRuleCategories.ModifierComponentQty:
                    case BOMRuleCategories.ModifierComponentQtyAttribute:
                        // In all the listed categories, a positive TargetAssemblyID adds an
                        // assembly target row built from a new question with only its Type set.
                        if (Rule.TargetAssemblyID > 0)
                        {
                            SimpleRuleQuestion oAssemblyCondition = new SimpleRuleQuestion();
                            oAssemblyCondition.Type = SimpleRuleQuestionTypes.TargetBOMAssembly;
                            this.PopulateSecondaryTargetConditionRow(Rule, oAssemblyCondition);
                        }
                        break;
                }

                // The category is fetched again with the same call, so eRuleCategory has the same
                // value as above.
                eRuleCategory = BOMHelperFunctions.GetBOMRuleCategory(this.SourceRuleDefinition.RuleType);
                // Modifier quantity categories also get a part target row. Such a rule can
                // therefore show both an assembly row and a part row.
                if ((eRuleCategory == BOMRuleCategories.ModifierComponentQty) ||
                    (eRuleCategory == BOMRuleCategories.ModifierComponentQtyAttribute))
                {
                    if (Rule.TargetPartID > 0)
                    {
                        SimpleRuleQuestion oPartCondition = new SimpleRuleQuestion();
                        oPartCondition.Type = SimpleRuleQuestionTypes.TargetBOMPart;
                        this.PopulateSecondaryTargetConditionRow(Rule, oPartCondition);
                    }
                }
            }

            // This check uses the rule's own RuleType rather than the source definition's, and is
            // separate from the category rules above.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(Rule.RuleType) &&
                Rule.TargetBaseUnitID > 0)
            {
                SimpleRuleQuestion oBaseUnitCondition = new SimpleRuleQuestion();
                oBaseUnitCondition.Type = SimpleRuleQuestionTypes.TargetBOMBaseUnit;
                this.PopulateSecondaryTargetConditionRow(Rule, oBaseUnitCondition);
            }

            // A search type adds its row even when the matching property is at its default. For
            // example, SearchType Series with SeriesID 0 still calls PopulateTemplateConditionRow
            // with 0. When the property was also set, that Populate method is called a second
            // time.
            if (Rule.RuleConditionSearchType != RuleConditionSearchType.None)
            {
                switch (Rule.RuleConditionSearchType)
                {
                    case RuleConditionSearchType.ProductType:
                        this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_ProductType, TemplateTypes.ProductType, Rule.ProductType, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.Series:
                        this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_Series, TemplateTypes.Series, Rule.SeriesID, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.Shape:
                        this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_Shape, TemplateTypes.Shape, Rule.Shape, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.ShapeType:
                        // ShapeType passes -1, not the rule's ShapeGroup.
                        this.PopulateShapeTypeConditionRow(Rule, -1, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.ProductConfiguration:
                        this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_ProductConfiguration, TemplateTypes.ProductConfiguration, Rule.ProductConfiguration, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.BaseProductType:
                        this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_BaseProductType, TemplateTypes.BaseProductType, Rule.BaseProductType, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.SubUnitType:
                        this.PopulateTemplateConditionRow(Rule, WeltaRiaEditor.PKToolsBusinessLogic.Strings.TemplateTypes_SubUnitType, TemplateTypes.SubUnitType, Rule.SubUnitType, bTemplateForWindowSet);
                        break;
                    case RuleConditionSearchType.SubUnitName:
                        this.PopulateSubUnitNameConditionRow(Rule, Strings.SubUnitName, Rule.SubUnitName);
                        break;
                    case RuleConditionSearchType.DesignGrille:
                        // oSRQ is declared in this case but in scope for the whole switch, which
                        // is why the DistributedGrille case below assigns it without declaring it.
                        SimpleRuleQuestion oSRQ = new SimpleRuleQuestion();
                        oSRQ.Type = SimpleRuleQuestionTypes.DesignGrille;
                        this.PopulateGrilleConditionRow(Rule, oSRQ);
                        break;
                    case RuleConditionSearchType.DistributedGrille:
                        oSRQ = new SimpleRuleQuestion();
                        oSRQ.Type = SimpleRuleQuestionTypes.DistributedGrille;
                        this.PopulateGrilleConditionRow(Rule, oSRQ);
                        break;
                }
            }

            // Regrouping happens once here, after every row is added, rather than once per row as
            // in AssignSelectedNode. The placeholder is removed only for case 1.
            this.GroupAndKeepCollapseState();
            this.RemovePlaceHolderIfNeeded(1);
            // The old sort keys are cleared so Field ascending by text is the only sort key used.
            iGridConditions.SortObject.Clear();
            iGridConditions.SortObject.Add("Field", iGSortOrder.Ascending, iGSortType.ByText);
            iGridConditions.Sort();
        }

        #endregion Methods
    }
}
