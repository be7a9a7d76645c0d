/*
 * Builds rows in the iGridConditions grid, each showing one condition read from a SimpleRule:
 * custom function, custom calculation, window or window set template, grille, secondary target or
 * multi-choice question. The row builders share one pattern: add a row, lock its Field cell, stamp
 * it with m_iCurrentCase, call SelectNewCondition, set the cell value types, fill the Field text
 * and its AuxValue through GetFieldAuxValue, and call SetupRelationshipColumn with an allowed set
 * and the condition stored on the rule. They then fill the Value cell, either with fixed text or
 * with a dropdown whose stored choice is preselected and copied into the cell. Each builder also
 * writes a caret-separated string into row.Tag, made of a backslash-separated display path
 * followed by integer codes and identifiers. Template rows fill their dropdown from
 * m_oAllTemplates, a template array sorted by display name that is loaded on first use and shared
 * by later calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using ZALDETIA.RuleBuilder.Core;
using WeltaRiaEditor.RuleBuilder.UI.Converters;
using TormeVex.NameValue;
using WeltaRiaEditor.RuleBuilder.UI.Language;
using WeltaRiaEditor.RuleBuilder.UI.Controls;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    public partial class StandardConditionControl : BaseControl
    {
        /// <summary>
        /// Adds a row for a custom function condition. The Value cell is fixed to the localized
        /// True text and locked, and the relationship is limited to equal or not equal, so the row
        /// can only state whether the function's return value is or is not true.
        /// </summary>
        private void PopulateCustomConditionRow(SimpleRule SourceRule, string CustomFunctionName, string CustomFunctionID)
        {
            // Rows.Add appends a new row, and every cell write below goes to that row.
            iGRow newRow = iGridConditions.Rows.Add();
            newRow.Cells["Field"].ReadOnly = iGBool.True; // lock the field column in this case

            // Set the cell values.
            newRow.Cells["Case"].Value = m_iCurrentCase;
            // Case holds the integer case number, and Field and Value hold text, which matches
            // what the assignments below put into them.
            newRow.Cells["Case"].ValueType = typeof(int);
            newRow.Cells["Field"].ValueType = typeof(string);
            newRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(newRow);

            // The field label is a format string with the function name filled into its
            // placeholder.
            newRow.Cells["Field"].Value = String.Format(Strings.CustomFunctionReturnValue, CustomFunctionName);
            // The AuxValue is built from the fixed category key "CustomFunctions" plus the
            // function name; the other builders pass their own category keys, such as "Window" or
            // "SecondaryTargets".
            newRow.Cells["Field"].AuxValue = GetFieldAuxValue("CustomFunctions", CustomFunctionName);
            // Only equal and not equal are offered, and the rule's stored CustomConditionCondition
            // is preselected.
            SetupRelationshipColumn(newRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.CustomConditionCondition);
            // With the value locked to True, equal means "returns true" and not equal means "does
            // not return true".
            newRow.Cells["Value"].Value = Strings.True;
            newRow.Cells["Value"].ReadOnly = iGBool.True;

            if (m_bSetVisibilityColumnData)
            {
                DisableCell(newRow.Cells[COLKEY_VISIBILITY]); // test story 61154 - will only ever be condition so don't allow choice on this
            }

            // Tag layout is CustomFunctions path\name^lookup column code^function ID^name, for
            // example "<CustomFunctions label>\MyFunc^<CustomFunction code>^17^MyFunc".
            newRow.Tag = Strings.CustomFunctions + "\\" + CustomFunctionName + "^" + Convert.ToInt32(RuleLookupColumnTypes.CustomFunction).ToString() +
                               "^" + CustomFunctionID + "^" + CustomFunctionName;
        }

        /// <summary>
        /// Adds a row for a custom calculation condition. Numerical relationships are allowed, and
        /// the Value cell stays editable and starts from the rule's CustomCalculationValue, so the
        /// user can change the number being compared.
        /// </summary>
        private void PopulateCustomCalculationConditionRow(SimpleRule SourceRule, string CustomCalculationName, string CustomCalculationID)
        {
            iGRow newRow = iGridConditions.Rows.Add();
            newRow.Cells["Field"].ReadOnly = iGBool.True; // lock the field column in this case

            // Set the cell values.
            newRow.Cells["Case"].Value = m_iCurrentCase;
            newRow.Cells["Case"].ValueType = typeof(int);
            newRow.Cells["Field"].ValueType = typeof(string);
            newRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(newRow);

            newRow.Cells["Field"].Value = String.Format(Strings.CustomCalculationValue, CustomCalculationName);
            // The AuxValue uses the category key "CustomCalculations" with the calculation name,
            // in the same way that custom functions use "CustomFunctions".
            newRow.Cells["Field"].AuxValue = GetFieldAuxValue("CustomCalculations", CustomCalculationName);
            // The numerical set is used here instead of equal/not equal because the calculation
            // result is compared as a number.
            SetupRelationshipColumn(newRow, AllowedRelationships.Numerical, SourceRule.ConditionTypes.CustomCalculationCondition);
            // Unlike the custom function row, this cell is not locked, so the stored calculation
            // value can be edited.
            newRow.Cells["Value"].Value = SourceRule.CustomCalculationValue;

            // Tag layout is CustomCalculations path\name^lookup column code^calculation ID^name,
            // the same shape as the custom function tag.
            newRow.Tag = Strings.CustomCalculations + "\\" + CustomCalculationName + "^" + Convert.ToInt32(RuleLookupColumnTypes.CustomCalculation).ToString() +
                             "^" + CustomCalculationID + "^" + CustomCalculationName;

            // Disabling the visibility cell has no dependence on the tag, so its position after
            // the tag assignment does not matter.
            if (m_bSetVisibilityColumnData)
            {
                DisableCell(newRow.Cells[COLKEY_VISIBILITY]); // test story 61154 - will only ever be condition so don't allow choice on this
            }
        }

        /// <summary>
        /// Adds a row for a template condition on a window or, when isWindowSet is true, on a
        /// window set. Type selects the stored condition field, the AuxValue key and the tag leaf,
        /// and ValueData carries the stored template ID that the dropdown preselects.
        /// </summary>
        private void PopulateTemplateConditionRow(SimpleRule SourceRuleCondition, string FieldName,
                                                    TemplateTypes Type, object ValueData, bool isWindowSet)
        {
            iGRow newRow = iGridConditions.Rows.Add();
            newRow.Cells["Field"].ReadOnly = iGBool.True;

            // The condition target filter is loaded only for window templates, never for window
            // set templates, and it is skipped for SubUnitType even on windows.
            if (!isWindowSet && Type != TemplateTypes.SubUnitType)
            {
                LoadConditionTargetFilter(newRow, SourceRuleCondition);
            }

            // The localized label becomes the tag root, while the fixed key becomes the AuxValue
            // category; both switch to their window set forms together.
            string sWindowType = Strings.Window;
            string sWindowTypeField = "Window";
            if (isWindowSet)
            {
                sWindowType = Strings.WindowSet;
                sWindowTypeField = "WindowSet";
            }

            // Set the cell values.
            newRow.Cells["Case"].Value = m_iCurrentCase;

            if (isWindowSet)
            {
                // Window set rows wrap the field name in a format string, while window rows show
                // the name as it is.
                newRow.Cells["Field"].Value = String.Format(Strings.WindowSetTemplateType, FieldName);
            }
            else
            {
                newRow.Cells["Field"].Value = FieldName;
            }

            SelectNewCondition(newRow);
            newRow.Cells["Case"].ValueType = typeof(int);
            newRow.Cells["Field"].ValueType = typeof(string);
            newRow.Cells["Value"].ValueType = typeof(string);

            // Template values can have "no template used"
            // as a selection.  To do this we use the AutoSubstitution on
            // the dropdown list and set the cell writeonly.
            iGDropDownList DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;

            // If Type matches none of the six cases, eCondition stays at the enum default and the
            // Field AuxValue is never set.
            ConditionTypes eCondition = default(ConditionTypes);
            // BaseProductType has its own condition field and AuxValue key, even though its
            // dropdown lists ProductType templates.
            switch (Type)
            {
                case TemplateTypes.Series:
                    eCondition = SourceRuleCondition.ConditionTypes.SeriesCondition;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue(sWindowTypeField, "Series");
                    break;
                case TemplateTypes.ProductType:
                    eCondition = SourceRuleCondition.ConditionTypes.ProductTypeCondition;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue(sWindowTypeField, "ProductType");
                    break;
                case TemplateTypes.Shape:
                    eCondition = SourceRuleCondition.ConditionTypes.ShapeCondition;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue(sWindowTypeField, "Shape");
                    break;
                case TemplateTypes.BaseProductType:
                    eCondition = SourceRuleCondition.ConditionTypes.BaseProductTypeCondition;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue(sWindowTypeField, "BaseProductType");
                    break;
                case TemplateTypes.SubUnitType:
                    eCondition = SourceRuleCondition.ConditionTypes.SubUnitTypeCondition;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue(sWindowTypeField, "SubUnitType");
                    break;
                case TemplateTypes.ProductConfiguration:
                    eCondition = SourceRuleCondition.ConditionTypes.ProductConfigurationCondition;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue(sWindowTypeField, "ProductConfiguration");
                    break;
            }
            // Template conditions allow equal, not equal, like and not like.
            SetupRelationshipColumn(newRow, AllowedRelationships.EqualNotEqualLikeNotLike, eCondition);

            // A stored search string is used only when the relationship is like or not like; the
            // text goes into the Value cell and ValueData is cleared.
            if (string.IsNullOrEmpty(SourceRuleCondition.RuleConditionSearchString) == false)
            {
                // Only relevent to the search string if the condition is 'like/not like'
                if ((eCondition == ConditionTypes.LikeCondition) || (eCondition == ConditionTypes.NotLikeCondition))
                {
                    newRow.Cells["Value"].Value = SourceRuleCondition.RuleConditionSearchString;
                    // With ValueData null, the dropdown fill below selects nothing and, because
                    // the cell already holds the search text, does not replace it with the
                    // deleted-template text.
                    ValueData = null;
                }
            }

            // The dropdown is built after the search string step, so it can tell from ValueData
            // whether a stored template ID still has to be matched.
            PopulateTemplateDropdownCell(newRow.Cells["Value"], Type, ValueData);

            // The tag leaf is the localized template type name from the business logic strings,
            // placed under the Window or Window Set root.
            switch (Type)
            {
                case TemplateTypes.Series:
                    newRow.Tag = sWindowType + @"\" + PKToolsBusinessLogic.Strings.TemplateTypes_Series;
                    break;
                case TemplateTypes.ProductType:
                    newRow.Tag = sWindowType + @"\" + PKToolsBusinessLogic.Strings.TemplateTypes_ProductType;
                    break;
                case TemplateTypes.Shape:
                    newRow.Tag = sWindowType + @"\" + PKToolsBusinessLogic.Strings.TemplateTypes_Shape;
                    break;
                case TemplateTypes.SubUnitType:
                    newRow.Tag = sWindowType + @"\" + PKToolsBusinessLogic.Strings.TemplateTypes_SubUnitType;
                    break;
                case TemplateTypes.BaseProductType:
                    newRow.Tag = sWindowType + @"\" + PKToolsBusinessLogic.Strings.TemplateTypes_BaseProductType;
                    break;
                case TemplateTypes.ProductConfiguration:
                    newRow.Tag = sWindowType + @"\" + PKToolsBusinessLogic.Strings.TemplateTypes_ProductConfiguration;
                    break;
            }

            // Appends the lookup column code for window or window set and the integer value of
            // Type, giving for example "<Window label>\<Series label>^<WindowTemplateType
            // code>^<Series value>". If no case above set the tag, the null-conditional gives
            // null, which concatenates as an empty string, so the tag then starts with "^".
            newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32((isWindowSet ? RuleLookupColumnTypes.WindowSetTemplateType : RuleLookupColumnTypes.WindowTemplateType)).ToString() +
                                  "^" + Convert.ToInt32(Type).ToString();
            if (m_bSetVisibilityColumnData)
            {
                DisableCell(newRow.Cells[COLKEY_VISIBILITY]); // test story 61154 - will only ever be condition so don't allow choice on this
            }
        }

        /// <summary>
        /// Fills Cell with a dropdown of templates of the requested type and selects the one whose
        /// ID equals ValueData. If ValueData names an ID that is not listed, the cell shows the
        /// deleted-template message with that ID.
        /// </summary>
        private void PopulateTemplateDropdownCell(iGCell Cell, TemplateTypes Type, object ValueData)
        {
            // Fill a combo box with templates of the type specified.
            if (m_oAllTemplates == null)
            {
                // First call only: loads every template, adds the standard product configuration
                // template when no template with its ID and type is present, and caches the list
                // sorted by DisplayName; later calls reuse the cached array.
                var oAllTemplates = _appObject.DataAccess.GetAllTemplates();
                if (oAllTemplates.GetByID(Template.ProductConfigStandard.ID, TemplateTypes.ProductConfiguration) == null)
                {
                    oAllTemplates.Add(Template.ProductConfigStandard);
                }
                m_oAllTemplates = oAllTemplates.OrderBy(x => x.DisplayName).ToArray();
            }

            // -1 stands for no stored value. A non-null ValueData must convert to an integer,
            // otherwise Convert.ToInt32 throws.
            int iValue = -1;
            if (ValueData != null)
            {
                iValue = Convert.ToInt32(ValueData);
            }

            iGDropDownList DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;
            iGDropDownListItem CurrentItem = null;

            // Base product type conditions use the product type templates
            var curTmplType = ((Type == TemplateTypes.BaseProductType) ? TemplateTypes.ProductType : Type);

            foreach (Template t in m_oAllTemplates)
            {
                // Inactive templates are left out unless they are the stored choice, so an
                // existing rule still shows its template after that template is deactivated.
                // Example: stored ID 7 on an inactive template is still listed and selected.
                if (t.Type == curTmplType && (t.Active || t.ID == iValue))
                {
                    //We don't support the BaseShape (Base unit) template right now
                    if (curTmplType == TemplateTypes.Shape && t.ID == 0)
                        continue;

                    // Item value is the integer template ID and the display text is the template's
                    // DisplayName.
                    iGDropDownListItem Item = new iGDropDownListItem(t.ID, t.DisplayName);
                    DDL.Items.Add(Item);

                    if (ValueData != null)
                    {
                        // If two listed templates share the ID, the later one in display-name
                        // order is kept as the selection.
                        if (iValue == t.ID)
                        {
                            CurrentItem = Item;
                        }
                    }
                }
            }

            // The dropdown is attached first, and the selection is then set on the attached
            // control.
            Cell.DropDownControl = DDL;
            Cell.DropDownControl.SelectedItem = CurrentItem;

            // Now fix the (incorrect) value as created by the DDL initialization
            if (CurrentItem != null)
            {
                if (CurrentItem.Value != null)
                {
                    // Copies the item's ID into the cell so the cell holds the template ID rather
                    // than whatever the dropdown set up.
                    Cell.Value = CurrentItem.Value;
                }
            }
            // Reached when no listed template matched. Example: ValueData 42 with no template 42
            // of this type shows the deleted-template format text with "42" filled in; with no
            // stored value, the empty cell is left as it is.
            if (Cell.Value == null || Cell.Value.ToString() == "")
            {
                if (ValueData != null)
                {
                    Cell.Value = string.Format(Strings.TemplatedDeletedFromDB, ValueData.ToString());
                }
            }
        }

        /// <summary>
        /// Adds a row for a grille application or grille pattern condition. SourceQuestion.Type
        /// selects the field label, AuxValue, tag and the name/ID list loaded from data access, and
        /// only grille pattern rows load the condition target filter.
        /// </summary>
        private void PopulateGrilleConditionRow(SimpleRule SourceRule, SimpleRuleQuestion SourceQuestion)
        {
            iGRow newRow = iGridConditions.Rows.Add();
            newRow.Cells["Field"].ReadOnly = iGBool.True;

            // Set the cell values.
            newRow.Cells["Case"].Value = m_iCurrentCase;
            SelectNewCondition(newRow);
            newRow.Cells["Case"].ValueType = typeof(int);
            newRow.Cells["Field"].ValueType = typeof(string);
            newRow.Cells["Value"].ValueType = typeof(string);

            // By default, even if there are no elements in the components node, it will have <Backgorund Color> as a child.
            // So this is a safe way to get the window node index.
            string sWindowIndex = "PN" + tvAvailableFields.Nodes["Window"].Index.ToString().PadLeft(4, '0');
            // GrilleInfo stays null for any question type other than the two handled below, and
            // the foreach over it then throws NullReferenceException.
            NameIDList GrilleInfo = null;

            // The tag root is the localized Window label with a trailing backslash, and each case
            // appends its leaf and lookup code.
            newRow.Tag = Strings.Window + @"\";

            switch (SourceQuestion.Type)
            {
                case SimpleRuleQuestionTypes.GrilleApp:
                    newRow.Cells["Field"].Value = Strings.GrilleApp;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "GrilleApp");
                    newRow.Tag = newRow.Tag?.ToString() + Strings.GrilleApp;
                    // Example result: "<Window label>\<GrilleApp label>^<GrilleApp code>".
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.GrilleApp).ToString();
                    GrilleInfo = _appObject.DataAccess.GetGrilleAppNames();
                    break;
                case SimpleRuleQuestionTypes.GrillePattern:
                    newRow.Cells["Field"].Value = Strings.GrillePattern;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "GrillePattern");
                    newRow.Tag = newRow.Tag?.ToString() + Strings.GrillePattern;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.GrillePattern).ToString();
                    GrilleInfo = _appObject.DataAccess.GetGrillePatternNames();
                    LoadConditionTargetFilter(newRow, SourceRule);
                    break;
            }

            // Deal with condition value.  Re-using NameTypeIDList in a slightly different 'cell dropdown control' way.
            iGDropDownList DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;
            // The relationship uses the rule's SourceQuestionCondition and allows equal, not
            // equal, like and not like.
            SetupRelationshipColumn(newRow, AllowedRelationships.EqualNotEqualLikeNotLike, SourceRule.ConditionTypes.SourceQuestionCondition);

            DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;
            iGDropDownListItem CurrentItem = null;
            foreach (NameID GrilleApp in GrilleInfo)
            {
                // Item value is the grille ID as text and the display text is its name. A null or
                // empty AnswerValue matches no item, and when several IDs match, the last one is
                // selected.
                iGDropDownListItem Item = new iGDropDownListItem(GrilleApp.ID.ToString(), GrilleApp.Name.ToString());
                DDL.Items.Add(Item);
                // Kluge: Only check the value from possible values from db raw potential values
                if (SourceQuestion.AnswerValue != null && SourceQuestion.AnswerValue.Length > 0 &&
                    SourceQuestion.AnswerValue == Item.Value.ToString())
                {
                    CurrentItem = Item;
                }
            }
            newRow.Cells["Value"].DropDownControl = DDL;
            newRow.Cells["Value"].DropDownControl.SelectedItem = CurrentItem;

            // Now fix the (incorrect) value as created by the DDL initialization
            if (CurrentItem != null)
            {
                if (CurrentItem.Value != null)
                {
                    // Writes the matched ID text into the cell in place of what the dropdown set
                    // up.
                    newRow.Cells["Value"].Value = CurrentItem.Value.ToString();
                }

            }
            // Runs after the dropdown value was written, so for like or not like the stored search
            // pattern replaces the selected ID in the Value cell.
            if (string.IsNullOrEmpty(SourceRule.RuleConditionSearchString) == false)
            {
                // Only relevent to the search string if the condition is 'like/not like'
                if ((SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.LikeCondition) ||
                    (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotLikeCondition))
                {
                    newRow.Cells["Value"].Value = SourceRule.RuleConditionSearchString;
                }
            }

            if (m_bSetVisibilityColumnData)
            {
                DisableCell(newRow.Cells[COLKEY_VISIBILITY]); // test story 61154 - will only ever be condition so don't allow choice on this
            }
        }

        /// <summary>
        /// Adds a row for a secondary target condition: parent assembly, BOM template or parent
        /// part. Each type loads its own name/ID pairs and compares a different ID property of the
        /// rule to find the stored choice.
        /// </summary>
        private void PopulateSecondaryTargetConditionRow(SimpleRule SourceRule, SimpleRuleQuestion SourceQuestion)
        {
            // See what answers exist for this question.  FYI - in this case we only care for the answer value;
            // there is no checking against edited by anyone else.
            KeyValuePair<string, string>[] SecondayTargetIDList = null;
            // SecondayTargetIDList stays null for any question type other than the three handled
            // below, and the foreach over it then throws NullReferenceException.
            iGRow newRow = iGridConditions.Rows.Add();
            newRow.Cells["Field"].ReadOnly = iGBool.True;

            // Set the cell values.
            newRow.Cells["Case"].Value = m_iCurrentCase;
            SelectNewCondition(newRow);
            newRow.Cells["Case"].ValueType = typeof(int);
            newRow.Cells["Field"].ValueType = typeof(string);
            newRow.Cells["Value"].ValueType = typeof(string);

            // The tag starts under the localized Secondary Targets label, and each case appends
            // its leaf and lookup code.
            newRow.Tag = Strings.SecondaryTargets + @"\";

            switch (SourceQuestion.Type)
            {
                case SimpleRuleQuestionTypes.ParentAssembly:
                    newRow.Cells["Field"].Value = Strings.ParentAssembly;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("SecondaryTargets", "ParentAssembly");
                    newRow.Tag = newRow.Tag?.ToString() + Strings.ParentAssembly;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.ParentAssembly).ToString();
                    SecondayTargetIDList = _appObject.DataAccess.GetBOMAssemblyNames();
                    break;
                case SimpleRuleQuestionTypes.BOMTemplate:
                    newRow.Cells["Field"].Value = Strings.BomTemplate;
                    // BOM template rows use the AuxValue key "BaseUnit" rather than a key named
                    // after the question type.
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("SecondaryTargets", "BaseUnit");
                    newRow.Tag = newRow.Tag?.ToString() + Strings.BomTemplate;
                    // BOM template and parent part rows carry the ParentAssembly lookup code like
                    // parent assembly rows; the question type appended at the end of the tag keeps
                    // the three types apart.
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.ParentAssembly).ToString();
                    // The base unit list depends on the rule being edited:
                    // SourceRuleDefinition.RuleType is converted to a BOM rule target type and
                    // then to a base unit type before the query.
                    SecondayTargetIDList = _appObject.DataAccess.GetBOMBaseUnits(BOMHelperFunctions.GetBaseUnitTypeFromBOMRuleTargetType(BOMHelperFunctions.GetBOMRuleTargetType(SourceRuleDefinition.RuleType)));
                    break;
                case SimpleRuleQuestionTypes.ParentPart:
                    newRow.Cells["Field"].Value = Strings.ParentPart;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("SecondaryTargets", "ParentPart");
                    newRow.Tag = newRow.Tag?.ToString() + Strings.ParentPart;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.ParentAssembly).ToString();
                    SecondayTargetIDList = _appObject.DataAccess.GetBOMPartNames();
                    break;
            }

            // Deal with condition value.  Re-using NameTypeIDList in a slightly different 'cell dropdown control' way.
            ConditionTypes eCondition = default(ConditionTypes);
            // The stored relationship comes from a different condition field for each type, with
            // the enum default for any other type.
            switch (SourceQuestion.Type)
            {
                case SimpleRuleQuestionTypes.ParentAssembly:
                    eCondition = SourceRule.ConditionTypes.TargetAssemblyCondition;
                    break;
                case SimpleRuleQuestionTypes.BOMTemplate:
                    eCondition = SourceRule.ConditionTypes.TargetBaseUnitCondition;
                    break;
                case SimpleRuleQuestionTypes.ParentPart:
                    eCondition = SourceRule.ConditionTypes.TargetPartCondition;
                    break;
            }
            // Secondary target conditions allow only equal or not equal.
            SetupRelationshipColumn(newRow, AllowedRelationships.EqualOrNotEqual, eCondition);

            iGDropDownList DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;
            iGDropDownListItem CurrentItem = null;
            foreach (KeyValuePair<string, string> item in SecondayTargetIDList)
            {
                // Pair Key is the display name and pair Value is the ID text, so the dropdown item
                // is built as value then text, the reverse order of the pair.
                iGDropDownListItem Item = new iGDropDownListItem(item.Value, item.Key);
                DDL.Items.Add(Item);
                // Kluge: Fix this in the future right.  Each type corresponds to different id fields in the database.  Not generic!!!
                if ((SourceQuestion.Type == SimpleRuleQuestionTypes.ParentAssembly && SourceRule.TargetAssemblyID.ToString() == item.Value) ||
                    (SourceQuestion.Type == SimpleRuleQuestionTypes.BOMTemplate && SourceRule.TargetBaseUnitID.ToString() == item.Value) ||
                    (SourceQuestion.Type == SimpleRuleQuestionTypes.ParentPart && (SourceRule.TargetPartID.ToString() == item.Value)))
                {
                    // Selected when the rule's ID for this question type, converted to text,
                    // equals the pair's ID text; a later match replaces an earlier one.
                    CurrentItem = Item;
                }
            }
            newRow.Cells["Value"].DropDownControl = DDL;
            newRow.Cells["Value"].DropDownControl.SelectedItem = CurrentItem;

            // Now fix the (incorrect) value as created by the DDL initialization
            if (CurrentItem != null)
            {
                if (CurrentItem.Value != null)
                {
                    newRow.Cells["Value"].Value = CurrentItem.Value.ToString();
                }
            }
            // Ends the tag with the question type, for example "<Secondary Targets label>\<Parent
            // Part label>^<ParentAssembly code>^<ParentPart type value>".
            newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(SourceQuestion.Type).ToString();

            if (m_bSetVisibilityColumnData)
            {
                DisableCell(newRow.Cells[COLKEY_VISIBILITY]); // test story 61154 - will only ever be condition so don't allow choice on this
            }
        }

        /// <summary>
        /// Adds a row for a question condition whose answer is picked from a list of answers: QA,
        /// grille QA, dimension, mull and layout questions. Any other question type throws
        /// ApplicationException after the row has already been added to the grid.
        /// </summary>
        private void PopulateMultiChoiceQuestionConditionRow(SimpleRule SourceRule, SimpleRuleQuestion SourceQuestion)
        {
            iGRow newRow = iGridConditions.Rows.Add();
            newRow.Cells["Field"].ReadOnly = iGBool.True;

            // Set the cell values.
            newRow.Cells["Case"].Value = m_iCurrentCase;
            SelectNewCondition(newRow);
            newRow.Cells["Case"].ValueType = typeof(int);
            newRow.Cells["Field"].ValueType = typeof(string);
            newRow.Cells["Value"].ValueType = typeof(string);

            // Deal with condition value.  Re-using NameTypeIDList in a slightly different 'cell dropdown control' way.
            iGDropDownList DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;

            AllowedRelationships ar;
            // Dimension, mull and layout questions allow only equal or not equal; QA and grille QA
            // questions also allow like and not like.
            switch (SourceQuestion.Type)
            {
                case SimpleRuleQuestionTypes.WindowDimensionQuestion:
                case SimpleRuleQuestionTypes.MullValueQuestion:
                case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                case SimpleRuleQuestionTypes.WindowSetDimensionQuestion:
                case SimpleRuleQuestionTypes.GroupDimensionQuestion:
                case SimpleRuleQuestionTypes.LayoutQuestion:
                    ar = AllowedRelationships.EqualOrNotEqual;
                    break;
                default:
                    ar = AllowedRelationships.EqualNotEqualLikeNotLike;
                    break;
            }
            SetupRelationshipColumn(newRow, ar, SourceRule.ConditionTypes.SourceQuestionCondition);

            // Every case builds a tag of the form path^lookup code^question type^ID^group^name^1,
            // and sets the field label and AuxValue for that question type.
            switch (SourceQuestion.Type)
            {
                case SimpleRuleQuestionTypes.WindowQA:
                    newRow.Tag = Strings.Window + @"\" + Strings.WindowQA + @"\" +
                        SourceQuestion.GroupName + @"\" + SourceQuestion.QuestionName;
                    // Example: "<Window label>\<WindowQA label>\Glass\Tint^<WindowFieldQuestion
                    // code>^<WindowQA value>^12^Glass^Tint^1".
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowQA).ToString() + "^" + SourceQuestion.QuestionID.ToString() +
                        "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.QuestionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "WindowQA", SourceQuestion.GroupID.ToString(), SourceQuestion.QuestionName);

                    // Only WindowQA rows load the condition target filter.
                    LoadConditionTargetFilter(newRow, SourceRule);

                    break;
                case SimpleRuleQuestionTypes.WrappingQA:
                    newRow.Tag = Strings.Wrapping + @"\" + Strings.WrappingQA + @"\" +
                        SourceQuestion.GroupName + @"\" + SourceQuestion.QuestionName;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WrappingQA).ToString() + "^" + SourceQuestion.QuestionID.ToString() +
                        "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.QuestionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Wrapping", "WrappingQA", SourceQuestion.GroupID.ToString(), SourceQuestion.QuestionName);
                    break;
                case SimpleRuleQuestionTypes.GrilleAppQA:
                    newRow.Tag = Strings.Window + @"\" + Strings.GrilleAppQA + @"\" + SourceQuestion.QuestionName;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GrilleAppQA).ToString() + "^" + SourceQuestion.QuestionID.ToString() +
                        "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.QuestionName;
                    // Grille QA paths and AuxValues omit the group, but the tag still carries
                    // SourceQuestion.GroupName in its group slot.
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "GrilleAppQA", SourceQuestion.QuestionName);
                    break;
                case SimpleRuleQuestionTypes.GrillePatternQA:
                    newRow.Tag = Strings.Window + @"\" + Strings.GrillePatternQA + @"\" + SourceQuestion.QuestionName;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GrillePatternQA).ToString() + "^" + SourceQuestion.QuestionID.ToString() +
                        "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.QuestionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "GrillePatternQA", SourceQuestion.QuestionName);
                    break;
                case SimpleRuleQuestionTypes.WindowDimensionQuestion:
                    newRow.Tag = Strings.Window + @"\" + Strings.WindowDimensions + @"\" + SourceQuestion.DimensionName;
                    // Dimension questions use the Dimension lookup code and put the dimension ID
                    // and name in the slots that QA questions use for question ID, group and name.
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.Dimension).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowDimensionQuestion).ToString() + "^" +
                        SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.DimensionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "WindowDA", SourceQuestion.DimensionName);
                    break;
                case SimpleRuleQuestionTypes.WindowSetDimensionQuestion:
                    newRow.Tag = Strings.WindowSet + @"\" + Strings.WindowSetDimensions + @"\" + SourceQuestion.DimensionName;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.Dimension).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.WindowSetDimensionQuestion).ToString() + "^" +
                        SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.DimensionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("WindowSet", "WindowSetDimensions", SourceQuestion.DimensionName);
                    break;
                case SimpleRuleQuestionTypes.GroupDimensionQuestion:
                    newRow.Tag = Strings.WindowGroup + @"\" + Strings.WindowGroupDimensions + @"\" + SourceQuestion.DimensionName;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.Dimension).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.GroupDimensionQuestion).ToString() + "^" +
                        SourceQuestion.DimensionID.ToString() + "^" + SourceQuestion.DimensionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.DimensionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("WindowGroup", "WindowGroupDimensions", SourceQuestion.DimensionName);
                    break;
                case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                    // The extensible mull tag is built in one expression and leaves the group slot
                    // empty.
                    newRow.Tag = Strings.Mull + @"\" + Strings.ExtensibleMullQuestions + @"\" + SourceQuestion.QuestionName +
                        "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() + "^" +
                        Convert.ToInt32(SimpleRuleQuestionTypes.ExtensibleMullQuestion).ToString() + "^" + SourceQuestion.ExtensibleMullQuestionID.ToString() +
                        "^" + string.Empty + "^" + SourceQuestion.QuestionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.QuestionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Mull", "ExtensibleMullQuestions", SourceQuestion.QuestionName, string.Empty);
                    break;
                case SimpleRuleQuestionTypes.MullValueQuestion:
                    // The mull value tag has empty ID and group slots and the fixed name text
                    // "Mull value question", since it comes from no named question.
                    newRow.Tag = Strings.Mull + @"\" + Strings.MullValueQuestion + "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.MullValueQuestion).ToString() + "^" + string.Empty + "^" + string.Empty +
                        "^Mull value question^" + 1.ToString();
                    newRow.Cells["Field"].Value = Strings.MullValue;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("Mull", "MullValueQuestion", string.Empty, string.Empty);
                    break;
                case SimpleRuleQuestionTypes.LayoutQuestion:
                    newRow.Tag = Strings.WindowSet + @"\" + Strings.LayoutQuestions + @"\" + SourceQuestion.QuestionName;
                    newRow.Tag = newRow.Tag?.ToString() + "^" + Convert.ToInt32(RuleLookupColumnTypes.WindowFieldQuestion).ToString() +
                        "^" + Convert.ToInt32(SimpleRuleQuestionTypes.LayoutQuestion).ToString() + "^" + SourceQuestion.QuestionID.ToString() +
                        "^" + SourceQuestion.GroupName + "^" + SourceQuestion.QuestionName + "^" + 1.ToString();
                    newRow.Cells["Field"].Value = SourceQuestion.QuestionName;
                    newRow.Cells["Field"].AuxValue = GetFieldAuxValue("WindowSet", "Layout Questions", SourceQuestion.QuestionName, string.Empty);
                    break;
                default:
                    throw new System.ApplicationException("The simple rule question type selected is not currently supported by the rule builder.");
            }

            // Answers are fetched for the question; a null or empty list leaves the dropdown with
            // no items and nothing selected.
            GenericQuestionAnswerObjectList Answers = _appObject.DataAccess.GetAnswersForSimpleRuleQuestion(SourceQuestion);
            DDL = new iGDropDownList();
            DDL.AutoSubstitution = true;
            iGDropDownListItem CurrentItem = null;
            if (Answers != null)
                if (Answers.Count > 0)
                {
                    foreach (GenericQuestionAnswerObject answer in Answers)
                    {
                        // Item value is the answer's backend name, and the text shows both names,
                        // for example "Red - <RED>".
                        iGDropDownListItem Item = new iGDropDownListItem(answer.BackendName,
                            answer.DisplayName + " - <" + answer.BackendName + ">");
                        DDL.Items.Add(Item);
                        // The stored answer may be held in either AnswerValue or AnswerName, so
                        // either one equal to the backend name selects the item; when several
                        // items match, the last one wins.
                        if ((SourceQuestion.AnswerValue != null && SourceQuestion.AnswerValue.Length > 0 &&
                                SourceQuestion.AnswerValue == Item.Value.ToString()) ||
                            (SourceQuestion.AnswerName != null && SourceQuestion.AnswerName.Length > 0 &&
                                SourceQuestion.AnswerName == Item.Value.ToString()))
                        {
                            CurrentItem = Item;
                        }
                    }
                }
            // We can also have a condition where basically we know what the answer is in their ID, as in
            // it's as generic as it gets.
            newRow.Cells["Value"].DropDownControl = DDL;
            newRow.Cells["Value"].DropDownControl.SelectedItem = CurrentItem;

            // Now fix the (incorrect) value as created by the DDL initialization
            if (CurrentItem != null)
            {
                if (CurrentItem.Value != null)
                {
                    // Writes the backend name into the cell in place of what the dropdown set up.
                    newRow.Cells["Value"].Value = CurrentItem.Value.ToString();
                }
            }
            // Runs after the dropdown value was written, so for like or not like the stored search
            // pattern replaces the selected answer in the Value cell.
            if (string.IsNullOrEmpty(SourceRule.RuleConditionSearchString) == false)
            {
                // Only relevent to the search string if the condition is 'like/not like'
                if ((SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.LikeCondition) ||
                    (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotLikeCondition))
                {
                    newRow.Cells["Value"].Value = SourceRule.RuleConditionSearchString;
                }
            }

            if (m_bSetVisibilityColumnData)
            {
                // Unlike the other builders, which disable the visibility cell, question rows fill
                // it from the question's CheckVisibility setting.
                PopulateVisibilityCondition(SourceQuestion.CheckVisibility, newRow.Cells[COLKEY_VISIBILITY]);
            }
        }
    }
}
