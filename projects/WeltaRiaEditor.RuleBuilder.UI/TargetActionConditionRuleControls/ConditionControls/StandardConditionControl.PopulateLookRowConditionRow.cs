/*
 * Builds rows of the conditions grid, one method per kind of condition, from the values stored on
 * a rule. Each method appends a row to iGridConditions and stamps it with the current case number.
 * It then calls SelectNewCondition on the row, types the Case, Field and Value cells, and labels
 * Field with display text and an aux value from GetFieldAuxValue. It hands the allowed
 * relationships and the rule's stored condition type to SetupRelationshipColumn. Where the value
 * is a choice, each row gets its own drop-down, copied from a shared option list or loaded from
 * data access, and the option matching the stored value becomes the Value. The row's Tag holds a
 * backslash-separated tree path followed by RuleContructDelimiter and, for some rows, a number or
 * flag; the client and client grouping rows also write names back onto the rule passed in.
 */
using System;
using System.Data;
using System.Windows;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Forms;

using TenTec.Windows.iGridLib;

using TormeVex.NameValue;

using ZALDETIA.PKToolsBusinessLogic;
using ZALDETIA.PKToolsDataAccess.QueryFramework;

using WeltaRiaEditor.CommonUI;
using WeltaRiaEditor.RuleBuilder.Core;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    /// <summary>
    /// A user control that can be loaded within a Standard rule to be able to create and edit conditions. If this control
    /// is loaded within a Rule that is not Standard type, it WILL NOT be able to load all available conditions.
    /// </summary>
    public partial class StandardConditionControl : BaseControl
    {
        #region Private Conditions Populate Methods

        /// <summary>
        /// Populates the LookRow condition.
        /// </summary>
        /// <param name="sourceRule">The rule to equate</param>
        /// <param name="fieldValue">The ID of the look row to select.</param>
        private void PopulateLookRowConditionRow(SimpleRule sourceRule, int fieldValue)
        {
            // Each call appends a new row rather than reusing one, so calling it twice for the
            // same rule yields two LookRow rows. The Case cell copies m_iCurrentCase, so the
            // caller must set that field first.
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            // SelectNewCondition runs once the row exists and its Case is set. The other methods
            // here call it at varying points, but in each of them it comes after those two steps.
            SelectNewCondition(irRow);

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            irRow.Cells["Field"].Value = Strings.LookRow;
            // The aux value is built from the node names Window and NODENAME_LOOKROW, with the two
            // remaining parts empty. Other rows fill up to four parts, such as the client grouping
            // row, which passes the grouping type fourth.
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", NODENAME_LOOKROW, "", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOnly, sourceRule.ConditionTypes.LookRowCondition);

            //Clone available options
            iGDropDownList oAvailableLookRows = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem foundLookRow = null;
            irRow.Cells["Value"].DropDownControl = oAvailableLookRows;
            // Every entry of the shared oAvailableLookRowOptions list is copied into a new list,
            // so each row owns its own drop-down. The cast assumes each option's Value is a boxed
            // int; any other type throws InvalidCastException. If several options equal
            // fieldValue, the last one wins.
            foreach (iGDropDownListItem item in oAvailableLookRowOptions.Items)
            {
                iGDropDownListItem newItem = new iGDropDownListItem(item.Value, item.Text);
                oAvailableLookRows.Items.Add(newItem);
                if ((int)item.Value == fieldValue)
                {
                    foundLookRow = (iGDropDownListItem) item;
                }
            }
            irRow.Cells["Value"].DropDownControl = oAvailableLookRows;
            irRow.Cells["Value"].DropDownControl.SelectedItem = foundLookRow;
            // When no option equals fieldValue, the selection stays null and the Value cell is
            // left empty. A match is stored as an int by going through ToString and
            // Convert.ToInt32, so an option Value of 7 becomes the int 7.
            if (foundLookRow != null && foundLookRow.Value != null)
            {
                irRow.Cells["Value"].Value = Convert.ToInt32(foundLookRow.Value.ToString());
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                // Rows built while visibility column data is being set have their visibility cell
                // disabled. Every method in this file ends with this same step.
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }

            // With D standing for RuleContructDelimiter, the Tag reads as the Window text, a
            // backslash, the LookRow text, then DDDDD and a trailing 1, which is five delimiters
            // in all.
            irRow.Tag = Strings.Window + "\\" + Strings.LookRow + RuleContructDelimiter + RuleContructDelimiter + RuleContructDelimiter + RuleContructDelimiter + RuleContructDelimiter + "1";
        }

        /// <summary>
        /// Fills a sub-unit name row whose Field shows the caller's FieldName and whose Value is
        /// free text with no drop-down. Equal, not equal, like and not like are the relationships
        /// offered.
        /// </summary>
        private void PopulateSubUnitNameConditionRow(SimpleRule SourceRule, string FieldName, string NameValue)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            SelectNewCondition(irRow);

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            irRow.Cells["Field"].Value = FieldName;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "SubUnitName", "", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualNotEqualLikeNotLike, SourceRule.ConditionTypes.SubUnitNameCondition);
            // For a ParadigmQuoteSearch rule whose sub-unit name condition is Like or NotLike, the
            // rule's search string becomes the Value and NameValue is ignored. In every other case
            // NameValue is used, and a null NameValue leaves the Value cell empty.
            if ((SourceRule.RuleConditionSearchType == RuleConditionSearchType.ParadigmQuoteSearch) && (SourceRule.ConditionTypes.SubUnitNameCondition == ConditionTypes.Like || SourceRule.ConditionTypes.SubUnitNameCondition == ConditionTypes.NotLike))
            {
                irRow.Cells["Value"].Value = SourceRule.RuleConditionSearchString;
            }
            else
            {
                if (NameValue != null)
                {
                    irRow.Cells["Value"].Value = NameValue;
                }
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }

            // Unlike the LookRow Tag, this Tag ends with a single delimiter and nothing after it.
            irRow.Tag = Strings.Window + "\\" + Strings.SubUnitName + RuleContructDelimiter;
        }

        /// <summary>
        /// Populates the CustomSizing condition.
        /// </summary>
        /// <param name="SourceRule">The rule to equate</param>
        /// <param name="FieldValue">The ID of the custom sizing option to select.</param>
        private void PopulateCustomSizingConditionRow(SimpleRule SourceRule, int FieldValue)
        {
            // Follows the LookRow pattern, but the Field text and Tag are set before the drop-down
            // is built, and SelectNewCondition runs only after the cells are typed.
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            irRow.Cells["Field"].Value = Strings.CustomSizing;

            SelectNewCondition(irRow);
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "CustomSizing", "", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOnly, SourceRule.ConditionTypes.CustomSizingCondition);

            irRow.Tag = Strings.Window + "\\" + Strings.CustomSizing + RuleContructDelimiter;

            //clone available options
            iGDropDownList oAvailableCustomSizings = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem dcFoundItem = null;
            // Here the match is recorded as the copied item, so the selection refers to an entry
            // of this row's own list. Option Values must be boxed ints for the cast to succeed,
            // and the last matching option wins.
            foreach (iGDropDownListItem item in oAvailableCustomSizingOptions.Items)
            {
                iGDropDownListItem newItem = new iGDropDownListItem(item.Value, item.Text);
                oAvailableCustomSizings.Items.Add(newItem);
                if ((int)item.Value == FieldValue)
                {
                    dcFoundItem = newItem;
                }
            }
            irRow.Cells["Value"].DropDownControl = oAvailableCustomSizings;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundItem;
            // A matched option with empty Text is still set as the drop-down's selection. The
            // Value cell is written only when that Text has at least one character; otherwise it
            // stays empty.
            if (dcFoundItem != null)
            {
                if (dcFoundItem.Text.Length > 0)
                {
                    irRow.Cells["Value"].Value = dcFoundItem.Value;
                }
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// Populates the WindowLocation condition.
        /// </summary>
        private void PopulateWindowLocationConditionRow(SimpleRule SourceRule, int FieldValue)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(irRow);

            irRow.Cells["Field"].Value = Strings.WindowLocation;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("Window", "WindowLocation", "", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOnly, SourceRule.ConditionTypes.WindowLocationCondition);

            irRow.Tag = Strings.Window + "\\" + Strings.WindowLocation + RuleContructDelimiter;

            //clone available options
            iGDropDownList oAvailableWindowLocations = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem dcFoundView = null;
            irRow.Cells["Value"].DropDownControl = oAvailableWindowLocations;
            // The options are copied from the shared oAvailableWindowLocationOptions list. The
            // match is taken from that shared list, and its Value is converted to int for the cell
            // below.
            foreach (iGDropDownListItem item in oAvailableWindowLocationOptions.Items)
            {
                iGDropDownListItem newItem = new iGDropDownListItem(item.Value, item.Text);
                oAvailableWindowLocations.Items.Add(newItem);
                if ((int)item.Value == FieldValue)
                {
                    dcFoundView = item;
                }
            }

            irRow.Cells["Value"].DropDownControl = oAvailableWindowLocations;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundView;
            // A missing match or a null option Value leaves the cell empty. Otherwise the Value is
            // parsed back to an int, so an option Value of 3 yields the int 3.
            if (dcFoundView != null && dcFoundView.Value != null)
            {
                irRow.Cells["Value"].Value = (Convert.ToInt32(dcFoundView.Value.ToString()));
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// Builds a shape type row for either a window or a window set. isWindowSet picks the tree
        /// path, the first aux node name, whether the target filter loads, and the last part of the
        /// Tag.
        /// </summary>
        private void PopulateShapeTypeConditionRow(SimpleRule SourceRule, int FieldValue, bool isWindowSet)
        {
            var treePath = Strings.Window;
            if (isWindowSet)
            {
                treePath = Strings.WindowSet;
            }

            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;
            
            // The condition target filter is loaded only for window rows; window set rows skip it.
            // It runs before the Case value is set, earlier than any other setup step for this
            // row.
            if(!isWindowSet) //WindowSet Shape type set filter will be disabled
            {
                this.LoadConditionTargetFilter(irRow, SourceRule);
            }
        
            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(irRow);

            irRow.Cells["Field"].Value = Strings.ShapeType;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue(isWindowSet ? "WindowSet" : "Window" , "ShapeType", "", "");

            // ShapeGroupCondition drives the relationship column. It also decides further down
            // whether the search string replaces the value chosen from the drop-down.
            SetupRelationshipColumn(irRow, AllowedRelationships.EqualNotEqualLikeNotLike, SourceRule.ConditionTypes.ShapeGroupCondition);

            // Concatenating the bool appends its string form. A window set row therefore ends with
            // two delimiters followed by True, and a window row with two delimiters followed by
            // False.
            irRow.Tag = treePath + "\\" + Strings.ShapeType + RuleContructDelimiter + RuleContructDelimiter + isWindowSet;

            //clone available options
            iGDropDownList oAvailableShapeTypes = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem dcFoundItem = null;
            irRow.Cells["Value"].DropDownControl = oAvailableShapeTypes;
            // Options are copied from oAvailableShapeTypeOptions, and each option's Value must be
            // a boxed int for the comparison with FieldValue. The match is recorded from the
            // shared list.
            foreach (iGDropDownListItem item in oAvailableShapeTypeOptions.Items)
            {
                iGDropDownListItem newItem = new iGDropDownListItem(item.Value, item.Text);
                oAvailableShapeTypes.Items.Add(newItem);
                if ((int)item.Value == FieldValue)
                {
                    dcFoundItem = item;
                }
            }
            irRow.Cells["Value"].DropDownControl = oAvailableShapeTypes;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundItem;
            if (dcFoundItem != null && dcFoundItem.Value != null)
            {
                irRow.Cells["Value"].Value = Convert.ToInt32(dcFoundItem.Value.ToString());
            }
            // When the rule has a non-empty search string and its shape group condition is Like or
            // NotLike, that string overwrites the int taken from the drop-down, so a pattern keeps
            // its text. Unlike the sub-unit name row, the rule's search type is not checked.
            if (!String.IsNullOrEmpty(SourceRule.RuleConditionSearchString))
            {
                if (SourceRule.ConditionTypes.ShapeGroupCondition == ConditionTypes.Like || SourceRule.ConditionTypes.ShapeGroupCondition == ConditionTypes.NotLike)
                {
                    irRow.Cells["Value"].Value = SourceRule.RuleConditionSearchString;
                }
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// Populates the MullOption condition.
        /// </summary>
        private void PopulateMullOptionConditionRow(SimpleRule SourceRule)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(irRow);

            // Mull options allow only equal or not equal.
            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.MullOptionCondition);

            //Clone available options
            iGDropDownList mullOptions = new iGDropDownList { AutoSubstitution = true };
            iGDropDownListItem dcFoundMull = null;
            // Options come from the first column of the table returned by
            // GetRuleLookupMullOptionColumn, which is queried again for every mull option row.
            // Each value's string form serves as both Value and Text.
            foreach (DataRow dr in this._appObject.DataAccess.GetRuleLookupMullOptionColumn().Rows)
            {
                string sMullOption = dr[0].ToString();
                iGDropDownListItem newItem = new iGDropDownListItem(sMullOption, sMullOption);
                mullOptions.Items.Add(newItem);
                // A null MullOption on the rule matches nothing, so nothing is selected and the
                // Value stays empty. A match needs exact, case-sensitive string equality, and the
                // last equal entry wins.
                if (SourceRule.MullOption != null)
                {
                    if (sMullOption == SourceRule.MullOption)
                    {
                        dcFoundMull = newItem;
                    }
                }
            }
            irRow.Cells["Value"].DropDownControl = mullOptions;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundMull;
            if (dcFoundMull != null)
            {
                if (dcFoundMull.Text.Length > 0)
                {
                    irRow.Cells["Value"].Value = dcFoundMull.Value;
                }
            }

            // The Tag ends with one delimiter and the integer value of
            // RuleLookupColumnTypes.SortedStringList, marking the column type. Here the Field cell
            // is filled only after the Tag.
            irRow.Tag = Strings.Mull + "\\" + Strings.MullOption + RuleContructDelimiter + Convert.ToInt32(RuleLookupColumnTypes.SortedStringList).ToString();
            irRow.Cells["Field"].Value = Strings.MullOption;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("Mull", "MullOption", string.Empty, string.Empty);

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// A generic row for an int-keyed enumeration condition. The caller supplies the stored
        /// value, the condition type and relationship set, the tree path, the display name, the two
        /// aux node names, the option list to copy, and the column type that ends the Tag.
        /// </summary>
        private void PopulateEnumerationConditionRow(int? FieldValue, ConditionTypes ConditionType, string TreePath, string FieldDisplayName, string Node1, string Node2, iGDropDownList Values, AllowedRelationships AllowedRelationships, RuleLookupColumnTypes ColumnType)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(irRow);

            SetupRelationshipColumn(irRow, AllowedRelationships, ConditionType);

            //Clone available options
            iGDropDownList eles = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem FoundItem = null;
            foreach (iGDropDownListItem item in Values.Items)
            {
                iGDropDownListItem newItem = new iGDropDownListItem(item.Value, item.Text);
                eles.Items.Add(newItem);
                // Because && short-circuits, a null FieldValue skips the int cast entirely and
                // selects nothing. With a value present, each option's Value must be a boxed int,
                // and the last equal option wins.
                if (FieldValue.HasValue  && (int)item.Value == FieldValue)
                {
                    FoundItem = newItem;
                }
            }
            irRow.Cells["Value"].DropDownControl = eles;
            irRow.Cells["Value"].DropDownControl.SelectedItem = FoundItem;
            if (FoundItem != null)
            {
                // As in the custom sizing row, a matched option with empty Text is selected in the
                // drop-down but never written to the Value cell.
                if (FoundItem.Text.Length > 0)
                {
                    irRow.Cells["Value"].Value = FoundItem.Value;
                }
            }

            // The Tag is TreePath, one delimiter and the column type as a number. For example, a
            // column type whose enum value is 4 gives TreePath followed by the delimiter and 4.
            irRow.Tag = TreePath + RuleContructDelimiter + Convert.ToInt32(ColumnType).ToString();
            irRow.Cells["Field"].Value = FieldDisplayName;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue(Node1, Node2, string.Empty, string.Empty);

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// Builds a free-text row for a decimal field, with no drop-down; the relationship column
        /// offers the Numerical set.
        /// </summary>
        private void PopulateDecimalConditionRow(decimal? DecimalValue, ConditionTypes ConditionType, string TreePath, string FieldDisplayName, string Node1, string Node2, RuleLookupColumnTypes ColumnType)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(irRow);

            SetupRelationshipColumn(irRow, AllowedRelationships.Numerical, ConditionType);

            // G29 writes the decimal without trailing zeros, so 2.500m shows as 2.5 and 10m as 10.
            // A null value gives an empty string rather than zero.
            irRow.Cells["Value"].Value = DecimalValue.HasValue ? DecimalValue.Value.ToString("G29") : string.Empty;

            irRow.Tag = TreePath + RuleContructDelimiter + Convert.ToInt32(ColumnType).ToString();
            irRow.Cells["Field"].Value = FieldDisplayName;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue(Node1, Node2, string.Empty, string.Empty);

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        /// <summary>
        /// The float counterpart of the decimal row, with the same Numerical relationships and Tag
        /// layout.
        /// </summary>
        private void PopulateFloatConditionRow(float? FloatValue, ConditionTypes ConditionType, string TreePath, string FieldDisplayName, string Node1, string Node2, RuleLookupColumnTypes ColumnType)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            SelectNewCondition(irRow);

            SetupRelationshipColumn(irRow, AllowedRelationships.Numerical, ConditionType);

            // R is the round-trip format, so the text parses back to the same float; for example,
            // 0.1f is shown as 0.1. A null value gives an empty string.
            irRow.Cells["Value"].Value = FloatValue.HasValue ? FloatValue.Value.ToString("R") : string.Empty;

            irRow.Tag = TreePath + RuleContructDelimiter + Convert.ToInt32(ColumnType).ToString();
            irRow.Cells["Field"].Value = FieldDisplayName;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue(Node1, Node2, string.Empty, string.Empty);

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        private void PopulateQuoteEffectiveDateConditionRow(SimpleRule SourceRule, DateTime FieldValue)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            // Unlike the other rows, the Value cell is typed as DateTime, so the grid holds a
            // date, shown through the FormatString set below.
            irRow.Cells["Value"].ValueType = typeof(DateTime);

            SelectNewCondition(irRow);

            irRow.Cells["Field"].Value = Strings.QuoteEffectiveDate;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("QuoteHeader", "QuoteEffectiveDate", "", "");

            // Dates accept the numeric comparisons except modulus.
            SetupRelationshipColumn(irRow, AllowedRelationships.NumericalExceptModulus, SourceRule.ConditionTypes.QuoteEffectiveDateCondition);

            irRow.Tag = Strings.QuoteHeader + "\\" + Strings.QuoteEffectiveDate + RuleContructDelimiter;
            // The format string wraps the current culture's short date pattern, so under en-US it
            // becomes {0:M/d/yyyy} and the grid shows only the date part.
            irRow.Cells["Value"].FormatString = "{0:" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + "}";
            // DateTime.MinValue marks an unset date. Such a rule shows today's date instead, and
            // that is then the value the row carries.
            if (FieldValue != DateTime.MinValue)
            {
                irRow.Cells["Value"].Value = FieldValue;
            }
            else
            {
                irRow.Cells["Value"].Value = DateTime.Today;
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        private void PopulateClientConditionRow(SimpleRule SourceRule)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            SelectNewCondition(irRow);

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            irRow.Cells["Field"].Value = Strings.Client;
            // The aux value has three parts here: QuoteHeader, QuoteClient and Client, with the
            // fourth empty.
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("QuoteHeader", "QuoteClient", "Client", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.ClientCondition);

            //Clone available options
            iGDropDownList clts = new iGDropDownList { AutoSubstitution = true};
            // The client list is read from data access on every call and nothing is cached, unlike
            // the discount list.
            var availableClients = this._appObject.DataAccess.GetClientsForRules();
            iGDropDownListItem dcFoundItem = null;
            // Each client becomes an item whose Value is the ClientInfoForRule object itself and
            // whose Text is its ToString. Matching uses the ID and both integration IDs, and the
            // last matching client wins.
            foreach (ClientInfoForRule item in availableClients)
            {
                iGDropDownListItem newItem = new iGDropDownListItem();
                if (SourceRule.Client != null)
                {
                    if (SourceRule.Client.IsClientInfoForRule(item.ID, item.IntegrationID, item.IntegrationID2))
                    {
                        dcFoundItem = newItem;
                        // A match also overwrites the name on the rule's Client object with the
                        // name from the list, so populating the row changes the rule passed in.
                        SourceRule.Client.Name = item.Name;
                    }
                }
                newItem.Value = item;
                newItem.Text = item.ToString();
                clts.Items.Add(newItem);
            }
            irRow.Cells["Value"].DropDownControl = clts;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundItem;

            // Value and AuxValue receive the same ClientInfoForRule object, so the cell carries
            // the whole client, not just its display text.
            if (dcFoundItem != null && dcFoundItem.Value != null)
            {
                irRow.Cells["Value"].Value = dcFoundItem.Value;
                irRow.Cells["Value"].AuxValue = dcFoundItem.Value;
            }

            irRow.Tag = Strings.QuoteHeader + "\\" + Strings.QuoteClient + "\\" + Strings.Client + RuleContructDelimiter;

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        private void PopulateDiscountConditionRow(SimpleRule SourceRule, bool isPromotion)
        {
            // isPromotion switches four things between the promotion and discount variants: the
            // display text, the stored value read from the rule, the aux node name and the
            // condition type. Everything else is shared.
            string nodeName = isPromotion ? NODETEXT_PROMOTION : NODETEXT_DISCOUNT;
            string fieldValue = isPromotion ? SourceRule.PromotionDiscountForCondition : SourceRule.DiscountForCondition;

            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            SelectNewCondition(irRow);

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            irRow.Cells["Field"].Value = nodeName;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("QuoteHeader", "QuoteClient", isPromotion ? "PricingPromotions" : "PricingDiscounts", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOrNotEqual, isPromotion ? SourceRule.ConditionTypes.PromotionCondition : SourceRule.ConditionTypes.DiscountCondition);

            //Clone available options
            iGDropDownList avialableDiscounts = new iGDropDownList { AutoSubstitution = true};
            // The discount list is fetched from data access only while _availableDiscounts is
            // null. After the first call it is reused by later discount and promotion rows alike.
            if(this._availableDiscounts == null)
            {
                this._availableDiscounts = this._appObject.DataAccess.GetAvailableDiscounts();
            }

            iGDropDownListItem dcFoundItem = null;
            foreach (string item in this._availableDiscounts)
            {
                iGDropDownListItem newItem = new iGDropDownListItem();
                // A null, empty or whitespace stored value matches nothing and leaves the row
                // unselected. Otherwise matching is exact string equality, and the last equal
                // entry wins.
                if (String.IsNullOrWhiteSpace(fieldValue) == false && fieldValue == item)
                {
                        dcFoundItem = newItem;
                }
                newItem.Value = item;
                newItem.Text = item;
                avialableDiscounts.Items.Add(newItem);
            }
            irRow.Cells["Value"].DropDownControl = avialableDiscounts;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundItem;

            // The Value cell gets the string form and AuxValue the string itself, so both hold the
            // same discount text.
            if (dcFoundItem != null && dcFoundItem.Value != null)
            {
                irRow.Cells["Value"].Value = dcFoundItem.Value.ToString();
                irRow.Cells["Value"].AuxValue = dcFoundItem.Value;
            }

            irRow.Tag = Strings.QuoteHeader + "\\" + Strings.QuoteClient + "\\" + nodeName + RuleContructDelimiter;

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        private void PopulateClientGroupingTypeConditionRow(SimpleRule SourceRule, string ClientGroupingType, bool isPKGrouping)
        {
            // A null grouping type becomes an empty string, so the Field text, the data access
            // lookup and the Tag never see null. With an empty type, the Field reads as the client
            // text followed by a single space.
            if (ClientGroupingType == null)
            {
                ClientGroupingType = String.Empty;
            }
            //Client Grouping (type)
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            SelectNewCondition(irRow);

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            irRow.Cells["Value"].ValueType = typeof(string);

            irRow.Cells["Field"].Value = Strings.Client + " " + ClientGroupingType;

            // isPKGrouping chooses between the PK and CP variants of the node name, node text,
            // condition type and data access query.
            string groupingNode = isPKGrouping ? NODENAME_PKCLIENTGROUPINGS : NODENAME_CPCLIENTGROUPINGS;
            var nodeTextGrouping = isPKGrouping ? NODETEXT_PKCLIENTGROUPINGS : NODETEXT_CPCLIENTGROUPINGS;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("QuoteHeader", "QuoteClient", groupingNode, ClientGroupingType);

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOrNotEqual, isPKGrouping ? SourceRule.ConditionTypes.PKClientGroupingCondition : SourceRule.ConditionTypes.ClientGroupingTypeCondition);

            //Clone available options
            iGDropDownList Groupings = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem dcFoundItem = null;

            List<ClientInfoForRule> availabeGroupings;
            if(isPKGrouping)
            {
                availabeGroupings = _appObject.DataAccess.GetPKClientGroupingsForClientGroupingType(ClientGroupingType);
            }
            else
            {
                availabeGroupings = _appObject.DataAccess.GetClientGroupingsForClientGroupingType(ClientGroupingType);
            }
            foreach (ClientInfoForRule item in availabeGroupings)
            {
                iGDropDownListItem newItem = new iGDropDownListItem();
                // PK groupings match when IntID equals the rule's PKClientGroupingID, and the rule
                // is left untouched. Other groupings match on ID and both integration IDs through
                // IsClientInfoForRule.
                if (isPKGrouping)
                {
                    if (SourceRule.PKClientGroupingID == item.IntID)
                    {
                        dcFoundItem = newItem;
                    }
                }
                else
                { 
                    if (SourceRule.ClientGrouping != null)
                    {
                        if (SourceRule.ClientGrouping.IsClientInfoForRule(item.ID, item.IntegrationID, item.IntegrationID2))
                        {
                            dcFoundItem = newItem;
                            // On a match, the rule's ClientGrouping takes its name and grouping
                            // type from the list entry, so the rule passed in is updated.
                            SourceRule.ClientGrouping.Name = item.Name;
                            SourceRule.ClientGrouping.ClientGroupingType = item.ClientGroupingType;
                        }
                    }
                }
                newItem.Value = item;
                newItem.Text = item.ToString();
                Groupings.Items.Add(newItem);
            }
            irRow.Cells["Value"].DropDownControl = Groupings;
            irRow.Cells["Value"].DropDownControl.SelectedItem = dcFoundItem;

            if (dcFoundItem != null && dcFoundItem.Value != null)
            {
                irRow.Cells["Value"].Value = dcFoundItem.Value;
                irRow.Cells["Value"].AuxValue = dcFoundItem.Value;
            }

            // The Tag adds the grouping type as its own path segment after the grouping node text.
            // With an empty type, it ends in a backslash followed directly by the delimiter.
            irRow.Tag = Strings.QuoteHeader + "\\" + Strings.QuoteClient + "\\" + nodeTextGrouping + "\\" + ClientGroupingType + RuleContructDelimiter;

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        private void PopulateProductGroupConditionRow(SimpleRule SourceRule, int SelectedProductGroupID)
        {
            iGRow irRow = iGridConditions.Rows.Add();
            irRow.Cells["Field"].ReadOnly = iGBool.False;

            //Set values
            irRow.Cells["Case"].Value = m_iCurrentCase;

            irRow.Cells["Case"].ValueType = typeof(int);
            irRow.Cells["Field"].ValueType = typeof(string);
            // The Value cell is typed int here, matching the product group ID written into it.
            irRow.Cells["Value"].ValueType = typeof(int);

            SelectNewCondition(irRow);

            irRow.Cells["Field"].Value = Strings.AvailableProductGroup;
            irRow.Cells["Field"].AuxValue = GetFieldAuxValue("QuoteHeader", "AvailableProductGroup", "", "");

            SetupRelationshipColumn(irRow, AllowedRelationships.EqualOrNotEqual, SourceRule.ConditionTypes.ProductGroupCondition);

            irRow.Tag = Strings.QuoteHeader + "\\" + Strings.AvailableProductGroup + RuleContructDelimiter;

            //clone available options
            iGDropDownList oAvailableProductGroups = new iGDropDownList { AutoSubstitution = true};
            iGDropDownListItem dcFoundGroup = null;
            // Groups are loaded from GetProductGroupNames on each call, with the numeric ID as
            // Value and the name as Text.
            foreach (NameID item in this._appObject.DataAccess.GetProductGroupNames())
            {
                iGDropDownListItem newItem = new iGDropDownListItem(item.ID, item.Name);
                oAvailableProductGroups.Items.Add(newItem);
                if ((int)newItem.Value == SelectedProductGroupID)
                {
                    dcFoundGroup = newItem;
                }
            }

            irRow.Cells["Value"].DropDownControl = oAvailableProductGroups;
            
            // The Value is written only when SelectedProductGroupID appears among the loaded
            // groups. The cell receives that ID directly, and the drop-down's SelectedItem is not
            // assigned here.
            if (dcFoundGroup != null && dcFoundGroup.Value != null)
            {
                irRow.Cells["Value"].Value = SelectedProductGroupID;
            }

            //Visibility-specific controls
            if (m_bSetVisibilityColumnData)
            {
                this.DisableCell(irRow.Cells[StandardConditionControl.COLKEY_VISIBILITY]);
            }
        }

        #endregion

    }
}
