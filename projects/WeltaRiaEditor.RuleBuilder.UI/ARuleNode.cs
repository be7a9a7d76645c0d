using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// A rule or rule group in the rule view's tree (RVPKRule is the PK tools' one): its identity,
    /// order and parent group, the columns it shows, and the view state the tree binds to.
    /// </summary>
    public abstract class ARuleNode : IMultiSelectable, INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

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
        private bool m_bIsEmptyGroup;
        public bool IsEmptyGroup { get { return m_bIsEmptyGroup; } set { m_bIsEmptyGroup = value; OnPropertyChanged("IsEmptyGroup"); } }

        private bool m_bHasErrors;
        public bool HasErrors { get { return m_bHasErrors; } set { m_bHasErrors = value; OnPropertyChanged("HasErrors"); } }
        /// <summary>The node's place in the collection's list of groups or of rules.</summary>
        public int RuleIndex { get; set; }
        public ObservableCollection<ARuleNode> ChildRules { get; set; }
        public ARuleNode NodeParent { get; set; }

        private bool m_bIsSelected;
        public bool IsSelected { get { return m_bIsSelected; } set { m_bIsSelected = value; OnPropertyChanged("IsSelected"); } }

        private bool m_bIsExpanded;
        public bool IsExpanded { get { return m_bIsExpanded; } set { m_bIsExpanded = value; OnPropertyChanged("IsExpanded"); } }

        private bool m_bMultiSelected;
        public bool MultiSelected { get { return m_bMultiSelected; } set { m_bMultiSelected = value; OnPropertyChanged("MultiSelected"); } }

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

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
