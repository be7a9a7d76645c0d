/*
 * Adds one editable condition row to the iGridConditions grid per call. The row can describe a
 * free text question, a free numeric question, the internal user flag, the configurator context,
 * the parent culture, an action code or a detail drawing. Every method follows the same sequence:
 * add a row, fetch its Field, Case and Value cells, stamp the Case cell with m_iCurrentCase, call
 * SelectNewCondition, and limit the relationship column through SetupRelationshipColumn. It then
 * fills the Field cell's value and AuxValue through GetFieldAuxValue and stores a caret-separated
 * string in the row's Tag. The two question methods switch on the question type to build a
 * backslash node path followed by extra caret fields, while the other methods end their tag with a
 * bare caret; the list-based ones attach a fresh drop-down copied from a shared item source. The
 * shared flag m_bSetVisibilityColumnData decides whether the visibility cell is filled from the
 * question or disabled.
 */
using TormeVex;
using ZALDETIA.CommonUI.Windows.Forms;
using WeltaRiaEditor.Application;
using WeltaRiaEditor.Rule;
using WeltaRiaEditor.RuleBuilder.Wrapper;
using WeltaRiaEditor.User;
using System;
using System.Collections.Generic;
using System.Linq;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    public partial class StandardConditionControl : BaseControl
    {
        /// <summary>
        /// Creates a row for a free text question.  This row is populated with all of the required information
        /// allowing the user to create a condition based upon this free text question.
        /// </summary>
        /// <param name="SourceRule">The rule that contains the question that the user selected.</param>
        /// <param name="SourceQuestion">The question that the user selected that they want to create a condition for.</param>
        private void PopulateFreeTextQuestionConditionRow(SimpleRule SourceRule, SimpleRuleQuestion SourceQuestion)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField, iGCellCase, iGCellValue;
            iGDropDownList iGDDLCurrentControl = new iGDropDownList();
            // The row is added to iGridConditions before the question type is checked, so when the
            // switch below throws for an unsupported type the partly set up row is already in the
            // grid and nothing here removes it.
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            // Cells are looked up by column key, so the grid must define columns keyed Field, Case
            // and Value for this setup to work.
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            // The case number comes from the shared field m_iCurrentCase, so every row created
            // while that field keeps one value carries the same case number.
            iGCellCase.Value = m_iCurrentCase;
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            iGCellValue.ValueType = typeof(string);
            // SelectNewCondition is handed the row after its Case cell is filled but before the
            // relationship, field text, aux value, tag and value are set.
            SelectNewCondition(iGNewRow);

            //set some iGrid defaults
            iGDDLCurrentControl.AutoSubstitution = true;

            // Text questions are limited to equal, not equal, like and not like, and the rule's
            // SourceQuestionCondition is handed over along with that set.
            SetupRelationshipColumn(iGNewRow, AllowedRelationships.EqualNotEqualLikeNotLike,
                SourceRule.ConditionTypes.SourceQuestionCondition);

            // These are defaults only. Each switch case rewrites the Field value, and the three
            // dimension cases replace QuestionName with DimensionName. The Value cell keeps
            // AnswerValue unless the search string check after the switch replaces it.
            iGCellField.Value = SourceQuestion.QuestionName;
            iGCellValue.Value = SourceQuestion.AnswerValue;

            //populate the tag field
            switch (SourceQuestion.Type)
            {
                // Window questions get a four-segment path ending in group and question name.
                // Seven caret-separated fields follow: path, lookup column type, question type,
                // question ID, group name, question name and a trailing 2.
                case SimpleRuleQuestionTypes.Window:
                    //for the tag, entries should follow the following pattern: NodePath^iGCellValue
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.WindowQA + "\\" +
                        SourceQuestion.GroupName + "\\" + SourceQuestion.QuestionName);
                    // Example: with GroupName Frame, QuestionName Color and QuestionID 17, the tag
                    // is the Window and WindowQA strings followed by \Frame\Color. After that come
                    // ^, the Window column type as an integer, ^, the Window question type as an
                    // integer, then ^17^Frame^Color^2.
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.Window).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 2.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    // The aux value uses the group ID, not the group name that the tag uses,
                    // together with the question name.
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "WindowQA", SourceQuestion.GroupID.ToString(), SourceQuestion.QuestionName);
                    break;

                // Wrapping questions use the same seven-field layout as Window questions and the
                // same Window lookup column type. Only the path root, the question type number and
                // the aux keys differ.
                case SimpleRuleQuestionTypes.Wrapping:
                    iGNewRow.Tag = (Strings.Wrapping + "\\" + Strings.WrappingQA + "\\" +
                        SourceQuestion.GroupName + "\\" + SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.Wrapping).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 2.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Wrapping", "WrappingQA", SourceQuestion.GroupID.ToString(), SourceQuestion.QuestionName);
                    break;

                // Grille application questions drop the group from the path, leaving three
                // segments, but the caret fields still carry the group name. The aux value passes
                // the question name where the Window case passes a group ID, with an empty fourth
                // argument.
                case SimpleRuleQuestionTypes.GrilleApplication:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.GrilleAppQA + "\\" +
                        SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GrilleApplication).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 2.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "GrilleAppQA", SourceQuestion.QuestionName, "");
                    break;

                // Grille pattern questions mirror grille application questions and differ only in
                // the QA path segment, the question type number and the aux key.
                case SimpleRuleQuestionTypes.GrillePattern:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.GrillePatternQA + "\\" +
                        SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GrillePattern).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 2.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "GrillePatternQA", SourceQuestion.QuestionName, "");
                    break;

                // Dimension types switch to the DimensionType lookup column and use DimensionID
                // and DimensionName. They have no group field, so the tag has six caret fields:
                // path, column type, question type, dimension ID, dimension name and 2.
                case SimpleRuleQuestionTypes.WindowDimension:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.WindowDimensions + "\\" + SourceQuestion.DimensionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.DimensionType).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowDimension).ToString() +
                        "^" + SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 2.ToString();

                    // The Field cell shows the dimension name, overwriting the question name
                    // written before the switch.
                    iGCellField.Value = SourceQuestion.DimensionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "WindowDA", SourceQuestion.DimensionName, "");
                    break;

                // Same six-field dimension layout, rooted at the window set path instead of the
                // window path.
                case SimpleRuleQuestionTypes.WindowSetDimension:
                    iGNewRow.Tag = (Strings.WindowSet + "\\" + Strings.WindowSetDimensions + "\\" + SourceQuestion.DimensionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.DimensionType).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowSetDimension).ToString() +
                        "^" + SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 2.ToString();

                    iGCellField.Value = SourceQuestion.DimensionName;
                    iGCellField.AuxValue = GetFieldAuxValue("WindowSet", "WindowSetDimension", SourceQuestion.DimensionName, "");
                    break;

                // Same six-field dimension layout, rooted at the window group path.
                case SimpleRuleQuestionTypes.WindowGroupDimension:
                    iGNewRow.Tag = (Strings.WindowGroup + "\\" + Strings.WindowGroupDimensions + "\\" + SourceQuestion.DimensionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.DimensionType).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowGroupDimension).ToString() +
                        "^" + SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 2.ToString();

                    iGCellField.Value = SourceQuestion.DimensionName;
                    iGCellField.AuxValue = GetFieldAuxValue("WindowGroup", "WindowGroupDimension", SourceQuestion.DimensionName, "");
                    break;

                // The whole tag is built in one expression, with the caret fields directly after
                // the question name. The ID comes from ExtensibleMullQuestionID and the group
                // field is an empty string, so the fifth of the seven fields is always empty.
                case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                    iGNewRow.Tag = (Strings.Mull + "\\" + Strings.ExtensibleMullQuestions + "\\" +
                        SourceQuestion.QuestionName + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.ExtensibleMullQuestion).ToString() +
                        "^" + SourceQuestion.ExtensibleMullQuestionID.ToString() + "^" + string.Empty + "^" + SourceQuestion.QuestionName + "^" + 2.ToString());

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Mull", "ExtensibleMullQuestions", SourceQuestion.QuestionName, string.Empty);
                    break;
                // Layout questions use a three-segment path like the grille types, and the aux key
                // passed is the spaced text Layout Questions.
                case SimpleRuleQuestionTypes.WindowSetLayoutQuestion:
                    iGNewRow.Tag = (Strings.WindowSet + "\\" + Strings.LayoutQuestions + "\\" +
                        SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowSetLayoutQuestion).ToString() +
                       "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 2.ToString();
                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("WindowSet", "Layout Questions", SourceQuestion.QuestionName, string.Empty);
                    break;
                default:
                    // Any type not listed above throws here. That includes MullValue, which only
                    // the numeric method accepts.
                    throw new ApplicationException("The simple rule question type selected is not currently supported by the rule builder.");
            }
            //check if condition to see if we can optionally set the value field
            if (!string.IsNullOrEmpty(SourceRule.RuleConditionSearchString))
            {
                // The search string replaces AnswerValue in the Value cell only when it is
                // non-empty and the source question condition is and or or. For any other
                // condition the answer value stays.
                if (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.and ||
                    SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.or)
                {
                    iGCellValue.Value = SourceRule.RuleConditionSearchString;
                }
            }

            //if visibility condition column should be shown, update it with the existing visibility condition
            if (m_bSetVisibilityColumnData)
            {
                // Question rows fill the visibility cell from the question's CheckVisibility
                // value, while every non-question row in this class disables that cell instead.
                PopulateVisibilityCondition(SourceQuestion.CheckVisibility, iGNewRow.Cells[COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// Creates a row for a free numeric question.  This row is populated with all of the required information
        /// allowing the user to create a condition based upon this free numeric question.
        /// </summary>
        /// <param name="SourceRule">The rule that contains the question that the user selected.</param>
        /// <param name="SourceQuestion">The question that the user selected that they want to create a condition for.</param>
        private void PopulateFreeNumericQuestionConditionRow(SimpleRule SourceRule, SimpleRuleQuestion SourceQuestion)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField, iGCellCase, iGCellValue;
            // Built like the text row, with these differences: no drop-down object is created, the
            // Field cell gets no value before the switch, and the last caret field of every tag is
            // 3 instead of 2.
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            iGCellCase.Value = m_iCurrentCase;
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            iGCellValue.ValueType = typeof(string);
            SelectNewCondition(iGNewRow);

            // Numeric questions get the Numerical relationship set instead of the text
            // comparisons.
            SetupRelationshipColumn(iGNewRow, AllowedRelationships.Numerical,
                SourceRule.ConditionTypes.SourceQuestionCondition);

            // The Value cell takes AnswerValue as a string, and unlike in the text row no search
            // string replaces it afterwards.
            iGCellValue.Value = SourceQuestion.AnswerValue;

            //populate the tag field
            switch (SourceQuestion.Type)
            {
                case SimpleRuleQuestionTypes.Window:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.WindowQA + "\\" +
                        SourceQuestion.GroupName + "\\" + SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.Window).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    // As in the text row, the aux value for Window questions uses the group ID
                    // while the tag uses the group name.
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "WindowQA", SourceQuestion.GroupID.ToString(), SourceQuestion.QuestionName);
                    break;

                case SimpleRuleQuestionTypes.Wrapping:
                    iGNewRow.Tag = (Strings.Wrapping + "\\" + Strings.WrappingQA + "\\" +
                        SourceQuestion.GroupName + "\\" + SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.Wrapping).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Wrapping", "WrappingQA", SourceQuestion.GroupID.ToString(), SourceQuestion.QuestionName);
                    break;

                case SimpleRuleQuestionTypes.GrilleApplication:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.GrilleAppQA + "\\" +
                        SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GrilleApplication).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "GrilleAppQA", SourceQuestion.QuestionName, "");
                    break;

                case SimpleRuleQuestionTypes.GrillePattern:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.GrillePatternQA + "\\" +
                        SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GrillePattern).ToString() +
                        "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "GrillePatternQA", SourceQuestion.QuestionName, "");
                    break;

                case SimpleRuleQuestionTypes.WindowDimension:
                    iGNewRow.Tag = (Strings.Window + "\\" + Strings.WindowDimensions + "\\" + SourceQuestion.DimensionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.DimensionType).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowDimension).ToString() +
                        "^" + SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.DimensionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Window", "WindowDA", SourceQuestion.DimensionName, "");
                    break;

                case SimpleRuleQuestionTypes.WindowSetDimension:
                    iGNewRow.Tag = (Strings.WindowSet + "\\" + Strings.WindowSetDimensions + "\\" + SourceQuestion.DimensionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.DimensionType).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowSetDimension).ToString() +
                        "^" + SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.DimensionName;
                    iGCellField.AuxValue = GetFieldAuxValue("WindowSet", "WindowSetDimensions", SourceQuestion.DimensionName, "");
                    break;

                case SimpleRuleQuestionTypes.WindowGroupDimension:
                    iGNewRow.Tag = (Strings.WindowGroup + "\\" + Strings.WindowGroupDimensions + "\\" + SourceQuestion.DimensionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.DimensionType).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowGroupDimension).ToString() +
                        "^" + SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 3.ToString();

                    iGCellField.Value = SourceQuestion.DimensionName;
                    iGCellField.AuxValue = GetFieldAuxValue("WindowGroup", "WindowGroupDimensions", SourceQuestion.DimensionName, "");
                    break;

                case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                    // Same single-expression layout as the text method, including the empty group
                    // field, ending in 3.
                    iGNewRow.Tag = (Strings.Mull + "\\" + Strings.ExtensibleMullQuestions + "\\" +
                        SourceQuestion.QuestionName + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.ExtensibleMullQuestion).ToString() +
                        "^" + SourceQuestion.ExtensibleMullQuestionID.ToString() + "^" + string.Empty + "^" + SourceQuestion.QuestionName + "^" + 3.ToString());

                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("Mull", "ExtensibleMullQuestions", SourceQuestion.QuestionName, string.Empty);
                    break;

                case SimpleRuleQuestionTypes.MullValue:
                    // MullValue is accepted only by the numeric method. Its tag has a two-segment
                    // path with no question name, empty ID and group fields, and the fixed text
                    // Mull value question in the name field, which still gives seven caret fields.
                    iGNewRow.Tag = (Strings.Mull + "\\" + Strings.MullValueQuestion + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.MullValue).ToString() + "^" +
                        string.Empty + "^" + string.Empty + "^Mull value question^" + 3.ToString());

                    // The Field cell shows the fixed Strings.MullValue text rather than anything
                    // from the question, and the aux value has empty third and fourth arguments.
                    iGCellField.Value = Strings.MullValue;
                    iGCellField.AuxValue = GetFieldAuxValue("Mull", "MullValueQuestion", string.Empty, string.Empty);
                    break;
                case SimpleRuleQuestionTypes.WindowSetLayoutQuestion:
                    // Layout question tags follow the text method's layout, ending in 3.
                    iGNewRow.Tag = (Strings.WindowSet + "\\" + Strings.LayoutQuestions + "\\" +
                        SourceQuestion.QuestionName);
                    iGNewRow.Tag = iGNewRow.Tag + "^" + Convert.ToInt32(RuleLookupColumnTypes.Window).ToString() + "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowSetLayoutQuestion).ToString() +
                       "^" + SourceQuestion.QuestionID.ToString() + "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 3.ToString();
                    iGCellField.Value = SourceQuestion.QuestionName;
                    iGCellField.AuxValue = GetFieldAuxValue("WindowSet", "Layout Questions", SourceQuestion.QuestionName, string.Empty);
                    break;
                default:
                    // As in the text method, an unsupported type throws after the row has already
                    // been added.
                    throw new ApplicationException("The simple rule question type selected is not currently supported by the rule builder.");
            }

            //if visibility condition column should be shown, update it with the existing visibility condition
            if (m_bSetVisibilityColumnData)
            {
                PopulateVisibilityCondition(SourceQuestion.CheckVisibility, iGNewRow.Cells[COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// Creates a row for an internal user condition.  This row will contain all information required to
        /// create a condition on the internal user field.  Will have a hidden field (since the condition type
        /// will never be referenced) that references the true/false.
        /// </summary>
        /// <param name="SourceRule">The rule that contains the condition that the user selected.</param>
        private void PopulateInternalUserConditionRow(SimpleRule SourceRule)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField, iGCellCase, iGCellValue;
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            iGCellCase.Value = m_iCurrentCase;
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            iGCellValue.ValueType = typeof(string);
            SelectNewCondition(iGNewRow);

            // The Field cell shows the fixed internal user node text, and its aux value points at
            // the QuoteHeader node with empty remaining keys.
            iGCellField.Value = NODETEXT_INTERNALUSER;
            iGCellField.AuxValue = GetFieldAuxValue("QuoteHeader", NODENAME_INTERNALUSER, "", "");

            // Only equal and not equal are offered, handed over with the rule's
            // CheckManufacturerUserCondition.
            SetupRelationshipColumn(iGNewRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.CheckManufacturerUserCondition);

            //for the tag, entries should follow the following pattern: NodePath^iGCellValue
            iGNewRow.Tag = (Strings.QuoteHeader + "\\" + NODETEXT_INTERNALUSER + "^");

            // The tag built just above ends in a bare caret with nothing after it, unlike question
            // tags. The value always starts as Strings.True, and the cell is left editable.
            iGCellValue.Value = Strings.True;
            iGCellValue.ReadOnly = iGBool.False;

            // This row has no question to read visibility from, so the visibility cell is disabled
            // whenever that column is in use.
            if (m_bSetVisibilityColumnData)
                DisableCell(iGNewRow.Cells[COLKEY_VISIBILITY]);
        }

        /// <summary>
        /// Creates a row for a configurator context condition.  This row will contain all information required to
        /// create a condition on the configurator context field.  Will have a drop down list column that contains
        /// appropriate configurator context values.
        /// </summary>
        /// <param name="SourceRule">The rule that contains the condition that the user selected.</param>
        private void PopulateConfiguratorContextConditionRow(SimpleRule SourceRule, WebConfiguratorContext FieldValue)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField, iGCellCase, iGCellValue;
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            iGCellCase.Value = m_iCurrentCase;
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            // The Value cell is typed as WebConfiguratorContext, while the value written to it
            // below is an int.
            iGCellValue.ValueType = typeof(WebConfiguratorContext);
            SelectNewCondition(iGNewRow);

            iGCellField.Value = Strings.ConfiguratorContext;
            iGCellField.AuxValue = GetFieldAuxValue("QuoteHeader", NODENAME_CONFIGURATOR_CONTEXT, "", "");

            SetupRelationshipColumn(iGNewRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.ConfiguratorContextCondition);

            //for the tag, entries should follow the following pattern: NodePath^iGCellValue
            iGNewRow.Tag = (Strings.QuoteHeader + "\\" + Strings.ConfiguratorContext + "^");

            // Stays null when no available context matches FieldValue. In that case the drop-down
            // has no selection and the Value cell is not written.
            iGDropDownListItem selected = null;

            // A new drop-down is built for every row and filled with new items copied from the
            // shared oAvailableConfiguratorContexts list, so each row holds its own list object.
            iGDropDownList oDDL = new iGDropDownList();
            oDDL.AutoSubstitution = true;

            //add the designated configurator contexts to this drop downlist and select the appropriate one
            foreach (iGDropDownListItem itm in oAvailableConfiguratorContexts.Items)
            {
                iGDropDownListItem ddli = new iGDropDownListItem(itm.Value, itm.Text);
                oDDL.Items.Add(ddli);

                // Matching compares integers. Each item's Value is unboxed with an int cast, so it
                // must hold a boxed int, and FieldValue is cast from the enum. If several items
                // match, the last one wins because the loop never stops early.
                if ((int)itm.Value == (int)FieldValue)
                    selected = itm;
            }

            iGNewRow.Cells["Value"].DropDownControl = oDDL;
            iGNewRow.Cells["Value"].DropDownControl.SelectedItem = selected;
            // The Value cell receives the matched value as an int, converted through its string
            // form, only when a match with a non-null value was found.
            if ((selected != null) && (selected.Value != null))
                iGNewRow.Cells["Value"].Value = Convert.ToInt32((selected.Value.ToString()));

            if (m_bSetVisibilityColumnData)
                DisableCell(iGNewRow.Cells[COLKEY_VISIBILITY]);
        }

        /// <summary>
        /// Creates a row for a parent culture condition.  This row will contain all information required to
        /// create a condition on the parent culture field.  Will have a drop down list column that contains
        /// appropriate parent culture values.
        /// </summary>
        /// <param name="SourceRule">The rule that contains the condition that the user selected.</param>
        private void PopulateParentCultureConditionRow(SimpleRule SourceRule, string FieldValue)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField, iGCellCase, iGCellValue;
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            iGCellCase.Value = m_iCurrentCase;
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            // Unlike the configurator context row, the Value cell is typed as string, and the
            // culture is kept as text.
            iGCellValue.ValueType = typeof(string);
            SelectNewCondition(iGNewRow);

            iGCellField.Value = Strings.ParentCulture;
            iGCellField.AuxValue = GetFieldAuxValue("QuoteHeader", "ParentCulture", "", "");

            SetupRelationshipColumn(iGNewRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.ParentCultureCondition);

            //for the tag, entries should follow the following pattern: NodePath^iGCellValue
            iGNewRow.Tag = (Strings.QuoteHeader + "\\" + Strings.ParentCulture + "^");

            iGDropDownListItem selected = null;

            iGDropDownList oDDL = new iGDropDownList();
            oDDL.AutoSubstitution = true;

            //add the designated parent cultures to this drop downlist and select the appropriate one
            foreach (iGDropDownListItem itm in oAvailableParentCultures.Items)
            {
                // Each item of the shared oAvailableParentCultures list is copied into this row's
                // own drop-down.
                iGDropDownListItem ddli = new iGDropDownListItem(itm.Value, itm.Text);
                oDDL.Items.Add(ddli);

                // Matching is by ordinal, case-sensitive string equality between the item's Value
                // text and FieldValue. A later duplicate replaces an earlier match.
                if (itm.Value.ToString() == FieldValue)
                    selected = itm;
            }

            iGNewRow.Cells["Value"].DropDownControl = oDDL;
            iGNewRow.Cells["Value"].DropDownControl.SelectedItem = selected;
            // The value is stored as the matched item's string form, not as the item's original
            // object.
            if ((selected != null) && (selected.Value != null))
                iGNewRow.Cells["Value"].Value = selected.Value.ToString();

            if (m_bSetVisibilityColumnData)
                DisableCell(iGNewRow.Cells[COLKEY_VISIBILITY]);
        }

        /// <summary>
        /// Creates a row for a action condition.  This row will contain all information required to
        /// create a condition on the action code.
        /// </summary>
        /// <param name="SourceRule">The rule that contains the condition that the user selected.</param>
        private void PopulateActionCodeConditionRow(SimpleRule SourceRule, string FieldName, string NameValue)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField;
            iGCell iGCellCase;
            iGCell iGCellValue;
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            iGCellCase.Value = m_iCurrentCase;
            // Here SelectNewCondition runs before the value types are set. The detail drawing row
            // uses the same order, while the other row builders set the types first.
            SelectNewCondition(iGNewRow);
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            iGCellValue.ValueType = typeof(string);

            // Unlike the other non-question rows, the Field text comes from the caller, while the
            // aux value always names the ActionCodesGroup and ActionCode nodes.
            iGCellField.Value = FieldName;
            iGCellField.AuxValue = GetFieldAuxValue("ActionCodesGroup", "ActionCode", "", "");

            // Action code conditions allow only the equal relationship.
            SetupRelationshipColumn(iGNewRow, AllowedRelationships.EqualOnly, SourceRule.ConditionTypes.ActionCodeCondition);

            // A null NameValue leaves the Value cell empty, while an empty string is still
            // written.
            if (NameValue != null)
                iGCellValue.Value = NameValue;

            // In this method the tag is assigned last, after the visibility cell is disabled. Like
            // the other non-question tags, it ends in a bare caret.
            if (m_bSetVisibilityColumnData)
                DisableCell(iGNewRow.Cells[COLKEY_VISIBILITY]);

            //for the tag, entries should follow the following pattern: NodePath^iGCellValue
            iGNewRow.Tag = (Strings.ActionCodes + "\\" + Strings.ActionCode + "^");
        }

        /// <summary>
        /// Creates a row for a detail drawing condition.  This row will contain all information required to
        /// create a condition on the detail drawing.
        /// </summary>
        /// <param name="rule">The rule that contains the condition that the user selected.</param>
        private void PopulateDetailDrawingConditionRow(SimpleRule rule)
        {
            //variables
            iGRowCellCollection iGCells;
            iGCell iGCellField, iGCellCase, iGCellValue;
            iGRow iGNewRow = iGridConditions.Rows.Add();

            //setup iGrid cells
            iGCells = iGNewRow.Cells;
            iGCellField = iGCells["Field"];
            iGCellField.ReadOnly = iGBool.False;
            iGCellCase = iGCells["Case"];
            iGCellCase.Value = m_iCurrentCase;
            SelectNewCondition(iGNewRow);
            iGCellCase.ValueType = typeof(int);
            iGCellField.ValueType = typeof(string);
            iGCellValue = iGCells["Value"];
            iGCellValue.ValueType = typeof(string);

            iGCellField.Value = Strings.DetailDrawingName;
            // The aux value names only the detail drawings node, with the three remaining
            // arguments empty.
            iGCellField.AuxValue = GetFieldAuxValue(NODENAME_DETAIL_DRAWINGS, string.Empty, string.Empty, string.Empty);

            // Detail drawing conditions offer equal and not equal, handed over with the rule's
            // DetailDrawingCondition.
            SetupRelationshipColumn(iGNewRow, AllowedRelationships.EqualOrNotEqual, rule.ConditionTypes.DetailDrawingCondition);

            //for the tag, entries should follow the following pattern: NodePath^iGCellValue
            iGNewRow.Tag = (Strings.DetailDrawings + "^");

            //populate the drop down list for detail drawings
            iGDropDownList iGDDLDetailDrawings = new iGDropDownList();
            iGDDLDetailDrawings.AutoSubstitution = true;

            // The drawings are requested from data access only on the first call and cached in
            // m_lAvailableDetailDrawings for later rows, with grid line drawings filtered out. The
            // Where filter is deferred, so it runs again each time the cached sequence is
            // enumerated.
            if (m_lAvailableDetailDrawings == null)
            {
                m_lAvailableDetailDrawings = _appObject.DataAccess.GetAllDetailDrawings().Where(x => x.Type != DetailDrawingType.GridLine);
            }

            iGDropDownListItem selectedItem = null;
            foreach (DetailDrawing detail in m_lAvailableDetailDrawings)
            {
                iGDropDownListItem newItem = new iGDropDownListItem();

                // A drawing is preselected only when the rule's DetailDrawingID is positive and
                // equals the drawing's ID, so an ID of zero or below selects nothing. The item is
                // remembered before its Value and Text are set, and it is the same object that is
                // filled in just below.
                if (rule.DetailDrawingID > 0 && detail.ID == rule.DetailDrawingID)
                {
                    selectedItem = newItem;
                }

                newItem.Value = detail.ID;
                newItem.Text = detail.Name;
                iGDDLDetailDrawings.Items.Add(newItem);
            }

            iGNewRow.Cells["Value"].DropDownControl = iGDDLDetailDrawings;
            iGNewRow.Cells["Value"].DropDownControl.SelectedItem = selectedItem;
            // When a drawing matched, the Value cell holds its ID as an int and the cell's
            // AuxValue holds the item's string form.
            if ((selectedItem != null) && (selectedItem.Value != null))
            {
                iGNewRow.Cells["Value"].Value = Convert.ToInt32(selectedItem.Value);
                iGNewRow.Cells["Value"].AuxValue = selectedItem.ToString();
            }

            //disable the visiblity condition
            if (m_bSetVisibilityColumnData)
                DisableCell(iGNewRow.Cells[COLKEY_VISIBILITY]);
        }
    }
}
