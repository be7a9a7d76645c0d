/*
 * Records an audit trail of edits made in the editor, writing each change as a row through an
 * IEditorDataAccess and grouping rows under a shared comment row. Most public Save* methods return
 * at once when the log level is 0. Otherwise they set the unsaved flag, build a text description,
 * and hand an action, an object type, up to two record IDs and the text to the private
 * SaveChangeControlChange. That method lazily creates the comment row, stores its ID in
 * m_iCommentID and writes the change against it. At level 2 the UI is told to enable its comment
 * menu option, at level 3 EditChangeComment is raised after each logged operation, and
 * SaveChangeControlComment plus CheckUnsavedChanges close out a batch. The mapping helpers at the
 * end turn rule, table and lookup kinds into ChangeControlObjectTypes values and display names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Security.Principal;
using WeltaRiaEditor.Data;

// This class is a special object that gets passed around to RuleLogic and other logic classes.  
// If the logging is not enabled no action is taken.
namespace WeltaRiaEditor.TemplatesLogicCore {
   
    /// <summary>
    /// Logging levels as the code uses them: 0 logs nothing. 1 logs changes without prompting. 2
    /// logs changes, enables the comment menu option, and keeps one comment across saves. 3 logs
    /// changes and prompts for a comment after each logged operation. Each Save* method is a no-op
    /// at level 0.
    /// </summary>
    public class PKChangeControl {
        /// <summary>
        /// Raised by SaveChangeControlChange after every row written at level 2, so the handler
        /// runs once per row, not once per operation. If no handler is attached the row is still
        /// written.
        /// </summary>
        public Action EnableCommentMenuOption;
		/// <summary>
		/// Raised after most logged operations at level 3 and by CheckUnsavedChanges at levels 2
		/// and 3. Nothing in this class calls SaveChangeControlComment itself, so a handler that
		/// wants the comment stored has to call it.
		/// </summary>
		public Action EditChangeComment;

        /// <summary>
        /// Every read and every write in this class goes through this object. It is not checked for
        /// null, so it must be set for any method that logs or searches.
        /// </summary>
        private IEditorDataAccess m_oDA;
        private Guid m_gUserID;
		/// <summary>
		/// Set to true by the level-checked Save* methods. It is cleared only by
		/// CheckUnsavedChanges and by a level-3 SaveChangeControlComment, so at level 2 it stays
		/// true after a comment save until CheckUnsavedChanges runs.
		/// </summary>
		private bool m_bUnsavedChanges;
        /// <summary>
        /// Fixed at construction and has no setter. The checks are numeric, so a negative value
        /// acts like 0, and a value above 3 logs changes and prompts in CheckUnsavedChanges (which
        /// tests for more than 1) but takes neither the level-2 nor the level-3 branches.
        /// </summary>
        private int m_iLogLevel;
        /// <summary>
        /// SaveChangeControlChange treats any value below 1 as no row, so if the data layer
        /// returned 0 or less for a new comment row, each later change would request another new
        /// row.
        /// </summary>
        private int m_iCommentID;

        /// <summary>
        /// No argument is validated. The user ID and the Windows user name are what get stored with
        /// every comment row. The data access object is kept as given and is used by all later
        /// calls.
        /// </summary>
        public PKChangeControl(int logLevel, Guid userID, string userName, IEditorDataAccess dataAccess) {
            m_iLogLevel = logLevel;
            m_gUserID = userID;
            FENMEROUserName = userName;
            m_oDA = dataAccess;
            WindowsUserName = WindowsIdentity.GetCurrent().Name.Split('\\').Last(); // the name after the domain (Mono gives the name alone)
            // -1 means no comment row exists yet. SaveChangeControlChange creates one on the first
            // logged change.
            m_iCommentID = -1;
        }

        /// <summary>
        /// Read-only. It is the user ID passed with every comment row this class creates or
        /// updates.
        /// </summary>
        public Guid UserID {
            get { return m_gUserID; }
        }

        public string FENMEROUserName {
            get;
            private set;
        }

        /// <summary>
        /// Derived once in the constructor from the current Windows identity, for example
        /// "DOMAIN\name" becomes "name". A name with no backslash is kept whole, because Split then
        /// returns one element. It is sent with every comment row.
        /// </summary>
        public string WindowsUserName {
            get;
            private set;
        }

        public string ProjectID {
            get;
            set;
        }

        /// <summary>
        /// Assigned only by SaveChangeControlComment at level 2, so it holds the last comment text
        /// saved for the current shared comment row. Other levels leave it untouched.
        /// </summary>
        public string UserComment {
            get;
            set;
        }

        /// <summary>
        /// Only levels 2 and 3 collect a project ID and a comment.
        /// </summary>
        public bool UsesProjectAndComment {
            get {
                return m_iLogLevel == 2 || 
                       m_iLogLevel == 3;
            }
        }

        /// <summary>
        /// Forwards the count unchanged to the data layer and returns its list as is. No level
        /// check is made, so this works at level 0 too.
        /// </summary>
        public List<string> GetMostRecentComments(int numComments) {
            return m_oDA.GetMostRecentChangeControlComments(numComments);
        }

        /// <summary>
        /// This passes the current m_iCommentID, so it updates the comment row shared by the
        /// changes logged so far, or passes -1 if none exist yet. At level 3 the ID is reset
        /// afterwards, so the next change opens a new comment row. At level 2 the ID is kept, so
        /// later changes keep attaching to the same comment, and the text is remembered in
        /// UserComment.
        /// </summary>
        public void SaveChangeControlComment(string projectID, string comment) {
            // Unlike the change loggers, this has no level check. At level 0 no comment row was
            // ever created, so it passes -1. At level 1 it updates the row created by the first
            // change, and neither branch below runs.
            m_oDA.SaveChangeControlComment(m_iCommentID, m_gUserID, WindowsUserName, projectID, comment);
            if (m_iLogLevel == 3) {
                // Clearing the flag here stops CheckUnsavedChanges from prompting again for
                // changes that this comment now covers.
                m_bUnsavedChanges = false;
                m_iCommentID = -1;
            }
            else if (m_iLogLevel == 2) {
                // The flag is left set at level 2, so a later CheckUnsavedChanges can still offer
                // the prompt once more for the same batch.
                UserComment = comment;
            }            
        }

        /// <summary>
        /// Passes the filter object unchanged to the data layer. No level check is made, so history
        /// can be searched even when logging is off.
        /// </summary>
        public ChangeControlChangeList SearchChangeControlHistory(ChangeControlSearchFilter filters) {
            return m_oDA.SearchChangeControlHistory(filters);
        }

        /// <summary>
        /// This is called to give the user a last chance to comment on pending changes. It only
        /// prompts at levels 2 and 3, and it clears the flag even when no EditChangeComment handler
        /// is attached, so the prompt is offered at most once per batch.
        /// </summary>
        public void CheckUnsavedChanges() {
            // Level 1 never prompts. Because the flag is cleared only inside this branch, at level
            // 1 it simply stays true.
            if (m_bUnsavedChanges && m_iLogLevel > 1) {
                if (EditChangeComment != null) {
                    EditChangeComment();
                }
                // Cleared after the handler returns. If the handler throws, the flag stays set and
                // the next call prompts again.
                m_bUnsavedChanges = false;
            }
        }

        /// <summary>
        /// The text is built line by line: an identifying line, an optional rename line for groups,
        /// a parent line, then the secondary target line. For example, group 42 renamed from "A" to
        /// "B" with ParentID 0 gets the modified line naming "A", the rename line, and the
        /// group-at-root line.
        /// </summary>
        public void SaveRuleModifiedChange(string originalDescription, string originalGroupName, RuleDefinition rule,
                                           int secondaryTargetID, string secondaryTargetName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                StringBuilder details = new StringBuilder();
                // Groups and plain rules use different resource texts. Only groups report the
                // original group name and a rename.
                if (rule.IsGroup) {
                    details.AppendFormat(Strings.RuleGroupModified, rule.RuleID, originalGroupName);
                    // The string != comparison is ordinal and case-sensitive, so a change of case
                    // alone counts as a rename and adds the extra line.
                    if (originalGroupName != rule.GroupName) {
                        details.AppendLine().AppendFormat(Strings.RuleGroupRenamed, originalGroupName, rule.GroupName);
                    }
                }
                else {
                    details.AppendFormat(Strings.RuleModified, rule.RuleID);
                }
                // Any ParentID below 1, including 0 and negatives, is reported as root level. Only
                // positive IDs are named as a parent group.
                if (rule.ParentID < 1) {
                    details.AppendLine().Append(rule.IsGroup ? Strings.GroupAtRootLevel : Strings.RuleAtRootLevel);
                }
                else {
                    details.AppendLine().AppendFormat(Strings.ParentGroup, rule.ParentID);
                }
                // Append is used, not AppendLine, because the helper's result already starts with
                // a newline when it is not empty.
                details.Append(GetRuleSecondaryDetailsDescription(secondaryTargetID, secondaryTargetName, rule.RuleType));
                // Rule types with no mapping give ChangeControlObjectTypes.None, and the row is
                // still written with that type.
                ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(rule.RuleType);
                // For rule edits, recordID2 is the rule's price book. The delete, copy, import and
                // move methods pass secondaryTargetID instead.
                SaveChangeControlChange(ChangeControlActions.Alter, objectType, rule.RuleID, rule.PriceBookID, details.ToString());

                // The prompt comes after the row is written, so by the time the handler runs,
                // m_iCommentID already refers to the row the change belongs to.
                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Has the same layout as SaveRuleModifiedChange but no rename line. A new group is
        /// described by its current GroupName, a new rule by its ID only.
        /// </summary>
        public void SaveRuleCreated(RuleDefinition rule, int secondaryTargetID, string secondaryTargetName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                StringBuilder details = new StringBuilder();
                if (rule.IsGroup) {
                    details.AppendFormat(Strings.GroupCreated, rule.RuleID, rule.GroupName);
                }
                else {
                    details.AppendFormat(Strings.RuleCreated, rule.RuleID);
                }
                // The same root rule as for edits applies: a ParentID below 1 means root level.
                if (rule.ParentID < 1) {
                    details.AppendLine().Append(rule.IsGroup ? Strings.GroupAtRootLevel : Strings.RuleAtRootLevel);
                }
                else {
                    details.AppendLine().AppendFormat(Strings.ParentGroup, rule.ParentID);
                }
                details.Append(GetRuleSecondaryDetailsDescription(secondaryTargetID, secondaryTargetName, rule.RuleType));
                ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(rule.RuleType);
                // As for edits, the second record ID is the rule's own price book rather than
                // secondaryTargetID.
                SaveChangeControlChange(ChangeControlActions.Create, objectType, rule.RuleID, rule.PriceBookID, details.ToString());

                // New groups do not prompt for a comment, only new rules do.
                if (rule.IsGroup == false && (m_iLogLevel == 3 && EditChangeComment != null)) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Writes one row per rule ID, then one per group ID, all with the Delete action. If both
        /// lists are empty, no row is written, yet the flag is still set and a level-3 prompt is
        /// still raised.
        /// </summary>
        public void SaveRuleDeleted(List<int> ruleIDs, List<int> groupIDs,
                                    SimpleRuleTypes ruleType, int secondaryTargetID, string secondaryTargetName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                // The secondary target text is built once and appended to every row's text.
                string sDetails = GetRuleSecondaryDetailsDescription(secondaryTargetID, secondaryTargetName, ruleType);
                foreach (int ruleID in ruleIDs) {
                    string ruleDetails = String.Format(Strings.RuleDeleted, ruleID) + sDetails;
                     // ruleType is one value for the whole call, so every rule and group in this
                     // call gets the same object type.
                     ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(ruleType);
                     SaveChangeControlChange(ChangeControlActions.Delete, objectType, ruleID, secondaryTargetID, ruleDetails);
                }
                foreach (int groupID in groupIDs) {
                    string ruleDetails = String.Format(Strings.GroupDeleted, groupID) + sDetails;
                    // Groups are logged with the object type of the rule type, not a separate
                    // group type.
                    ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(ruleType);
                    SaveChangeControlChange(ChangeControlActions.Delete, objectType, groupID, secondaryTargetID, ruleDetails);
                }
                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Writes one Create row per source-to-copy pair. Pairs are written in the dictionary's
        /// enumeration order. An empty dictionary writes no rows but still sets the flag and may
        /// prompt.
        /// </summary>
        public void SaveRuleCopied(Dictionary<int, int> sourceRulesToCopyRules,
                                   SimpleRuleTypes ruleType, int secondaryTargetID, string secondaryTargetName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                // This string is used as a format string with {0} as the new copy's ID and {1} as
                // the source ID. The secondary details are appended before formatting, so a brace
                // in secondaryTargetName would break String.Format.
                string sDetails = Strings.RuleCopiedFromOther;
                sDetails += GetRuleSecondaryDetailsDescription(secondaryTargetID, secondaryTargetName, ruleType);
                foreach (KeyValuePair<int, int> sourceToCopyPair in sourceRulesToCopyRules) {
                    // The key is the source rule and the value is the copy. The copy's ID is
                    // logged as the record. For example, a pair 12→57 logs record 57, copied from
                    // 12.
                    string ruleDetails = String.Format(sDetails, sourceToCopyPair.Value, sourceToCopyPair.Key);
                    // The object type is the same for every pair, since it depends only on
                    // ruleType.
                    ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(ruleType);
                    // The second record ID is secondaryTargetID for each copy, whatever price book
                    // the copy itself belongs to.
                    SaveChangeControlChange(ChangeControlActions.Create, objectType, sourceToCopyPair.Value, secondaryTargetID, ruleDetails);
                }

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Logs a batch import of rules. Importing as new is a Create, and both replace modes are
        /// an Alter, each with its own resource text. Every pair is then written with the chosen
        /// action.
        /// </summary>
        public void SaveRulesImported(Dictionary<int, int> sourceRulesToTargetRules, bool importAsNew, bool replaceByID,
                                      SimpleRuleTypes ruleType, int secondaryTargetID, string secondaryTargetName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails;
                ChangeControlActions caAction;
                // importAsNew takes precedence over replaceByID when both are true.
                if (importAsNew) {
                    caAction = ChangeControlActions.Create;
                    sDetails = Strings.RuleGroupCreatedByImportingAsNew;
                }
                else if (replaceByID) {
                    caAction = ChangeControlActions.Alter;
                    sDetails = Strings.RuleReplacedByImportingByRulesId;
                }
                else {
                    caAction = ChangeControlActions.Alter;
                    sDetails = Strings.RuleReplacedByRule;
                }
                // As in SaveRuleCopied, the secondary text becomes part of the format string that
                // is formatted once per pair.
                sDetails += GetRuleSecondaryDetailsDescription(secondaryTargetID, secondaryTargetName, ruleType);
                foreach (KeyValuePair<int, int> sourceToTargetPair in sourceRulesToTargetRules) {
                    // As with copies, the dictionary value is the target rule that is logged, and
                    // the key is the source.
                    string ruleDetails = String.Format(sDetails, sourceToTargetPair.Value, sourceToTargetPair.Key);
                    ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(ruleType);
                    // The action chosen above applies to every pair in the batch.
                    SaveChangeControlChange(caAction, objectType, sourceToTargetPair.Value, secondaryTargetID, ruleDetails);
                }

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Describes a drag or reorder. rulesToOriginalOrder maps each moved item to its old order
        /// number. rulesChangingGroups lists the items whose parent changed, and rulesToParentID
        /// gives their old parent. destGroupID and destGroupName describe the new parent.
        /// </summary>
        public void SaveRuleOrderChange(Dictionary<int, int> rulesToOriginalOrder, Dictionary<int, string> groupIDsToGroupNames,
                                        Dictionary<int, int> rulesToParentID, HashSet<int> rulesChangingGroups, 
                                        int destGroupID, string destGroupName, int secondaryTargetID, string secondaryTargetName,
                                        SimpleRuleTypes ruleType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                // Computed once and appended to every moved item's text.
                string sDetails = GetRuleSecondaryDetailsDescription(secondaryTargetID, secondaryTargetName, ruleType);

                // One Alter row per moved item. For example, item 7 with old order 3, not in
                // rulesChangingGroups, gets the rule-moved line, the prior-order line with 3, the
                // parent-did-not-change line and the secondary text.
                foreach (KeyValuePair<int, int> ruleToOrder in rulesToOriginalOrder) {
                    StringBuilder details = new StringBuilder();
                    // The same dictionary supplies both the names of moved groups and the names of
                    // prior parents. A moved item whose ID is not a key is described as a rule.
                    if (groupIDsToGroupNames.ContainsKey(ruleToOrder.Key)) {
                        details.AppendFormat(Strings.GroupMoved, ruleToOrder.Key, groupIDsToGroupNames[ruleToOrder.Key]);
                    }
                    else {
                        details.AppendFormat(Strings.RuleMoved, ruleToOrder.Key);
                    }
                    // The value from rulesToOriginalOrder is the item's order number before the
                    // move.
                    details.AppendLine().AppendFormat(Strings.RulePriorOrderNumber, ruleToOrder.Value);
                    if (rulesChangingGroups.Contains(ruleToOrder.Key)) {
                        // A null or empty destination name means the item moved to root level, and
                        // destGroupID is then ignored.
                        if (String.IsNullOrEmpty(destGroupName)) {
                            details.AppendLine().Append(Strings.RuleNewParentIsRootLevel);
                        }
                        else {
                            details.AppendLine().AppendFormat(Strings.RuleNewParent, destGroupID, destGroupName);
                        }
                        // This is reached only for items in rulesChangingGroups. Both lookups
                        // throw KeyNotFoundException if the item has no entry in rulesToParentID,
                        // or if its prior parent ID has no entry in groupIDsToGroupNames. An empty
                        // or null prior parent name is reported as root level.
                        int nPriorParentID = rulesToParentID[ruleToOrder.Key];
                        // Because a root-level prior parent is recognised only through an empty
                        // name in this dictionary, a caller moving an item out of root must put
                        // that parent ID in groupIDsToGroupNames with an empty or null name.
                        string sPriorParentName = groupIDsToGroupNames[rulesToParentID[ruleToOrder.Key]];
                        if (String.IsNullOrEmpty(sPriorParentName)) {
                            details.AppendLine().Append(Strings.RulePriorParentWasRootLevel);
                        }
                        else {
                            details.AppendLine().AppendFormat(Strings.RulePriorParent, nPriorParentID, sPriorParentName);
                        }
                    }
                    else {
                        // An item not in rulesChangingGroups stayed under its parent, so
                        // rulesToParentID is not consulted for it and needs no entry.
                        details.AppendLine().Append(Strings.RuleParentDidNotChange);
                    }
                    details.Append(sDetails);
                    ChangeControlObjectTypes objectType = GetChangeControlTypeFromRuleType(ruleType);
                    // The moved item's own ID is the record, and secondaryTargetID is the second
                    // record ID.
                    SaveChangeControlChange(ChangeControlActions.Alter, objectType, ruleToOrder.Key, secondaryTargetID, details.ToString());
                }

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Logs a create, update or delete of a custom function. The function type is shown by its
        /// localized name, taken from the other project's resource manager.
        /// </summary>
        public void SaveRuleCustomFunctionChange(int customFuncID, string customFuncName, 
                                                 CustomFunctionTypes functionType, int priceBookID,
                                                 ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = String.Empty;
                string sFunctionTypeName = TormeVex.EnumUIStaticLibrary.GetLocalizedName(functionType, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager);
                // Any action other than Create, Alter or Delete leaves the text empty. The text is
                // then either empty or only the price book line, which begins with a newline.
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails = String.Format(Strings.CommonFunctionCreated, sFunctionTypeName, customFuncName);
                        break;
                    case ChangeControlActions.Alter:
                        sDetails = String.Format(Strings.CommonFunctionUpdated, sFunctionTypeName, customFuncName);
                        break;
                    case ChangeControlActions.Delete:
                        sDetails = String.Format(Strings.CommonFunctionDeleted, sFunctionTypeName, customFuncName);
                        break;
                }
                // A price book line is added only for a positive ID, so 0 means no price book.
                // recordID2 is always 0 for custom functions.
                if (priceBookID > 0) {
                    sDetails = sDetails + Environment.NewLine + String.Format(Strings.PriceBookTargetId, priceBookID);
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.CustomFunction, customFuncID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Unlike the other attribute table methods, the caller supplies the
        /// ChangeControlObjectTypes value directly, so no PricingType mapping is done and the
        /// second record ID is 0.
        /// </summary>
        public void SaveAttributeTableNoteEdited(string tableName, int tableID, ChangeControlObjectTypes tableType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                // The table name is a format argument, so braces in it are written as they stand.
                string sDetails = String.Format(Strings.ChangeControlTableNotesDetails, tableName);
                SaveChangeControlChange(ChangeControlActions.Alter, tableType, tableID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The text is built by concatenation in English rather than from resources. A PricingType
        /// with no mapping gives an empty display name and the None object type, for example "The
        /// table Sizes has been created.".
        /// </summary>
        public void SaveAttributeTableAdded(string tableName, int tableID, PricingType tableType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sTableTypeName = GetAttributeTableDisplayName(tableType);
                // recordID2 stores the PricingType value, so the log can tell table kinds apart
                // when table IDs overlap.
                string sDetails = "The " + sTableTypeName + " table " + tableName + " has been created.";
                ChangeControlObjectTypes objectType = GetChangeControlTypeFromAttributeTableType(tableType);
                // The PricingType is cast to its numeric value for the second record ID.
                SaveChangeControlChange(ChangeControlActions.Create, objectType, tableID, (int)tableType, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Mirrors SaveAttributeTableAdded with the Delete action, the same text layout and the
        /// same second record ID.
        /// </summary>
        public void SaveAttributeTableDeleted(string tableName, int tableID, PricingType tableType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sTableTypeName = GetAttributeTableDisplayName(tableType);
                string sDetails = "The " + sTableTypeName + " table " + tableName + " has been deleted.";
                ChangeControlObjectTypes objectType = GetChangeControlTypeFromAttributeTableType(tableType);
                SaveChangeControlChange(ChangeControlActions.Delete, objectType, tableID, (int)tableType, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Everything logged comes from the group itself: its GroupId is the record ID and its
        /// GroupType gives the display name, the object type and the second record ID.
        /// </summary>
        public void SaveAttributeTableEdited(AttributesGroup group) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sTableTypeName = GetAttributeTableDisplayName(group.GroupType);
                string sDetails;
                // Only attribute-style tables have an attribute format, so only they include it in
                // the text.
                if (group.GroupType == PricingType.PricingAttribute || group.GroupType == PricingType.Attribute) {
                    // The names and values are format arguments, not part of the format string, so
                    // braces in the name are written as they stand. TableType and AttributeFormat
                    // are formatted with their default ToString.
                    sDetails = String.Format("The {0} table {1} has been changed to name {2}, type {3}, and format {4}.", sTableTypeName,
                        group.GroupId, group.Name, group.TableType, group.AttributeFormat);
                } else {
                    sDetails = String.Format("The {0} table {1} has been changed to name {2} and type {3}.", sTableTypeName,
                        group.GroupId, group.Name, group.TableType);
                }
                ChangeControlObjectTypes objectType = GetChangeControlTypeFromAttributeTableType(group.GroupType);
                SaveChangeControlChange(ChangeControlActions.Alter, objectType, group.GroupId, (int)group.GroupType, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Logs a row-count edit of an attribute table. The count is written into the text only,
        /// and the row uses the table ID plus the numeric PricingType as its record IDs.
        /// </summary>
        public void SaveAttributeTableModified(string tableName, int tableID, PricingType tableType, int numRowsModified) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                //Copied text from SimpleDataGrid message method
                string sDetails = numRowsModified.ToString();
                // This gives singular or plural wording, for example "1 row has been" versus "3
                // rows have been".
                if (numRowsModified == 1) {
                    sDetails += " row has been ";
                }
                else {
                    // Every count other than 1, including 0 and negatives, takes this plural
                    // branch, so 0 gives "0 rows have been updated in the ...".
                    sDetails += " rows have been ";
                }
                sDetails = sDetails + "updated in the " + GetAttributeTableDisplayName(tableType) + " table " + tableName + ".";
                ChangeControlObjectTypes objectType = GetChangeControlTypeFromAttributeTableType(tableType);
                SaveChangeControlChange(ChangeControlActions.Alter, objectType, tableID, (int)tableType, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The template's Type is shown by its localized name. The template ID is the record, and
        /// the second record ID is 0.
        /// </summary>
        public void SaveTemplateDefinitionDeleted(Template template) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sOverallTypeName = TormeVex.EnumUIStaticLibrary.GetLocalizedName(template.Type, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager);                
                string sDetails = "The " + sOverallTypeName + " definition " + template.DisplayName + " has been deleted.";
                SaveChangeControlChange(ChangeControlActions.Delete, ChangeControlObjectTypes.TemplateDefinition, template.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Unlike the delete text, the create text also records the template's backend name.
        /// </summary>
        public void SaveTemplateDefinitionCreated(Template template) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sOverallTypeName = TormeVex.EnumUIStaticLibrary.GetLocalizedName(template.Type, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager);
                string sDetails = "The " + sOverallTypeName + " definition " + template.DisplayName + 
                                  " was created with a backend name of " + template.BackendName + ".";
                SaveChangeControlChange(ChangeControlActions.Create, ChangeControlObjectTypes.TemplateDefinition, template.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The title uses the old template's type and display name, and the record is the new
        /// template's ID. The change strings come from
        /// newTemplate.GetChangesFromTemplate(oldTemplate), in the order it yields them.
        /// </summary>
        public void SaveTemplateDefinitionUpdated(Template oldTemplate, Template newTemplate) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sOverallTypeName = TormeVex.EnumUIStaticLibrary.GetLocalizedName(oldTemplate.Type, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager);
                string sDetails = "The " + sOverallTypeName + " definition " + oldTemplate.DisplayName + 
                                  " has been updated with the following change(s):";
                // Each change goes on its own line after a newline, prefixed with two spaces and a
                // dash. If there are no changes, only the title line is logged.
                foreach (string sChange in newTemplate.GetChangesFromTemplate(oldTemplate)) {
                    sDetails += Environment.NewLine + "  -" + sChange;
                }
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.TemplateDefinition, newTemplate.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The group's name is appended to a fixed English prefix. An action other than Create,
        /// Delete or Alter adds no ending, leaving the text as "The call size group " plus the
        /// name.
        /// </summary>
        public void SaveCallSizeGroupChange(WindowCallSizeGroup callSize, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                StringBuilder details = new StringBuilder("The call size group ");
                details.Append(callSize.Name);
                switch (action) {
                    case ChangeControlActions.Create:
                        details.Append(" was created.");
                        break;
                    case ChangeControlActions.Delete:
                        details.Append(" was deleted.");
                        break;
                    case ChangeControlActions.Alter:
                        details.Append(" has been changed.");
                        break;
                }
                // The group's ID is the record, and the second record ID is 0.
                SaveChangeControlChange(action, ChangeControlObjectTypes.CallSizeGroup, callSize.ID, 0, details.ToString());

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Texts come from resources with the group name as the argument. An action not listed
        /// leaves the text empty, and the row is still written.
        /// </summary>
        public void SaveDrawingOffsetChange(DrawingOffsetGroup drawingOffset, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string details = string.Empty;
                switch (action) {
                    case ChangeControlActions.Create:
                        details = String.Format(Strings.DrawingOffsetGroupCreated, drawingOffset.Name);
                        break;
                    case ChangeControlActions.Delete:
                        details = String.Format(Strings.DrawingOffsetGroupDeleted, drawingOffset.Name);
                        break;
                    case ChangeControlActions.Alter:
                        details = String.Format(Strings.DrawingOffsetGroupChanged, drawingOffset.Name);
                        break;
                }

                SaveChangeControlChange(action, ChangeControlObjectTypes.ConstantsDrawingOffsetsGrp, drawingOffset.ID, 0, details);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The caller passes which Entry Door setting changed. A type not listed in the switch is
        /// still logged, with an empty text.
        /// </summary>
        public void SaveEntryDoorTemplateChange(ChangeControlObjectTypes changeObjectType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = String.Empty;
                switch (changeObjectType) {
                    case ChangeControlObjectTypes.ConstantsCallSizeEntryDoor:
                        sDetails = "Entry Door call size group assignments have been updated.";
                        break;
                    case ChangeControlObjectTypes.ConstantsEntryDoorAnswerFilters:
                        sDetails = "Entry Door question assignments have been updated.";
                        break;
                    case ChangeControlObjectTypes.ConstantsEntryDoorGlass:
                        sDetails = "Entry Door glass definitions have been updated.";
                        break;
                    case ChangeControlObjectTypes.ConstantsEntryDoorSlab:
                        sDetails = "Entry Door slab definitions have been updated.";
                        break;
                }
                // These settings have no record of their own, so the object type's numeric value
                // also serves as the record ID. The grille, product tree, mull, code generation
                // and marketing text entries follow the same rule.
                SaveChangeControlChange(ChangeControlActions.Alter, changeObjectType, (int)changeObjectType, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The offset group's name and ID identify the row. An unlisted action leaves the text
        /// without an ending.
        /// </summary>
        public void SaveEntryDoorGlassOffsetChange(EntryDoorSlabGlassOffsetGroup offsetGroup, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Entry Door offset group " + offsetGroup.Name;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been modified.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.ConstantsEntryDoorSlabGlassOffsetGrp, offsetGroup.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The copied-from note is added only on Create, and only when copiedFromName has a
        /// non-whitespace character. A blank or whitespace-only name adds nothing.
        /// </summary>
        public void SaveEntryDoorGroupChange(EntryDoorGroup EntryDoorGroup, ChangeControlActions action, string copiedFromName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Entry Door Group " + EntryDoorGroup.Name;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        if (!string.IsNullOrWhiteSpace(copiedFromName)) {
                            sDetails += " Copied from the " + copiedFromName + " group.";
                        }
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been modified.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.EntryDoorGroup, EntryDoorGroup.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Both flags give "Grille Pattern and Grille App assignments have been updated.", and one
        /// flag alone names only that assignment kind.
        /// </summary>
        public void SaveGrilleAssignmentChange(bool patternsUpdated, bool appsUpdated) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = String.Empty;
                // If both flags are false, the text reads only " assignments have been updated."
                // with no subject.
                if (patternsUpdated) {
                    sDetails += "Grille Pattern";
                    if (appsUpdated) { sDetails += " and "; }
                }
                if (appsUpdated) { sDetails += "Grille App"; }
                sDetails += " assignments have been updated.";
                // One fixed object type covers both pattern and app assignments, so this setting
                // always gets a single row per call.
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.ConstantsGrillePatternAndApp, 
                                        (int)ChangeControlObjectTypes.ConstantsGrillePatternAndApp, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// An empty list returns without setting the unsaved flag, because the count test sits in
        /// the same condition as the level check.
        /// </summary>
        public void SaveLimitationChange(LimitationValueList limitationValues) {
            //broken out by type so that more detail can be provided (matches how the save is done in the UI also)
            if (m_iLogLevel > 0 && limitationValues.Count > 0) {
                m_bUnsavedChanges = true;
                string sDetails = String.Empty;
                ChangeControlObjectTypes objectType = ChangeControlObjectTypes.None;

                // When several limitation types are present, only one entry is written. The later
                // checks overwrite the earlier ones, so Configuration wins over WindowSet, which
                // wins over Unit.
                if (limitationValues.SubSet(WeltaRia.LimitationTypes.Unit).Count > 0) {
                    objectType = ChangeControlObjectTypes.UnitLimits;
                    sDetails = "Window limitation values have been updated.";
                }
                if (limitationValues.SubSet(WeltaRia.LimitationTypes.WindowSet).Count > 0) {
                    objectType = ChangeControlObjectTypes.WindowSetLimits;
                    sDetails = "WindowSet limitation values have been updated.";
                }
                if (limitationValues.SubSet(WeltaRia.LimitationTypes.Configuration).Count > 0) {
                    objectType = ChangeControlObjectTypes.ProductLimits;
                    sDetails = "Configuration limitation values have been updated.";
                }
                // If the list has entries but none of the three types, the row is written with the
                // None object type, an empty text, and the numeric value of None as its record ID.
                SaveChangeControlChange(ChangeControlActions.Alter, objectType, (int)objectType, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Uses the group's GroupID and GroupName. An action not listed leaves the text with no
        /// ending.
        /// </summary>
        public void SaveNFRCGroupChange(NFRCGroup2 nfrcGroup, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The NFRC Group " + nfrcGroup.GroupName;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.NFRCGroup, nfrcGroup.GroupID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The record is the group's ID, logged under the NFRCValues object type, and the text
        /// names only the group.
        /// </summary>
        public void SaveNFRCValueChange(System.Data.DataTable changedValues, NFRCGroup2 group) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The NFRC Values in the group " + group.GroupName + " have been updated.";
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.NFRCValues, group.GroupID, 0, sDetails);
                
                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The text starts with a header naming the file, then gives each product line on its own
        /// line, in enumeration order. An empty sequence logs only the header. Both record IDs are
        /// 0.
        /// </summary>
        public void SaveNFRCRatingsImported(string filePath, IEnumerable<string> productLines) {
            if (this.m_iLogLevel > 0) {
                this.m_bUnsavedChanges = true;
                StringBuilder text = new StringBuilder();
                // filePath is a format argument here, so braces in the path are written as they
                // stand.
                text.AppendFormat("NFRC ratings were imported from file {0} for the following product lines:", filePath);
                text.AppendLine();
                foreach ( string productLine in productLines )
                    text.AppendLine(productLine);
                this.SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.NFRCImport, 0, 0, text.ToString());
                if (this.m_iLogLevel == 3 && this.EditChangeComment != null)
                    this.EditChangeComment();
            }
        }

        /// <summary>
        /// Unlike SaveRuleCustomFunctionChange, the price book line is always added, even for ID 0
        /// or a null name. The price book ID is also the second record ID.
        /// </summary>
        public void SavePricingVariableChange(CustomCalculation priceVar, int priceBookID, string priceBookName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Pricing Variable " + priceVar.Name;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                sDetails = sDetails + Environment.NewLine + "PriceBook #" + priceBookID.ToString() + ": " + priceBookName;
                SaveChangeControlChange(action, ChangeControlObjectTypes.PricingPriceVariable, priceVar.ID, priceBookID, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Has the same layout and the same price book rules as SavePricingVariableChange, under
        /// the PricingPriceModifier object type.
        /// </summary>
        public void SavePricingModifierChange(PriceMod priceMod, int priceBookID, string priceBookName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Pricing Modifier " + priceMod.Name;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                sDetails = sDetails + Environment.NewLine + "PriceBook #" + priceBookID.ToString() + ": " + priceBookName;
                SaveChangeControlChange(action, ChangeControlObjectTypes.PricingPriceModifier, priceMod.ID, priceBookID, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Both the text and the object type depend on the lookup's LookupType. The lookup's own
        /// price book ID is used for the text and for the second record ID.
        /// </summary>
        public void SavePricingLookUpChange(RuleLookup lookup, string priceBookName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                ChangeControlObjectTypes objType = ChangeControlObjectTypes.None;
                // The {0} placeholder is filled below with the lookup kind. An unrecognised
                // LookupType leaves it unformatted and the object type as None. Braces in the
                // lookup name or price book name would make the later String.Format fail.
                string sDetails = "The Pricing {0} Lookup Table " + lookup.Name;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been modified.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                // The price book name is optional. SaveRuleLookUpChange passes null, so only the
                // ID is written.
                sDetails = sDetails + Environment.NewLine + "PriceBook #" + lookup.PriceBookID.ToString();
                if (!String.IsNullOrWhiteSpace(priceBookName)) {
                    sDetails = sDetails + ": " + priceBookName;
                }
                // Each branch fills the placeholder with the lookup kind and picks the matching
                // pricing lookup object type.
                switch (lookup.LookupType) {
                    case RuleLookupTypes.NonDimensional:
                        objType = ChangeControlObjectTypes.PricingNonDimensionalLookup;
                        sDetails = String.Format(sDetails, "Non-Dimension");
                        break;
                    case RuleLookupTypes.Dimensional:
                        objType = ChangeControlObjectTypes.PricingDimensionalLookup;
                        sDetails = String.Format(sDetails, "Dimension");
                        break;
                    case RuleLookupTypes.Range:
                        objType = ChangeControlObjectTypes.PricingRangeLookup;
                        sDetails = String.Format(sDetails, "Range");
                        break;
                }
                SaveChangeControlChange(action, objType, lookup.ID, lookup.PriceBookID, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }
        /// <summary>
        /// Logs a whole price book create, modify or delete by name and ID, with 0 as the second
        /// record ID.
        /// </summary>
        public void SavePriceBookChange(PriceBook priceBook, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Price Book " + priceBook.Name;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been modified.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.PricingPriceBook, priceBook.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The differences string comes from the new price book compared with the original. A null
        /// or empty result logs only the title. The original's name and ID identify the row.
        /// </summary>
        public void SavePriceBookUpdated(PriceBook originalPriceBook, PriceBook newPriceBook) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Price Book " + originalPriceBook.Name + " has been modified.";
                string sDifferences = newPriceBook.GetPriceBookDifferences(originalPriceBook);
                if (!String.IsNullOrEmpty(sDifferences)) {
                    sDetails = sDetails + Environment.NewLine + sDifferences;
                }
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.PricingPriceBook, originalPriceBook.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// A single fixed text is written. As with the other whole-area settings, the object type's
        /// numeric value is the record ID.
        /// </summary>
        public void SaveProductTreeChange() {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Product Tree has been modified.";
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.ProductTree, 
                                        (int)ChangeControlObjectTypes.ProductTree, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Writes one row per WindowSet entry and prompts once at the end. An empty dictionary
        /// writes no rows but still sets the flag and may prompt.
        /// </summary>
        public void SaveMultipleProductIconChange(Dictionary<int, string> windowSetIDsToNames) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                foreach (KeyValuePair<int, string> idName in windowSetIDsToNames) {
                    // The key is the WindowSet ID and the value its name, so entry 12 named
                    // "Casement" reads "The icon for WindowSet 12 - Casement has been updated.".
                    string sDetails = "The icon for WindowSet " + idName.Key.ToString() + " - " + idName.Value + " has been updated.";
                    SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.WindowSetIcon, idName.Key, 0, sDetails); 
                }

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Same text as SaveMultipleProductIconChange for one WindowSet, using its FullName.
        /// </summary>
        public void SaveProductIconChange(FullWindowSet windowSet) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The icon for WindowSet " + windowSet.ID.ToString() + " - " + windowSet.FullName + " has been updated.";
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.WindowSetIcon, windowSet.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Unlike the other whole-area settings, this one uses 0 as the record ID rather than the
        /// object type's value.
        /// </summary>
        public void SaveWindowSetProductFilteringChange() {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = Strings.SavedWindowsetProductFiltering;
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.WindowSetProductFiltering,
                                        0, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Shares the WindowSetProductFiltering object type with
        /// SaveWindowSetProductFilteringChange but records the filter's own ID. An unlisted action
        /// logs just the filter's name.
        /// </summary>
        public void SaveProductFilterChange(ProductFilter record, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails = String.Format(Strings.ProductFilterAdded, record.Name);
                        break;
                    case ChangeControlActions.Alter:
                        sDetails = String.Format(Strings.ProductFilterUpdated, record.Name);
                        break;
                    case ChangeControlActions.Delete:
                        sDetails = String.Format(Strings.ProductFilterDeleted, record.Name);
                        break;
                    default:
                        sDetails = record.Name;
                        break;
                }

                // record.ID is nullable, and .Value throws if the filter has no ID yet.
                SaveChangeControlChange(action, ChangeControlObjectTypes.WindowSetProductFiltering, record.ID.Value, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The object type comes from the question level itself, and its numeric value is also the
        /// record ID, so each question level logs under its own type.
        /// </summary>
        public void SaveQuestionChange(QuestionLevel questionType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                // The level's DisplayName is inserted into a resource text.
                string sDetails = string.Format(Strings.UpdatedQuestionsAnswersAndAssignments, questionType.DisplayName);
                ChangeControlObjectTypes objectType = questionType.ChangeControlObjectType;
                SaveChangeControlChange(ChangeControlActions.Alter, objectType, (int)objectType, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Only the two listed stacking types get a text. Any other type is still logged, with an
        /// empty text.
        /// </summary>
        public void SaveStackingChange(ChangeControlObjectTypes changeObjectType, string secondaryTypeDisplayName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = String.Empty;
                switch (changeObjectType) {
                    case ChangeControlObjectTypes.StackingGroup:                        
                        sDetails += "The " + secondaryTypeDisplayName + " stacking relationships have been modified.";
                        break;
                    case ChangeControlObjectTypes.StackingSash:                        
                        sDetails = "The stacking breakout assigments have been updated.";
                        break;
                }
                SaveChangeControlChange(ChangeControlActions.Alter, changeObjectType, (int)changeObjectType, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Logs a BOM assembly change under the BOMAssembly type, with the text built from the name
        /// and the action. An unlisted action leaves the text without an ending.
        /// </summary>
        public void SaveBOMAssemblyChange(string assemblyID, string assemblyName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The BOM Assembly " + assemblyName;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                // The BOM methods never prompt for a comment even at level 3, but they still mark
                // changes as unsaved, so CheckUnsavedChanges prompts later. A null or empty ID is
                // logged as 0, and a non-numeric ID throws a FormatException from Convert.ToInt32.
                int nAssemblyID = 0;
                if (!String.IsNullOrEmpty(assemblyID)) {
                    // Convert.ToInt32 on a string accepts leading and trailing whitespace and a
                    // sign, and throws OverflowException for values outside the int range.
                    nAssemblyID = Convert.ToInt32(assemblyID);                    
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.BOMAssembly, nAssemblyID, 0, sDetails);
            }
        }

        /// <summary>
        /// Follows SaveBOMAssemblyChange: same text pattern, same string-to-int conversion, no
        /// comment prompt, under the BOMInstruction type.
        /// </summary>
        public void SaveBOMInstructionChange(string instructionID, string instructionName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The BOM Instruction " + instructionName;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                // A null or empty ID is logged as 0. Other text is parsed with Convert.ToInt32 and
                // throws if it is not an integer.
                int nInstructionId = 0;
                if (!String.IsNullOrEmpty(instructionID)) {
                    nInstructionId = Convert.ToInt32(instructionID);
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.BOMInstruction, nInstructionId, 0, sDetails);
            }
        }

        /// <summary>
        /// Follows SaveBOMAssemblyChange for parts, including the conversion rules and the missing
        /// prompt, under the BOMPart type.
        /// </summary>
        public void SaveBOMPartChange(string partID, string partName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The BOM Part " + partName;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                // A null or empty ID is logged as 0, and other text must parse as an int.
                int nPartId = 0;
                if (!String.IsNullOrEmpty(partID)) {
                    nPartId = Convert.ToInt32(partID);
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.BOMPart, nPartId, 0, sDetails);
            }
        }

        /// <summary>
        /// Takes the ID as an int, so no parsing is needed. Like the other BOM methods it never
        /// prompts.
        /// </summary>
        public void SaveBOMUnitOfMeasureChange(int uomID, string uomName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The BOM Unit of Measure " + uomName;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                // Negative IDs are stored as 0.
                if (uomID < 0) {
                    uomID = 0;
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.BOMUOM, uomID, 0, sDetails);
            }
        }

        /// <summary>
        /// Follows SaveBOMAssemblyChange for routing codes, with the same conversion rules and no
        /// comment prompt, under the BOMRoutingCode type.
        /// </summary>
        public void SaveBOMRoutingCodeChange(string routeCodeID, string routeCodeName, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The BOM Routing Code " + routeCodeName;
                switch (action) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }
                // A null or empty ID is logged as 0, and other text must parse as an int.
                int nRouteCodeId = 0;
                if (!String.IsNullOrEmpty(routeCodeID)) {
                    nRouteCodeId = Convert.ToInt32(routeCodeID);
                }
                SaveChangeControlChange(action, ChangeControlObjectTypes.BOMRoutingCode, nRouteCodeId, 0, sDetails);
            }
        }

        /// <summary>
        /// The caller picks the object type. The switch only turns it into a label, and any type
        /// other than the two BOM lookups is labelled "Unknown Lookup" but still logged with the
        /// type given.
        /// </summary>
        public void SaveBOMLookupChange(RuleLookup lookupTable, ChangeControlObjectTypes changeObjectType, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The BOM {0} table {1} {2}.";
                string sTableType = String.Empty;
                string sAction = String.Empty;

                switch (changeObjectType) {
                    case ChangeControlObjectTypes.BOMRangeLookup:
                        sTableType = "Range Lookup";
                        break;
                    case ChangeControlObjectTypes.BOMLookup:
                        sTableType = "Lookup";
                        break;
                    default:
                        sTableType = "Unknown Lookup";
                        break;
                }
                // An action not listed leaves the verb empty, for example "The BOM Lookup table
                // Sizes ." with two spaces.
                switch (action) {
                    case ChangeControlActions.Create:
                        sAction = "has been created";
                        break;
                    case ChangeControlActions.Alter:
                        sAction = "has been updated";
                        break;
                    case ChangeControlActions.Delete:
                        sAction = "has been deleted";
                        break;
                }
                // All three parts are format arguments, so braces in the table name are written as
                // they stand.
                sDetails = String.Format(sDetails, sTableType, lookupTable.Name, sAction);
                SaveChangeControlChange(action, changeObjectType, lookupTable.ID, 0, sDetails);
            }
        }

        /// <summary>
        /// Builds one sentence describing the assignment. For example, BOMPartToAssembly with
        /// target "P1", secondary "A1", base unit type "Casement", base unit ID "9" and description
        /// "D" gives "The Part P1 has been assigned to the Assembly A1 for the Casement BOM
        /// Template 9 with the description D.".
        /// </summary>
        public void SaveBOMBaseUnitAssignment(string targetID, string targetName, string secondaryTargetName, string tertiaryTargetName, 
                                              string baseUnitID, string baseUnitDesc, string baseUnitType, 
                                              ChangeControlObjectTypes changeObjectType, ChangeControlActions action) {
            //Assumes BaseUnit to Assembly to Part to InstructionObject to Routing
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sTargetType = "The {0} {1} has been {2} the {3} BOM Template {4} with the description {5}.";
                string sTargetTypeLabel = String.Empty;
                string sSpecificTo = String.Empty;
                string sAction = String.Empty;

                // Each assignment kind chooses its label and how far up the chain the text goes.
                // tertiaryTargetName is used only for instructions on a part, and an unknown kind
                // leaves the chain text empty.
                switch (changeObjectType) {
                    case ChangeControlObjectTypes.BOMAssemblyToBase:
                        sTargetTypeLabel = "Assembly";
                        sSpecificTo = baseUnitType;
                        break;
                    case ChangeControlObjectTypes.BOMInstructionToAssembly:
                        sTargetTypeLabel = "Assembly Instruction";
                        sSpecificTo = "Assembly " + secondaryTargetName + " for the " + baseUnitType;
                        break;
                    case ChangeControlObjectTypes.BOMPartToAssembly:
                        sTargetTypeLabel = "Part";
                        sSpecificTo = "Assembly " + secondaryTargetName + " for the " + baseUnitType;
                        break;
                    case ChangeControlObjectTypes.BOMInstructionToPart:
                        sTargetTypeLabel = "Part Instruction";
                        sSpecificTo = "Part " + secondaryTargetName + " for the Assembly " + tertiaryTargetName + " for the " + baseUnitType;
                        break;
                    case ChangeControlObjectTypes.BOMRoutingToAssembly:
                        sTargetTypeLabel = "Routing Code";
                        sSpecificTo = "Assembly " + secondaryTargetName + " for the " + baseUnitType;
                        break;
                    default:
                        sTargetTypeLabel = "**Unkown Type**";
                        break;
                }

                // Only Create and Delete have wording here. Alter leaves the verb empty, for
                // example "has been  the".
                switch (action) {
                    case ChangeControlActions.Create:
                        sAction = "assigned to";                        
                        break;
                    case ChangeControlActions.Delete:
                        sAction = "unassigned from";
                        break;
                }

                // Every value is a format argument, so braces in names or descriptions are written
                // as they stand.
                sTargetType = String.Format(sTargetType, sTargetTypeLabel, targetName, sAction, sSpecificTo, baseUnitID, baseUnitDesc);
                
                int nTargetId = 0;
                if (!String.IsNullOrEmpty(targetID)) {
                    nTargetId = Convert.ToInt32(targetID);
                }

                // The parsed base unit ID is not written to the log row. The base unit appears
                // only in the text through baseUnitID.
                int nBaseUnitId = 0;
                if (!String.IsNullOrEmpty(baseUnitID)) {
                    nBaseUnitId = Convert.ToInt32(baseUnitID);
                }
                // The caller's assignment object type is used, the target's ID is the record, and
                // the second record ID is 0.
                SaveChangeControlChange(action, changeObjectType, nTargetId, 0, sTargetType);
            }
        }

        /// <summary>
        /// Logs a BOM template create, update or delete. For example, an Alter with type
        /// "Casement", new description "New" and original "Old" gives "The Casement BOM Template
        /// Old has been updated." followed by a line giving the new description.
        /// </summary>
        public void SaveBOMBaseUnitChange(string baseUnitID, string baseUnitDesc, string originalBaseUnitDesc, string baseUnitType, ChangeControlActions action) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The {0} BOM Template {1} {2}.";
                string sAction = String.Empty;
                switch (action) {
                    case ChangeControlActions.Create:
                        sAction = "has been created";                        
                        break;
                    // For an update, the title shows the original description and the new one
                    // follows on its own line. Note that baseUnitDesc is reassigned after the line
                    // is appended.
                    case ChangeControlActions.Alter:
                        sAction = "has been updated";
                        sDetails += Environment.NewLine + "The new description is " + baseUnitDesc + ".";
                        baseUnitDesc = originalBaseUnitDesc;
                        break;
                    case ChangeControlActions.Delete:
                        sAction = "has been deleted";
                        break;
                }

                // The format string here may already include the new description line, since that
                // line is appended before formatting.
                sDetails = String.Format(sDetails, baseUnitType, baseUnitDesc,  sAction); 
                // Unlike the other BOM methods, this does not tolerate an empty ID.
                // Convert.ToInt32 returns 0 for null but throws on an empty string.
                int nBaseUnitId = Convert.ToInt32(baseUnitID);
                SaveChangeControlChange(action, ChangeControlObjectTypes.BOMBaseUnit, nBaseUnitId, 0, sDetails);
            }
        }

        /// <summary>
        /// Writes up to three rows, one for each flag that is true, then prompts once. With all
        /// three false no row is written, but the flag is still set and a level-3 prompt is still
        /// raised.
        /// </summary>
        public void SaveMullChange(bool mullSetupChanged, bool mullOptionsChanged, bool mullValuesChanged) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = String.Empty;
                if (mullSetupChanged) {
                    sDetails = "Mull setup options have been updated.";
                    SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.MullSetup,
                                        (int)ChangeControlObjectTypes.MullSetup, 0, sDetails);
                }
                if (mullOptionsChanged) {
                    sDetails = "Mull option assignments have been updated.";
                    SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.MullOption,
                                        (int)ChangeControlObjectTypes.MullOption, 0, sDetails);
                }
                if (mullValuesChanged) {
                    sDetails = "Mull value assignments have been updated.";
                    SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.MullValue,
                                        (int)ChangeControlObjectTypes.MullValue, 0, sDetails);
                }
                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The header line is always written, then one line per script group selected in the
        /// options, in a fixed order. With nothing selected only the header is logged.
        /// </summary>
        public void SaveScriptsGenerated(WeltaRiaEditor.PKScriptGenerator.GenerateScriptOptions scriptOptions) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                StringBuilder details = new StringBuilder();
                details.AppendLine("The following scripts were generated:");
                if (scriptOptions.GenerateWindowGrilleQAFilters) { details.AppendLine("  -Window/Grille Q&A Filtering (105.vb)"); }
                if (scriptOptions.GenerateWindowGrilleQADefaults) { details.AppendLine("  -Window/Grille Q&A Defaulting (115.vb)"); }
                if (scriptOptions.GeneratePKLibrary120Scripts) { details.AppendLine("  -Window Template Transforms/NFRC/Steps (120.vb)"); }
                if (scriptOptions.GenerateWrapQAFilters) { details.AppendLine("  -Wrapping Q&A Filtering (110.vb)"); }
                if (scriptOptions.GenerateAllPricing) { details.AppendLine("  -Pricing (135.vb)"); }
                if (scriptOptions.GenerateAllBOM) { details.AppendLine("  -Bill of Materials (140.vb)"); }
                if (scriptOptions.GenerateAllDrawing) { details.AppendLine("  -Drawing (150.vb)"); }
                if (scriptOptions.GenerateEDMLModels) { details.AppendLine("  -EDML Models (145.vb)"); }
                if (scriptOptions.GenerateLimitations) { details.AppendLine("  -Limitations(125.vb)"); }
                
                // The whole generation run is one row, with the CodeGeneration type's numeric
                // value as the record ID.
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.CodeGeneration,
                                        (int)ChangeControlObjectTypes.CodeGeneration, 0, details.ToString());

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The nomenclature version's ID is the record. The version name is appended to the text
        /// without a closing period.
        /// </summary>
        public void SaveNomenclatureToWindowSetsChange(int versionID, string versionName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The windowset search details have been updated for nomenclature version " + versionName;
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.NomenclatureSearchConfiguration, versionID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Same pattern as SaveNomenclatureToWindowSetsChange, under the part-mapping object type.
        /// </summary>
        public void SaveNomenclatureMappingRulesChange(int versionID, string versionName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The nomenclature mapping rules have been updated for nomenclature version " + versionName;
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.NomenclatureVersionPartMapping, versionID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The new nomenclature's ID is the record and its name ends the text.
        /// </summary>
        public void SaveNomenclatureCreate(int nNomenclatureID, string sNomenclatureName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "A new nomenclature has been created: " + sNomenclatureName;
                SaveChangeControlChange(ChangeControlActions.Create, ChangeControlObjectTypes.Nomenclature, nNomenclatureID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The new version's ID is the record, logged as a Create.
        /// </summary>
        public void SaveNomenclatureVersionCreate(int nVersionID, string sVersionName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "A new nomenclature version has been created: " + sVersionName;
                SaveChangeControlChange(ChangeControlActions.Create, ChangeControlObjectTypes.NomenclatureVersion, nVersionID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Although the text says a new version was imported, the row is logged as an Alter under
        /// the import object type, not as a Create.
        /// </summary>
        public void SaveNomenclatureVersionImport(int nVersionID, string sVersionName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "A new nomenclature version has been imported: " + sVersionName;
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.NomenclatureVersionImport, nVersionID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Logs a custom calculation by name and ID. An unlisted action leaves the text without an
        /// ending.
        /// </summary>
        public void SaveCustomCalculationChange(CustomCalculation oCustCalc, ChangeControlActions oAction) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The Custom Calculation " + oCustCalc.Name;
                switch (oAction) {
                    case ChangeControlActions.Create:
                        sDetails += " has been created.";
                        break;
                    case ChangeControlActions.Alter:
                        sDetails += " has been updated.";
                        break;
                    case ChangeControlActions.Delete:
                        sDetails += " has been deleted.";
                        break;
                }

                SaveChangeControlChange(oAction, ChangeControlObjectTypes.CustomCalculation, oCustCalc.ID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Sends each lookup to a logger by its UseType, so the level check happens inside
        /// whichever method is called. For drawing parameter lookups, an action other than Create,
        /// Alter or Delete logs nothing.
        /// </summary>
        public void SaveRuleLookUpChange(RuleLookup oLookup, ChangeControlActions oAction) {
            // Drawing, pricing and BOM lookups are sent to their own loggers. Those loggers apply
            // their own level checks and comment prompts, and the BOM path never prompts.
            if (oLookup.UseType == RuleLookupUseTypes.DrawingParameter) {
                switch (oAction) {
                    case ChangeControlActions.Create:
                        SaveDrawingParameterLookupTableCreate(oLookup.ID, oLookup.Name);
                        break;
                    case ChangeControlActions.Alter:
                        SaveDrawingParameterLookupTableChange(oLookup.ID, oLookup.Name);
                        break;
                    case ChangeControlActions.Delete:
                        SaveDrawingParameterLookupTableDelete(oLookup.ID, oLookup.Name);
                        break;
                }
            }
            else if (oLookup.UseType == RuleLookupUseTypes.Price) {
                SavePricingLookUpChange(oLookup, null, oAction);
            }
            else if (oLookup.UseType == RuleLookupUseTypes.BOM) {
                // Only range lookups get the BOM range type. Non-dimensional and dimensional BOM
                // lookups both log as BOMLookup.
                if (oLookup.LookupType == RuleLookupTypes.Range) {
                    SaveBOMLookupChange(oLookup, ChangeControlObjectTypes.BOMRangeLookup, oAction);
                }
                else {
                    SaveBOMLookupChange(oLookup, ChangeControlObjectTypes.BOMLookup, oAction);
                }
            }
            else {
                // Lookups of any other use type are logged here as rule lookups, using the rule
                // lookup type mapping and its display name.
                if (m_iLogLevel > 0) {
                    m_bUnsavedChanges = true;
                    ChangeControlObjectTypes eType = GetChangeControlTypeFromRuleLookupType(oLookup.LookupType);
                    string sDetails = "The " + GetRuleLookupTableDisplayName(oLookup.LookupType) + " Table " + oLookup.Name;
                    switch (oAction) {
                        case ChangeControlActions.Create:
                            sDetails += " has been created.";
                            break;
                        case ChangeControlActions.Alter:
                            sDetails += " has been modified.";
                            break;
                        case ChangeControlActions.Delete:
                            sDetails += " has been deleted.";
                            break;
                    }

                    SaveChangeControlChange(oAction, eType, oLookup.ID, 0, sDetails);

                    if (m_iLogLevel == 3 && EditChangeComment != null) {
                        EditChangeComment();
                    }
                }
            }
        }

        /// <summary>
        /// Each tuple pairs the source lookup (Item1) with the lookup it became or replaced
        /// (Item2). One row is written per tuple, and there is one prompt after all rows.
        /// </summary>
        public void SaveLookupTablesImported(List<Tuple<TormeVex.NameValue.NameID, TormeVex.NameValue.NameID>> exportImportPairs,
            bool importAsNew, bool replaceByID, RuleLookupUseTypes useType, RuleLookupTypes lookupType) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails;
                ChangeControlActions caAction;
                if (importAsNew) {
                    caAction = ChangeControlActions.Create;
                    // The arguments are the lookup ID {0}, the source ID {1}, the source name {2}
                    // and the lookup's old name {3}. The create text leaves {3} unused.
                    sDetails = "Lookup table {0} - {2} was created by importing lookup table {1}.";
                } else if (replaceByID) {
                    caAction = ChangeControlActions.Alter;
                    sDetails = "Lookup table {0} - {2} was replaced by importing a batch of rules by ID. Old name: {3}.";
                } else {
                    caAction = ChangeControlActions.Alter;
                    sDetails = "Lookup table {0} - {2} was replaced by importing lookup table {1}. Old name: {3}.";
                }
                // The object type is chosen once for the whole batch, before any row is written.
                ChangeControlObjectTypes objectType;
                switch (useType) {
                    case RuleLookupUseTypes.DrawingParameter:
                        // Create uses the drawing parameter table type, while both replace modes
                        // use the import type, the same type SaveDrawingParameterLookupTableChange
                        // uses for edits.
                        objectType = (caAction == ChangeControlActions.Create) ? ChangeControlObjectTypes.DrawingParameterLookupTable : ChangeControlObjectTypes.DrawingParameterLookupTableImport;
                        break;
                    case RuleLookupUseTypes.Price:
                        // Pricing and BOM lookup imports are rejected even before any row is
                        // written.
                        throw new NotSupportedException();
                    case RuleLookupUseTypes.BOM:
                        throw new NotSupportedException();
                    default:
                        objectType = GetChangeControlTypeFromRuleLookupType(lookupType);
                        break;
                }
                
                // For example, source 3 named "Old A" imported as new into lookup 8 gives "Lookup
                // table 8 - Old A was created by importing lookup table 3.". In the replace texts,
                // Item2's name fills the old-name slot.
                foreach (Tuple<TormeVex.NameValue.NameID, TormeVex.NameValue.NameID> exportImportPair in exportImportPairs) {
                    int importFromLookupID = exportImportPair.Item1.ID;
                    int lookupID = exportImportPair.Item2.ID;
                    string importFromName = exportImportPair.Item1.Name;
                    string lookupName = exportImportPair.Item2.Name;
                    string uniqueDetails = String.Format(sDetails, lookupID, importFromLookupID, importFromName, lookupName);
                    SaveChangeControlChange(caAction, objectType, lookupID, 0, uniqueDetails);
                }

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Creates are logged under DrawingParameterLookupTable, the same type
        /// SaveLookupTablesImported uses for imports as new.
        /// </summary>
        public void SaveDrawingParameterLookupTableCreate(int nTableID, string sTableName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The drawing parameter lookup table was created: " + sTableName;
                SaveChangeControlChange(ChangeControlActions.Create, ChangeControlObjectTypes.DrawingParameterLookupTable, nTableID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Edits are logged under the DrawingParameterLookupTableImport type, with the Alter
        /// action.
        /// </summary>
        public void SaveDrawingParameterLookupTableChange(int nTableID, string sTableName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The drawing parameter lookup table was changed: " + sTableName;
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.DrawingParameterLookupTableImport, nTableID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Deletes have their own object type, DrawingParameterLookupTableDelete.
        /// </summary>
        public void SaveDrawingParameterLookupTableDelete(int nTableID, string sTableName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The drawing parameter lookup table was deleted: " + sTableName;
                SaveChangeControlChange(ChangeControlActions.Delete, ChangeControlObjectTypes.DrawingParameterLookupTableDelete, nTableID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Both names are format arguments. The row has no record ID, so only the text says which
        /// table and file were involved.
        /// </summary>
        public void SaveSQLTableImported(string filePath, string tableName) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = string.Format("SQL table {0} was wiped and imported from file {1}.", tableName, filePath); 
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.SQLTableImport, 0, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// The text shows the grouping's type and backend name, and its client group ID is the
        /// record.
        /// </summary>
        public void SavePKClientGroupingDeleted(TormeVex.ClientGroupingForAdmin group) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The client grouping " + group.GroupType + " - " + group.GroupBackendName + " was deleted.";
                SaveChangeControlChange(ChangeControlActions.Delete, ChangeControlObjectTypes.ClientGrouping, group.PKClientGroupID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Same layout as the delete, with the Create action.
        /// </summary>
        public void SavePKClientGroupingCreated(TormeVex.ClientGroupingForAdmin group) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The client grouping " + group.GroupType + " - " + group.GroupBackendName + " was created.";
                SaveChangeControlChange(ChangeControlActions.Create, ChangeControlObjectTypes.ClientGrouping, group.PKClientGroupID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// A null oldGroup, or one whose backend name and type both match the new one, gives the
        /// plain changed text. Otherwise the text shows the old and new type and name. newGroup is
        /// always dereferenced and supplies the record ID.
        /// </summary>
        public void SavePKClientGroupingUpdated(TormeVex.ClientGroupingForAdmin oldGroup, TormeVex.ClientGroupingForAdmin newGroup) {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails;
                if (oldGroup == null || ((oldGroup.GroupBackendName == newGroup.GroupBackendName) && (oldGroup.GroupType == newGroup.GroupType))) {
                    sDetails = "The client grouping " + newGroup.GroupType + " - " + newGroup.GroupBackendName + " was changed.";
                } else {
                    sDetails = "The client grouping " + oldGroup.GroupType + " - " + oldGroup.GroupBackendName + " was changed and also was renamed to " +
                                newGroup.GroupType + " - " + newGroup.GroupBackendName + ".";
                }

                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.ClientGrouping, newGroup.PKClientGroupID, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// There is no level check here, so the row is written at every level. At level 0 no
        /// comment row is created and -1 is passed as the comment ID. The method neither sets the
        /// unsaved flag nor prompts.
        /// </summary>
        public void SaveBrandHistoryEntry(ChangeControlActions action, WeltaRiaEditor.AddEditBrandSaveData updatedBrand, int quotesTiedToBrand) {
            //this should ALWAYS be save at the alter level.  
            string quotesText = quotesTiedToBrand < 0 ? "Undetermined" : quotesTiedToBrand.ToString();
            // The first three values are format arguments. The status is written twice, as its
            // numeric value and as its text, and the remaining fields are concatenated as they
            // stand.
            string sDetails = string.Format("Brand ID: {0}; Brand Backend Name: {1}; Brand Display Name: {2}; ", updatedBrand.BrandID, updatedBrand.BackendName, updatedBrand.DisplayName) +
                            "Brand Status: " + Convert.ToInt32(updatedBrand.BrandStatus).ToString() + "; Brand Status Text: " + updatedBrand.BrandStatus.ToString() + "; " +               
                            "Brand Description: " + updatedBrand.BrandDescription + "; " +
                            "Product Tree Image Location: " + updatedBrand.ProductTreeImageLocation + "; " +
                            "Info Link Icon URL: " + updatedBrand.InfoLinkIconURL + "; " +
                            "Info Link URL: " + updatedBrand.InfoLinkURL + "; " +
                            "Info Link Tooltip Message: " + updatedBrand.InfoLinkToolTipMessage + "; " +
                            "Number of quotes tied to brand: " + quotesText;

            // Unlike the other loggers, -1 is passed as the second record ID.
            SaveChangeControlChange(action, ChangeControlObjectTypes.BrandHistory, updatedBrand.BrandID, -1, sDetails);
        }

        /// <summary>
        /// One fixed text, logged with the MarketingText type's numeric value as the record ID.
        /// </summary>
        public void SaveMarketingTextChange() {
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string sDetails = "The marketing text has been modified.";
                SaveChangeControlChange(ChangeControlActions.Alter, ChangeControlObjectTypes.MarketingText, 
                                        (int)ChangeControlObjectTypes.MarketingText, 0, sDetails);

                if (m_iLogLevel == 3 && EditChangeComment != null) {
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// A general entry point for callers that build their own text and choose every record
        /// field. It follows the same level, flag and prompt rules as the specific loggers.
        /// </summary>
        public void SaveChange(string details, ChangeControlActions action, ChangeControlObjectTypes typeOfChange, int recordID, int recordID2) {
            if(m_iLogLevel > 0){
                m_bUnsavedChanges = true;                
                SaveChangeControlChange(action, typeOfChange, recordID, recordID2, details);

                if (m_iLogLevel == 3 && EditChangeComment != null){
                    EditChangeComment();
                }
            }
        }

        public void SaveProductListKeywordsChanged(ChangeControlActions action, List<Tuple<int, string>> keywords) {
            // An empty keyword list returns before any level check, so nothing is marked unsaved.
            if (keywords.Count == 0) {
                return;
            }
            if (m_iLogLevel > 0) {
                m_bUnsavedChanges = true;
                string detailsFormatString;
                switch (action) {
                    case ChangeControlActions.Create:
                        detailsFormatString = Strings.ProductListKeywordCreated;
                        break;
                    case ChangeControlActions.Delete:
                        detailsFormatString = Strings.ProductListKeywordDeleted;
                        break;
                    default:
                        // Only Create and Delete have wording. Any other action throws before
                        // anything is written.
                        throw new NotSupportedException();
                }

                foreach(Tuple<int, string> idNamePair in keywords){
                    // Each keyword's ID is its record, and its name is inserted into the chosen
                    // resource text, one row per keyword in list order.
                    SaveChangeControlChange(action, ChangeControlObjectTypes.ProductListKeyword, idNamePair.Item1, 0, String.Format(detailsFormatString, idNamePair.Item2));
                }
                if (m_iLogLevel == 3 && EditChangeComment != null){
                    EditChangeComment();
                }
            }
        }

        /// <summary>
        /// Every row written by this class passes through here, except the comment rows. The
        /// recordID2 meaning is chosen by each caller: a price book, a PricingType value, a
        /// secondary target, 0 or -1.
        /// </summary>
        private void SaveChangeControlChange(ChangeControlActions action, ChangeControlObjectTypes objectType, 
                                             int recordID, int recordID2, string details) {
            // A fresh comment row is created lazily on the first change after construction or
            // after a level-3 save reset m_iCommentID to -1. Every change logged until then shares
            // this comment ID, so one comment covers a batch of edits. The row starts with an
            // empty project and comment text and is filled in later by SaveChangeControlComment.
            if (m_iLogLevel > 0 && m_iCommentID < 1) {
                // The data layer's returned ID becomes the shared comment ID, and later changes
                // reuse it until a level-3 comment save resets it.
                m_iCommentID = m_oDA.SaveChangeControlComment(-1, m_gUserID, WindowsUserName, String.Empty, String.Empty);
            }
            // Each change row carries m_iCommentID, so this must run after the block above has
            // assigned it. If it ran first, the first change of a batch would be stored against
            // -1.
            m_oDA.SaveChangeControlChange((int)action, (int)objectType, recordID, recordID2, m_iCommentID, details);

            // At level 2 the comment is not prompted for on each change. Instead the menu option
            // for editing the comment is turned on once something has been logged.
            if (m_iLogLevel == 2 && EnableCommentMenuOption != null) {
                EnableCommentMenuOption();
            }
        }

        /// <summary>
        /// Display property override rules are checked first, so they map to a single type whatever
        /// their specific rule type. Unmapped rule types return None.
        /// </summary>
        public ChangeControlObjectTypes GetChangeControlTypeFromRuleType(SimpleRuleTypes ruleType) {
            // Public, so other classes can use the same mapping. Apart from the display-property
            // check, each rule type maps to exactly one object type, for example
            // PricingOptionAddon to PricingOptionAddonRule.
            ChangeControlObjectTypes objType = ChangeControlObjectTypes.None;
            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(ruleType)) {
                objType = ChangeControlObjectTypes.DisplayPropertyOverrideRule;
                return objType;
            }
            // Rule types not listed here leave None, which the loggers still write as the object
            // type.
            switch (ruleType) {
                case SimpleRuleTypes.PurchaseOrderComment:
                    objType = ChangeControlObjectTypes.PurchaseOrderComments;
                    break;
                case SimpleRuleTypes.AttributesRightGrid:
                    objType = ChangeControlObjectTypes.AttributeSetRightGridRule;
                    break;
                case SimpleRuleTypes.AttributesWeightGrid:
                    objType = ChangeControlObjectTypes.AttributeSetWeightGridRule;
                    break;
                case SimpleRuleTypes.AttributesLeftGrid:
                    objType = ChangeControlObjectTypes.AttributeSetLeftGridRule;
                    break;
                case SimpleRuleTypes.AttributesTopGrid:
                    objType = ChangeControlObjectTypes.AttributeSetTopGridRule;
                    break;
                case SimpleRuleTypes.AttributesBottomGrid:
                    objType = ChangeControlObjectTypes.AttributeSetBottomGridRule;
                    break;
                case SimpleRuleTypes.AttributesCenterGrid:
                    objType = ChangeControlObjectTypes.AttributeSetCenterGridRule;
                    break;
                case SimpleRuleTypes.PricingCustomRules:
                    objType = ChangeControlObjectTypes.PricingVariableAssignments;
                    break;
                case SimpleRuleTypes.PricingFrameAddonMatrix:
                    objType = ChangeControlObjectTypes.PricingFrameAddonMatrixRule;
                    break;
                case SimpleRuleTypes.PricingGlassLiteAddonMatrix:
                    objType = ChangeControlObjectTypes.PricingGlassLiteAddonMatrixRule;
                    break;
                case SimpleRuleTypes.PricingOptionAddon:
                    objType = ChangeControlObjectTypes.PricingOptionAddonRule;
                    break;
                case SimpleRuleTypes.PricingPrebuiltAddon:
                    objType = ChangeControlObjectTypes.PricingPrebuiltAddonRule;
                    break;
                case SimpleRuleTypes.PricingPrebuiltSashAddon:
                    objType = ChangeControlObjectTypes.PricingPrebuiltSashAddonRule;
                    break;
                case SimpleRuleTypes.PricingSashAddonMatrix:
                    objType = ChangeControlObjectTypes.PricingSashAddonMatrixRule;
                    break;
                case SimpleRuleTypes.DrawingCallouts:
                    objType = ChangeControlObjectTypes.DrawingCallouts;
                    break;
                case SimpleRuleTypes.DrawingQuestionLists:
                    objType = ChangeControlObjectTypes.DrawingQuestionLists;
                    break;
                case SimpleRuleTypes.DrawingQuestions:
                    objType = ChangeControlObjectTypes.DrawingQuestions;
                    break;
                case SimpleRuleTypes.DrawingTextSubstitutions:
                    objType = ChangeControlObjectTypes.DrawingTextSubstitutions;
                    break;
                case SimpleRuleTypes.DrawingWindowNotes:
                    objType = ChangeControlObjectTypes.DrawingWindowNotes;
                    break;
                case SimpleRuleTypes.ProductQuestionAssignments:
                    objType = ChangeControlObjectTypes.ProductQuestionAssignment;
                    break;
                case SimpleRuleTypes.ProductDropdownAssignments:
                    objType = ChangeControlObjectTypes.ProductDropdownAssignment;
                    break;
                case SimpleRuleTypes.ProductDrawingSettingsAssignments:
                    objType = ChangeControlObjectTypes.ProductDrawingSettingsAssignment;
                    break;
                case SimpleRuleTypes.ProductPricingSettingsAssignments:
                    objType = ChangeControlObjectTypes.ProductPricingSettingsAssignment;
                    break;
                case SimpleRuleTypes.UnitQuestionFilters:
                    objType = ChangeControlObjectTypes.UnitQuestionFilterRule;
                    break;
                case SimpleRuleTypes.GrilleQuestionFilters:
                    objType = ChangeControlObjectTypes.GrilleQuestionFilterRule;
                    break;
                case SimpleRuleTypes.SashQuestionFilters:
                    objType = ChangeControlObjectTypes.SashQuestionFilterRule;
                    break;
                case SimpleRuleTypes.FrameQuestionFilters:
                    objType = ChangeControlObjectTypes.FrameQuestionFilterRule;
                    break;
                case SimpleRuleTypes.GlassQuestionFilters:
                    objType = ChangeControlObjectTypes.GlassQuestionFilterRule;
                    break;
                case SimpleRuleTypes.ScreenQuestionFilters:
                    objType = ChangeControlObjectTypes.ScreenQuestionFilterRule;
                    break;
                case SimpleRuleTypes.HardwareQuestionFilters:
                    objType = ChangeControlObjectTypes.HardwareQuestionFilterRule;
                    break;
                case SimpleRuleTypes.MullQuestionFilters:
                    objType = ChangeControlObjectTypes.MullQuestionFilterRule;
                    break;
                case SimpleRuleTypes.WrapQuestionFilters:
                    objType = ChangeControlObjectTypes.WrapQuestionFilterRule;
                    break;
                case SimpleRuleTypes.AccessoryQuestionFilters:
                    objType = ChangeControlObjectTypes.AccessoryQuestionFilterRule;
                    break;
                case SimpleRuleTypes.UnitQuestionDefaults:
                    objType = ChangeControlObjectTypes.UnitQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.GrilleQuestionDefaults:
                    objType = ChangeControlObjectTypes.GrilleQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.SashQuestionDefaults:
                    objType = ChangeControlObjectTypes.SashQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.FrameQuestionDefaults:
                    objType = ChangeControlObjectTypes.FrameQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.GlassQuestionDefaults:
                    objType = ChangeControlObjectTypes.GlassQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.ScreenQuestionDefaults:
                    objType = ChangeControlObjectTypes.ScreenQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.HardwareQuestionDefaults:
                    objType = ChangeControlObjectTypes.HardwareQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.MullQuestionDefaults:
                    objType = ChangeControlObjectTypes.MullQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.WrapQuestionDefaults:
                    objType = ChangeControlObjectTypes.WrapQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.AccessoryQuestionDefaults:
                    objType = ChangeControlObjectTypes.AccessoryQuestionDefaultRule;
                    break;
                case SimpleRuleTypes.BOMSpecificMatCommonRule:
                    objType = ChangeControlObjectTypes.BOMSpecificMatCommonRule;
                    break;
                case SimpleRuleTypes.BOMCutMaterialRule:
                    objType = ChangeControlObjectTypes.BOMCutMaterialRule;
                    break;
                case SimpleRuleTypes.BOMLabourRule:
                    objType = ChangeControlObjectTypes.BOMLabourRule;
                    break;
                case SimpleRuleTypes.BOMLocationRule:
                    objType = ChangeControlObjectTypes.BOMLocationRule;
                    break;
                case SimpleRuleTypes.BOMPartQuantityRule:
                    objType = ChangeControlObjectTypes.BOMPartQuantityRule;
                    break;
                case SimpleRuleTypes.BOMPartTextRule:
                    objType = ChangeControlObjectTypes.BOMPartTextRule;
                    break;
                case SimpleRuleTypes.BOMTimeEstimatePartRule:
                    objType = ChangeControlObjectTypes.BOMTimeEstimatesPartRule;
                    break;
                case SimpleRuleTypes.BOMTimeEstimateRoutingRule:
                    objType = ChangeControlObjectTypes.BOMTimeEstimatesRoutingRule;
                    break;
                case SimpleRuleTypes.BOMLaborBulkRule:
                    objType = ChangeControlObjectTypes.BOMLaborBulkRule;
                    break;
                case SimpleRuleTypes.BOMTimeEstimateAllocationRule:
                    objType = ChangeControlObjectTypes.BOMTimeEstimateAllocationRule;
                    break;
                case SimpleRuleTypes.DrawingPresetGrilles:
                    objType = ChangeControlObjectTypes.DrawingPresetGrilles;
                    break;
            }
            return objType;
        }

        /// <summary>
        /// Static, since it uses no instance state. The attribute table loggers use it to choose
        /// the object type. A PricingType not listed returns None.
        /// </summary>
        public static ChangeControlObjectTypes GetChangeControlTypeFromAttributeTableType(PricingType tableType){
            ChangeControlObjectTypes eObjectType = ChangeControlObjectTypes.None;
            switch(tableType){
                case PricingType.Attribute:
                    eObjectType = ChangeControlObjectTypes.Attribute;
                    break;
                case PricingType.DimensionAttribute:
                    eObjectType = ChangeControlObjectTypes.DimensionAttribute;
                    break;
                case PricingType.PricingAttribute:
                    eObjectType = ChangeControlObjectTypes.PricingAttribute;
                    break;
                case PricingType.PricingDimension:
                    eObjectType = ChangeControlObjectTypes.PriceDimension;
                    break;
                case PricingType.PricingNonDimension:
                    eObjectType = ChangeControlObjectTypes.PriceNonDimension;
                    break;
            }
            return eObjectType;
        }

        /// <summary>
        /// Each name comes from the resource strings. A PricingType not listed gives an empty
        /// string, which leaves a double space in the concatenated texts.
        /// </summary>
        private string GetAttributeTableDisplayName(PricingType tableType){
            string sType = String.Empty;
            switch(tableType){
                case PricingType.Attribute:
                    sType = Strings.Attribute;
                    break;
                case PricingType.DimensionAttribute:
                    sType = Strings.DimensionAttribute;
                    break;
                case PricingType.PricingAttribute:
                    sType = Strings.PricingAttribute;
                    break;
                case PricingType.PricingDimension:
                    sType = Strings.PricingDimension;
                    break;
                case PricingType.PricingNonDimension:
                    sType = Strings.PricingNonDimension;
                    break;
            }
            return sType;
        }
        /// <summary>
        /// Pricing rules get a price book line, with the name when one is given, else the ID only
        /// if it is positive, else nothing. BOM rules always get a target line. Other rule types
        /// get an empty string. Any non-empty result starts with a newline so it can be appended
        /// directly.
        /// </summary>
        private string GetRuleSecondaryDetailsDescription(int secondaryTargetID, string secondaryTargetName, 
                                                          SimpleRuleTypes ruleType) {
            // The pricing check runs first, so a rule type that counts as both pricing and BOM
            // takes the pricing branch. For example, a pricing rule with ID 4 and name "Main"
            // gives a newline followed by the ID-and-name price book text.
            string sDetails = String.Empty;
            if (RuleDefinition.IsPricingRule(ruleType)) {
                if (!String.IsNullOrEmpty(secondaryTargetName)) {
                    sDetails = Environment.NewLine + String.Format(Strings.PriceBookTargetIdName, secondaryTargetID, secondaryTargetName);
                }
                else if (secondaryTargetID > 0) {
                    sDetails = Environment.NewLine + String.Format(Strings.PriceBookTargetId, secondaryTargetID);
                }
            }
            else if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType)) {
                // For BOM rules the line is written even when the ID is 0 or the name is empty,
                // because both are passed straight into the resource format.
                sDetails = Environment.NewLine + String.Format(Strings.BOMRuleTargetTypeIDName, 
                                                               BOMHelperFunctions.GetBOMRuleTargetDisplayName(ruleType), 
                                                               secondaryTargetID, secondaryTargetName);
            }
            return sDetails;
        }

        /// <summary>
        /// Used for rule lookups, not pricing or BOM ones. A lookup type not listed returns None.
        /// </summary>
        private ChangeControlObjectTypes GetChangeControlTypeFromRuleLookupType(RuleLookupTypes eLookupType) {
            ChangeControlObjectTypes eType = ChangeControlObjectTypes.None;
            switch (eLookupType) {
                case RuleLookupTypes.NonDimensional:
                    eType = ChangeControlObjectTypes.RuleNonDimensionalLookup;
                    break;
                case RuleLookupTypes.Dimensional:
                    eType = ChangeControlObjectTypes.RuleDimensionalLookup;
                    break;
                case RuleLookupTypes.Range:
                    eType = ChangeControlObjectTypes.RuleRangeLookup;
                    break;
            }
            return eType;
        }

        /// <summary>
        /// Gives the resource name for each lookup kind. An unlisted kind gives an empty string, so
        /// the text reads "The  Table" followed by the name.
        /// </summary>
        private string GetRuleLookupTableDisplayName(RuleLookupTypes tableType) {
            string sType = String.Empty;
            switch (tableType) {
                case RuleLookupTypes.NonDimensional:
                    sType = Strings.RuleLookupNonDimensional;
                    break;
                case RuleLookupTypes.Dimensional:
                    sType = Strings.RuleLookupDimensional;
                    break;
                case RuleLookupTypes.Range:
                    sType = Strings.RuleLookupRange;
                    break;
            }
            return sType;
        }
    }
}
