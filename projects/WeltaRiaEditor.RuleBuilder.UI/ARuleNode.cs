using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// A rule or rule group in the rule view's tree (RVPKRule is the PK tools' one): its identity,
    /// order and parent group, the columns it shows, and the view state the tree keeps.
    /// </summary>
    public abstract class ARuleNode : IMultiSelectable, System.IComparable<ARuleNode>
    {
        /// <summary>Nodes sort as the collection reads them: by parent group, then order in it.</summary>
        public int CompareTo(ARuleNode other)
        {
            int result = ParentGroupID.CompareTo(other.ParentGroupID);
            return result != 0 ? result : Order.CompareTo(other.Order);
        }

        public abstract string Name { get; set; }
        public abstract int ID { get; set; }
        public abstract int? RuleListID { get; set; }
        public abstract int Order { get; set; }
        public abstract int ParentGroupID { get; set; }
        public abstract SimpleRuleTypes RuleType { get; set; }
        public abstract int Height { get; }
        public abstract List<string> Values { get; set; }
        public abstract string Description { get; }
        public abstract bool MatchesFilterString(string FilterString);

        public bool IsGroup { get; set; }
        public bool IsEmptyGroup { get; set; }
        public bool HasErrors { get; set; }
        /// <summary>The node's place in the collection's list of groups or of rules.</summary>
        public int RuleIndex { get; set; }
        public ObservableCollection<ARuleNode> ChildRules { get; set; }
        public ARuleNode NodeParent { get; set; }
        public bool IsSelected { get; set; }
        public bool IsExpanded { get; set; }
        public bool MultiSelected { get; set; }

        /// <summary>Marks the node multi-selected; unforced, a control-click, it toggles.</summary>
        public void MultiSelect(SelectionTypes selectionType, bool forceSelect)
        {
            MultiSelected = forceSelect || !MultiSelected;
        }

        /// <summary>Takes the node and the nodes under it out of the multi-selection.</summary>
        public void ClearMultiSelection()
        {
            MultiSelected = false;
            if (ChildRules != null)
            {
                foreach (ARuleNode child in ChildRules)
                {
                    child.ClearMultiSelection();
                }
            }
        }

        /// <summary>
        /// Whether the two nodes stand for the same record: rules and groups number their IDs
        /// apart, so a rule and a group with one ID are different records.
        /// </summary>
        public bool SameRecord(ARuleNode other)
        {
            return other != null && other.ID == ID && other.IsGroup == IsGroup;
        }

        /// <summary>
        /// Where a stored description without a split point turns from the action to its
        /// conditions: the start of its first " for " (the conditions' text begins "for ... units
        /// where"), else its end, all action.
        /// </summary>
        protected static int GetSplitPoint(string description)
        {
            int index = description.IndexOf(" for ", System.StringComparison.Ordinal);
            return index < 0 ? description.Length : index + 1;
        }
    }
}
