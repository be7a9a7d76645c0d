/*
 * Defines event-argument classes that carry the data for moving, creating, copying, editing and
 * deleting rules and groups, and for building a context menu. Most of their constructors start ID
 * fields at -2 and lists or dictionaries empty. ARuleCollection is an abstract base: derived
 * classes supply the grouped rule tree and the lookups, and the base builds GetItem and
 * GetFirstSelectedItem on top of them. The error manager classes collect message strings and hand
 * out copies.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    #region Event Arg classes

    /// <summary>
    /// The three lists start empty, so a handler can Add to them without a null check.
    /// DestinationRule starts null and DestinationGroupID starts at -2.
    /// </summary>
    public class ItemsMovedArgs : EventArgs
    {
        public ItemsMovedArgs()
        {
            this.RulesMoving = new List<ARuleNode>();
            this.RulesChangingGroups = new List<ARuleNode>();
            this.GroupsMoving = new List<ARuleNode>();

            this.DestinationGroupID = -2;
        }

        public List<ARuleNode> RulesMoving { get; set; }
        public List<ARuleNode> RulesChangingGroups { get; set; }
        public List<ARuleNode> GroupsMoving { get; set; }
        public ARuleNode DestinationRule { get; set; }
        public int DestinationGroupID { get; set; }
    }

    /// <summary>
    /// ParentGroupID and ID start at -2, NewRuleOrder at 0 and NewGroupName at null, so a handler
    /// must tell a value it set apart from these defaults.
    /// </summary>
    public class NewGroupArgs : EventArgs
    {
        public NewGroupArgs()
        {
            this.ParentGroupID = -2;
            this.ID = -2;
        }

        public int ParentGroupID { get; set; }
        public int ID { get; set; }
        public int NewRuleOrder { get; set; }
        public string NewGroupName { get; set; }
    }

    /// <summary>
    /// SelectedRules starts empty, and AllowedChoices stays ContextMenuChoices.None until a handler
    /// assigns it.
    /// </summary>
    public class ContextMenuCheckArgs : EventArgs
    {
        public ContextMenuCheckArgs()
        {
            this.SelectedRules = new List<ARuleNode>();
            this.AllowedChoices = ContextMenuChoices.None;
        }

        public List<ARuleNode> SelectedRules { get; set; }
        public ContextMenuChoices AllowedChoices { get; set; }
    }

    public class EditRuleArgs : EventArgs
    {
        public EditRuleArgs()
        {
            this.RuleID = -2;
        }

        public int RuleID { get; set; }
        public bool ReadOnly { get; set; }
    }

    /// <summary>
    /// Both ID lists start empty and SkipReload starts false.
    /// </summary>
    public class DeleteRuleArgs : EventArgs
    {
        public DeleteRuleArgs()
        {
            this.RuleIDs = new List<int>();
            this.DeletedGroupIDs = new List<int>();
        }

        public List<int> RuleIDs { get; set; }
        public List<int> DeletedGroupIDs { get; set; }
        public bool SkipReload { get; set; }
    }

    /// <summary>
    /// NewName starts null and both group IDs start at -2, so a handler can compare a field with
    /// these defaults to see whether it was set.
    /// </summary>
    public class EditGroupArgs : EventArgs
    {
        public EditGroupArgs()
        {
            this.GroupID = -2;
            this.NewName = null;
            this.NewParentGroupID = -2;
            this.ForceExpand = false;
        }

        public int GroupID { get; set; }
        public string NewName { get; set; }
        public int NewParentGroupID { get; set; }
        public bool ForceExpand { get; set; }
    }

    public class DeleteGroupArgs : EventArgs
    {
        public DeleteGroupArgs()
        {
            this.GroupID = -2;
            this.ParentGroupID = -2;
        }

        public int GroupID { get; set; }
        public int ParentGroupID { get; set; }
        public bool SkipReload { get; set; }
    }

    /// <summary>
    /// ParentGroupID starts at -1, not the -2 used for the other ID fields here, and
    /// ParentOrderLock starts null.
    /// </summary>
    public class NewRuleArgs : EventArgs
    {
        public NewRuleArgs()
        {
            this.ID = -2;
            this.DesiredOrder = -2;
            this.RefreshRulesAfterCreation = false;
            this.ParentGroupID = -1;
            this.ParentOrderLock = null;
        }

        public int DesiredOrder { get; set; }
        public bool RefreshRulesAfterCreation { get; set; }
        public int ID { get; set; }
        public int ParentGroupID { get; set; }
        public Lock ParentOrderLock { get; set; }
    }

    /// <summary>
    /// RuleCreated is not set in the constructor, so it starts at the bool default of false.
    /// CreatedRule starts null and CopyDepth starts at 0.
    /// </summary>
    public class CopyRuleArgs : EventArgs
    {
        public CopyRuleArgs()
        {
            this.ID = -2;
            this.DesiredOrder = -2;
            this.SourceRuleID = -2;
            this.RefreshRulesAfterCreation = false;
            this.BypassEditing = false;
            this.DestinationGroup = -2;
            this.RuleListChange = false;
            this.CreatedRule = null;
            this.CopyDepth = 0;
        }

        public int SourceRuleID { get; set; }
        public int DesiredOrder { get; set; }
        public bool RefreshRulesAfterCreation { get; set; }
        public int ID { get; set; }
        public bool BypassEditing { get; set; }
        public bool RuleCreated { get; set; }
        public int DestinationGroup { get; set; }
        public bool RuleListChange { get; set; }
        public RuleDefinition CreatedRule { get; set; }
        public int CopyDepth { get; set; }
    }

    /// <summary>
    /// The dictionary starts empty. The constructor gives no meaning to its int keys or values.
    /// </summary>
    public class AfterCopyArgs : EventArgs
    {
        public AfterCopyArgs()
        {
            this.SourceRulesToCopy = new Dictionary<int, int>();
        }

        public Dictionary<int, int> SourceRulesToCopy { get; set; }
    }

    #endregion

    /// <summary>
    /// Derived classes hold the rule tree in GroupedRules and implement the lookups and the load,
    /// expand and select operations. Only GetItem and the selection search have bodies here, and
    /// both call the abstract members.
    /// </summary>
    public abstract class ARuleCollection : System.Collections.IEnumerable
    {
        public int PrimaryRuleTypeID { get; set; }
        public int RuleListID { get; protected set; }

        public abstract List<string> Columns { get; set; }
        public abstract List<int> ColumnSizes { get; }
        public abstract ObservableCollection<ARuleNode> GroupedRules { get; set; }


        // event handlers
        public abstract void RuleView_ItemsMoved(Object sender, ItemsMovedArgs e);
        public abstract void Ruleview_NewGroup(Object sender, NewGroupArgs e);
        public abstract void Ruleview_DeleteGroup(Object sender, DeleteGroupArgs e);
        public abstract void RuleView_ContextMenuCheck(Object sender, ContextMenuCheckArgs e);

        public abstract void CollapseAll();
        public abstract void ExpandAll();
        public abstract void LoadRulesAndGroupsFromDB();
        public abstract void LoadRulesAndGroupsFromDBNoUI();
        public abstract void SelectItem(int itemID, bool itemIsGroup);
        public abstract int GetSelectedRuleID();

        public abstract ARuleNode GetRule(int RuleID);
        public abstract ARuleNode GetGroup(int groupID);

        public abstract ARuleNode GetNextRuleByOrder(int previousOrder);
        public abstract ARuleNode GetPreviousRuleByOrder(int nextOrder);

        public abstract ObservableCollection<ARuleNode> GetRawGroupedRules();
        public abstract List<ARuleNode> GetFlatList();

        /// <summary>
        /// The ID is looked up with GetRule when itemIsGroup is false and with GetGroup when it is
        /// true. The result is whatever that lookup returns.
        /// </summary>
        public ARuleNode GetItem(int itemID, bool itemIsGroup)
        {
            if (itemIsGroup == false)
            {
                return this.GetRule(itemID);
            }
            return this.GetGroup(itemID);
        }

        /// <summary>
        /// Returns null when GroupedRules is null or no node in the tree is selected.
        /// </summary>
        public ARuleNode GetFirstSelectedItem()
        {
            return GetFirstSelectedItem(this.GroupedRules);
        }

        /// <summary>
        /// Searches depth-first: a node is checked before its children, and its children before its
        /// next sibling. For example, with roots A (whose child A1 is selected) and B (selected),
        /// A1 is returned. A null ChildRules collection ends that branch through the null check
        /// below.
        /// </summary>
        private ARuleNode GetFirstSelectedItem(ObservableCollection<ARuleNode> rules)
        {
            if(rules != null)
            {
                foreach(ARuleNode node in rules)
                {
                    if(node.IsSelected)
                    {
                        return node;
                    }

                    ARuleNode result = GetFirstSelectedItem(node.ChildRules);

                    if(result != null)
                    {
                        return result;
                    }
                }
            }

            return null;
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return null;
        }
    }

    /// <summary>
    /// Messages are kept in the order they were added. Duplicates and nulls are stored as given.
    /// </summary>
    public class RuleDetailErrorManager
    {
        private List<string> oErrorMessages = new List<string>();

        /// <summary>
        /// Each read copies the list with ToArray. Changes to the returned array don't reach the
        /// stored messages, and messages added later don't appear in an array already returned.
        /// </summary>
        public string[] ErrorMessages
        {
            get
            {
                return this.oErrorMessages.ToArray();
            }
        }

        public void AddMessage(string NewMessage)
        {
            this.oErrorMessages.Add(NewMessage);
        }
    }

    /// <summary>
    /// These three subclasses add no members, so they differ only by type.
    /// </summary>
    public class RuleDetailValidationErrorManager : RuleDetailErrorManager
    {
    }

    public class RuleDetailLoadErrorManager : RuleDetailErrorManager
    {
    }

    public class RuleDetailSaveErrorManager : RuleDetailErrorManager
    {
    }
}
