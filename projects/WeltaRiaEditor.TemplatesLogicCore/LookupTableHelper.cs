using System.Linq;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    /// <summary>
    /// Checks and saves a non-dimensional (attribute) lookup table through the editor's data access,
    /// as the lookup import (LookupTableImportExportManager) and the lookup screens do.
    /// </summary>
    public static partial class LookupTableHelper
    {
        private static readonly char[] ms_SpecialCharacters = "\\/:*?\"<>|#%&')(;@".ToCharArray();

        /// <summary>
        /// The message that tells why the name can't be a lookup table's name (required, too long,
        /// special characters, or used by another table of the use type); null when it can.
        /// </summary>
        public static string ValidateLookupTableName(IEditorDataAccess dataAccess, string lookupName, int lookupID, RuleLookupUseTypes useType, int priceBookID = 0)
        {
            if (string.IsNullOrWhiteSpace(lookupName))
            {
                return Strings.TheNameIsRequired;
            }
            if (lookupName.Length > RuleLookup.NameMaxLength)
            {
                return string.Format(Strings.TheNameIsTooLong, "lookup table", RuleLookup.NameMaxLength, lookupName.Length);
            }
            if (lookupName.IndexOfAny(ms_SpecialCharacters) >= 0)
            {
                return Strings.TheNameCantHaveSpecialCharacters;
            }
            if (!dataAccess.IsRuleLookupNameAvailable(lookupID, useType, lookupName, priceBookID))
            {
                return Strings.TheNameAlreadyExists;
            }
            return null;
        }

        /// <summary>
        /// Saves the table under the name: a new table (lookupID 0 or less) gets its attribute group,
        /// table row and columns; an existing one is renamed and, when its columns differ from the
        /// saved ones, gets the new columns (columnsChanged: the scripts that read it must be
        /// updated). The records replace the table's saved records. The data access reads a BOM table
        /// under BillOfMaterials and saves it under BOMLookups.
        /// </summary>
        public static void SaveNonDimLookup(IEditorDataAccess dataAccess, PKChangeControl changeControl, RuleLookupAttrRecordList records,
            string lookupName, int lookupID, bool notesChanged, out bool columnsChanged)
        {
            RuleLookup lookup = records.ParentLookup;
            lookup.Name = lookupName;
            columnsChanged = false;
            bool existing = lookupID > 0;
            if (existing)
            {
                lookup.ID = lookupID;
                RuleLookup saved = dataAccess.GetRuleLookupTable(lookup.UseType == RuleLookupUseTypes.BOMLookups ? RuleLookupUseTypes.BillOfMaterials : lookup.UseType, lookupID);
                lookup.GroupID = saved.GroupID;
                columnsChanged = !SameColumns(saved.Columns, lookup.Columns);
                dataAccess.UpdateRuleLookupAttributesGroup(lookupName, lookup.GroupID, lookup.UseType);
                dataAccess.UpdateRuleLookupTable(lookup, notesChanged);
                if (columnsChanged)
                {
                    foreach (RuleLookupColumn column in saved.Columns)
                    {
                        dataAccess.DeleteRuleLookupColumn(column.ID, lookup.UseType);
                    }
                }
                dataAccess.DeleteRuleLookupAttrRecords(lookup.GroupID);
            }
            else
            {
                int groupID;
                dataAccess.AddRuleLookupAttributesGroup(lookupName, out groupID, lookup.UseType);
                lookup.GroupID = groupID;
                dataAccess.AddRuleLookupTable(lookup, notesChanged);
            }
            if (!existing || columnsChanged)
            {
                foreach (RuleLookupColumn column in lookup.Columns)
                {
                    column.LookupTableID = lookup.ID;
                    dataAccess.AddRuleLookupColumn(column, lookup.UseType, lookup.PriceBookID);
                }
            }
            foreach (RuleLookupAttrRecord record in records)
            {
                record.GroupID = lookup.GroupID;
            }
            dataAccess.AddRuleLookupAttrRecordList(records);

            if (changeControl != null)
            {
                if (lookup.UseType == RuleLookupUseTypes.DrawingParameter)
                {
                    if (existing)
                        changeControl.SaveDrawingParameterLookupTableChange(lookup.ID, lookupName);
                    else
                        changeControl.SaveDrawingParameterLookupTableCreate(lookup.ID, lookupName);
                }
                else
                {
                    SaveLookupChange(changeControl, lookup, lookup.UseType, existing ? ChangeControlActions.Alter : ChangeControlActions.Create);
                }
            }
        }

        /// <summary>
        /// The BOM Generator's replace in one standard value BOM rule: when the rule's BOM value is the
        /// text sought (or holds it, includePartialMatches), ignoring case as the search's SQL does, it
        /// becomes the replacement, as the lookup tables' replace sets a matching value; the rule's
        /// description is made again, the rule saved and the change logged. newDescription is that
        /// description; false when nothing matched.
        /// </summary>
        public static bool DoReplaceForSingleBomValueRule(IEditorDataAccess dataAccess, PKChangeControl changeControl, int ruleID,
            out string newDescription, string findValue, string replaceValue, bool includePartialMatches)
        {
            newDescription = null;
            RuleDefinition rule = dataAccess.GetFullRule(ruleID, null);
            BOMRuleAction action = rule.ActionInformation as BOMRuleAction;
            if (action == null || action.StandardValue == null
                || !(includePartialMatches ? action.StandardValue.IndexOf(findValue, System.StringComparison.OrdinalIgnoreCase) >= 0 : string.Equals(action.StandardValue, findValue, System.StringComparison.OrdinalIgnoreCase)))
            {
                return false;
            }
            string oldDescription = rule.Description;
            action.StandardValue = replaceValue;
            CoreRoutines.SetRuleDescription(rule, new GenerateDescriptionsContextInformation(dataAccess));
            dataAccess.SaveRule(rule);
            RuleListDetails ruleList = dataAccess.GetRuleListDetails(rule.RuleListID.Value);
            changeControl?.SaveRuleModifiedChange(oldDescription, rule.GroupName, rule, ruleList.BomTargetID, ruleList.BomTargetName);
            newDescription = rule.Description;
            return true;
        }

        /// <summary>
        /// The BOM Generator's replace in one BOM lookup table's attribute values (the data access's
        /// update); the change is logged when a value changed.
        /// </summary>
        public static bool DoReplaceForSingleBomLookupTable(IEditorDataAccess dataAccess, PKChangeControl changeControl, int lookupTableID,
            string tableName, string findValue, string replaceValue, bool includePartialMatches)
        {
            if (!dataAccess.UpdateAttributeValuesForBOMLookupTable(lookupTableID, findValue, replaceValue, includePartialMatches))
            {
                return false;
            }
            changeControl?.SaveBOMLookupChange(new RuleLookup { ID = lookupTableID, Name = tableName }, ChangeControlObjectTypes.BOMLookup, ChangeControlActions.Alter);
            return true;
        }

        private static bool SameColumns(RuleLookupColumnList saved, RuleLookupColumnList edited)
        {
            RuleLookupColumn[] savedColumns = (saved ?? new RuleLookupColumnList()).OrderBy(column => column.ColumnOrder).ToArray();
            RuleLookupColumn[] editedColumns = (edited ?? new RuleLookupColumnList()).OrderBy(column => column.ColumnOrder).ToArray();
            return savedColumns.Length == editedColumns.Length
                && savedColumns.Zip(editedColumns, (a, b) => a.ColumnType == b.ColumnType && a.SimpleRuleQuestionID == b.SimpleRuleQuestionID
                    && a.TemplateType == b.TemplateType && a.RangeLookupID == b.RangeLookupID && a.ParametricParameterID == b.ParametricParameterID).All(same => same);
        }
    }
}
