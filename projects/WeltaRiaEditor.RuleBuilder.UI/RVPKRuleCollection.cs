using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Input;
using System.Windows.Media;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Value holder class for a collection of type PKRule objects used in RuleViews
    /// </summary>
    public class RVPKRuleCollection: ARuleCollection
    {
        private IEditorDataAccess _dataAccess;
        private ObservableCollection<ARuleNode> m_lGroupedRules;

        /// <summary>
        /// All the groups that are currently loaded in memory. Organized under m_lGroupedRules while loading
        /// </summary>
        public List<ARuleNode> Groups {get; set; }

        /// <summary>
        /// All the simple rules that are currently loaded in memory. Can be under groups or not.
        /// </summary>
        public List<ARuleNode> Rules { get; set; }

        /// <summary>
        /// Primary keys passed into the control to set the context. Others unused for pricebook  and parametric rule types.
        /// </summary>
        public int PricebookID { get; set; }

        /// <summary>
        /// Primary key passed into the control to set the context. Others unused for pricebook  and parametric rule types.
        /// </summary>
        public int CurrentParametricID { get; set; }

        /// <summary>
        /// Used for context in BOM rules. Set to -2 when unused.
        /// </summary>
        public int PrimaryTargetID { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="dataAccess"></param>
        public RVPKRuleCollection(IEditorDataAccess dataAccess)
        {
            // -2 marks a context value as unset. LoadRulesAndGroupsFromDBNoUI returns without
            // loading when a value its rule type needs is still -2.
            this.PrimaryRuleTypeID = -2; 
            this.PricebookID = -2;
            this.CurrentParametricID = -2;
            this.PrimaryTargetID = -2;
            this.Groups = new List<ARuleNode>();
            this.Rules = new List<ARuleNode>();
            this.GroupedRules = new ObservableCollection<ARuleNode>();
            _dataAccess = dataAccess;
        }

        /// <summary>
        /// Overridable column headers
        /// </summary>
        public override List<string> Columns
        {
            get
            {
                return new List<string>{Strings.headerID, Strings.Order, Strings.TargetAction, Strings.Condition};
            }
            set
            {
            }
        }

        /// <summary>
        /// Optional width for displayed columns.
        /// </summary>
        public override List<int> ColumnSizes
        {
            get
            { 
                // The -1 width is given to the last column, the condition text.
                return new List<int>{60, 50, 250, -1};
            }
        }

        /// <summary>
        /// All of the Row items
        /// </summary>
        public override ObservableCollection<ARuleNode> GroupedRules
        {
            get
            {
                return m_lGroupedRules;
            }

            set
            {
                m_lGroupedRules = value;
            }
        }

        public System.Drawing.Graphics Graphics
        {
            get; set;
        }

        public System.Drawing.Font Font
        {
            get; set;
        }


        /// <summary>
        /// Implementation to support Drag/Drop move of items
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void RuleView_ItemsMoved(object sender, ItemsMovedArgs e)
        {
            // Group membership is written for every rule before any reordering, so each
            // MoveSimpleRule call sees the rule already in its destination group.
            foreach (ARuleNode rule in e.RulesChangingGroups)
            {
                _dataAccess.MoveSimpleRuleIntoGroup(rule.ID, e.DestinationGroupID);
                rule.ParentGroupID = e.DestinationGroupID;
            }
            //This part of the routine is to make sure that the rules are actually in the right order no matter what
            int nRuleListID = -1;
            // nRuleListID starts below 0, so the first rule always looks up its list. Later rules
            // reuse it until the rule type changes.
            SimpleRuleTypes currentType = (SimpleRuleTypes)0;
            foreach(ARuleNode rule in e.RulesMoving)
            {
                if(rule.RuleType != currentType || nRuleListID < 0)
                {
                    currentType = rule.RuleType;
                    if (BOMHelperFunctions.IsBOMSimpleRuleType(currentType))
                    {
                        nRuleListID = _dataAccess.GetBOMRuleListID(currentType, PrimaryTargetID);
                    }
                    else
                    {
                        nRuleListID = _dataAccess.GetRuleListID(rule.RuleType, PricebookID, CurrentParametricID, -1,
                                                                -1, -1, -1, -1, true);
                    }

                }
                // Every moving rule is sent the same destination order, so their relative order
                // depends on the order of e.RulesMoving and on MoveSimpleRule.
                _dataAccess.MoveSimpleRule(rule.ID, e.DestinationRule.Order, nRuleListID, e.DestinationGroupID);   
            }
            // The whole tree is rebuilt from the database instead of patching the nodes in memory.
            LoadRulesAndGroupsFromDB();
        }

        /// <summary>
        /// Implementation to support new group creation from the user view
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void Ruleview_NewGroup(object sender, NewGroupArgs e)
        {
            // New groups always take the collection's primary rule type, not the type of any
            // selected rule.
            SimpleRuleTypes types = (SimpleRuleTypes)this.PrimaryRuleTypeID;
            int nRuleListID = -1;

            if (BOMHelperFunctions.IsBOMSimpleRuleType(types))
            {
                nRuleListID = _dataAccess.GetBOMRuleListID(types, PrimaryTargetID);
            }
            else
            {
                nRuleListID = _dataAccess.GetRuleListID(types, PricebookID, CurrentParametricID, -1,
                                                        -1, -1, -1, -1, true);
            }
            RuleDefinition tempRule = _dataAccess.AddNewBlankRuleGroup((SimpleRuleTypes)this.PrimaryRuleTypeID,
                                                                       nRuleListID,
                                                                       e.ParentGroupID, e.NewRuleOrder);
            // The new database ID is returned to the view through the event args.
            e.ID = tempRule.RuleID;
        }

        /// <summary>
        /// Implementation to support group deletions from the user view
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void Ruleview_DeleteGroup(object sender, DeleteGroupArgs e)
        {
            _dataAccess.DeleteRuleGroup(e.GroupID, e.ParentGroupID);
            // A caller deleting several groups can set SkipReload and reload once at the end.
            if (!e.SkipReload)
                LoadRulesAndGroupsFromDB();
        }

        /// <summary>
        /// Implementation to support allow the user view context menu to disable some tasks dependent
        /// on the specific rule 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void RuleView_ContextMenuCheck(object sender, ContextMenuCheckArgs e)
        {
            // Only the first selected item is checked. If it has children, Insert, grouping,
            // clipboard and read-only open are not offered.
            if (e.SelectedRules.Count > 0 && e.SelectedRules[0].ChildRules.Count > 0)
            {
                e.AllowedChoices = ContextMenuChoices.Edit | ContextMenuChoices.Delete | ContextMenuChoices.Copy;
            }
            else
            {
                e.AllowedChoices = ContextMenuChoices.Edit | ContextMenuChoices.Delete | ContextMenuChoices.Insert |
                                   ContextMenuChoices.Copy | ContextMenuChoices.MoveIntoNewGroup |
                                   ContextMenuChoices.CopyDescriptionToClipboard |
                                   ContextMenuChoices.OpenReadOnly;
            }
        }

        /// <summary>
        /// Implementation to support the enumeration of all rules and groups that have been loaded into the collection
        /// </summary>
        /// <returns></returns>
        public override System.Collections.IEnumerator GetEnumerator()
        {
            return m_lGroupedRules.GetEnumerator();
        }

        /// <summary>
        /// All visible rules that match a filter string.
        /// </summary>
        /// <param name="FilterString"></param>
        /// <returns></returns>
        public List<ARuleNode> GetMatchingItems(string FilterString)
        {
            List<ARuleNode> lMatchingItems = new List<ARuleNode>();
            foreach(ARuleNode rdNode in Rules)
            {
                if(rdNode.MatchesFilterString(FilterString))
                {
                    lMatchingItems.Add(rdNode);
                }
            }
            foreach(ARuleNode rdNode in Groups)
            {
                // Groups without children are left out of filter results even when their text
                // matches.
                if(rdNode.MatchesFilterString(FilterString) && rdNode.ChildRules.Count() > 0)
                {
                    lMatchingItems.Add(rdNode);
                }
            }
            return lMatchingItems;
        }

		private void BuildRuleTree(Dictionary<int, ARuleNode> dicRuleNodes, List<ARuleNode> lAllRulesGroups)
        {
            // The tree is cleared and refilled, so callers holding m_lGroupedRules see the new
            // contents in the same collection instance.
            m_lGroupedRules.Clear();
			foreach(ARuleNode node in lAllRulesGroups)
            {
                // ParentGroupID -1 marks a top-level node. A node whose parent ID is not in the
                // dictionary is left out of the tree but stays in Rules or Groups.
                if(node.ParentGroupID == -1 )
                {
                    m_lGroupedRules.Add(node); 
                }
                else
                {
					ARuleNode ruleNodes;
					if (dicRuleNodes.TryGetValue(node.ParentGroupID, out ruleNodes))
                    {
                        node.NodeParent = ruleNodes;
                        ruleNodes.ChildRules.Add(node);
                    }
                }
            }
			HighlightEmptyGroups(m_lGroupedRules);
        }

		private void HighlightEmptyGroups(ObservableCollection<ARuleNode> visibleRuleList)
        {
            // Groups without children are flagged as empty, and non-empty groups are searched
            // recursively for empty subgroups. The flag is only ever set here, never cleared.
            for (int index = visibleRuleList.Count - 1; index >= 0; index--)
            {
                if (visibleRuleList[index].IsGroup)
                {
                    if (visibleRuleList[index].ChildRules.Count == 0)
                        visibleRuleList[index].IsEmptyGroup = true;
                    else
                        HighlightEmptyGroups(visibleRuleList[index].ChildRules);
                }
            }

            for (int index = visibleRuleList.Count - 1; index >= 0; index--)
            {
                if (visibleRuleList[index].IsGroup)
                {
                    if (visibleRuleList[index].ChildRules.Count == 0)
                    {
                        visibleRuleList[index].IsEmptyGroup = true;
                    }
                }
            }
        }

        public void SetErrorsInCurrentRules(List<int> BadRuleIDs)
        {
            SetErrorsInCurrentRules(BadRuleIDs, m_lGroupedRules);
        }


        private void SetErrorsInCurrentRules(List<int> badRuleIDs, ObservableCollection<ARuleNode> groupedRules)
		{
			foreach(ARuleNode node in groupedRules)
			{
				// badRuleIDs is searched in a list, so cost grows with the ID count times the node
				// count.
				if ( badRuleIDs.Contains(node.ID))
				{
					node.HasErrors = true;
				}
				if (node.ChildRules.Count > 0)
				{
					SetErrorsInCurrentRules(badRuleIDs, node.ChildRules);
				}
			}
        }
		/// <summary>
		/// Loads and displays the RuleView based on the property definitions.
		/// </summary>
		public override void LoadRulesAndGroupsFromDB()
		{
            try
            {
                // The finally block restores the cursor even if loading throws.
                Mouse.OverrideCursor = Cursors.Wait;
                LoadRulesAndGroupsFromDBNoUI();
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
		}

        /// <summary>
        /// Loads and displays the RuleView based on the property definitions without
        /// setting the Wait cursor before doing that. This is mainly for applications
        /// that want to handle the UI part outside of the routine, such as a worker thread
        /// running in a background form.
        /// </summary>
        public override void LoadRulesAndGroupsFromDBNoUI()
        {
            System.Collections.Generic.Dictionary<int, ARuleNode> tempRuleGroups =
                new System.Collections.Generic.Dictionary<int, ARuleNode>();
            List<ARuleNode> lAllRulesAndGroups = new List<ARuleNode>();


            // If the context value this rule type needs is still -2, nothing loads and the
            // previous Groups, Rules and tree stay as they were.
            if ((PricebookID == -2 && (PrimaryRuleTypeID == 9 || //Customer price rules
                                       PrimaryRuleTypeID == 10)) || //Proposal line item price rules 
                (CurrentParametricID == -2 && PrimaryRuleTypeID == 32) || //Parametric renumeration rule
                (PrimaryTargetID == -2 && (BOMHelperFunctions.IsBOMSimpleRuleType((SimpleRuleTypes)PrimaryRuleTypeID))) //BOM Rule types
                )
            {
                return;
            }

            int nRuleListID;
            if (BOMHelperFunctions.IsBOMSimpleRuleType((SimpleRuleTypes)PrimaryRuleTypeID))
            {
                nRuleListID = _dataAccess.GetBOMRuleListID((SimpleRuleTypes)PrimaryRuleTypeID, PrimaryTargetID);
            }
            else
            {
                nRuleListID = _dataAccess.GetRuleListID((SimpleRuleTypes)PrimaryRuleTypeID, PricebookID,
                                                        CurrentParametricID,
                                                        -1, -1, -1, -1, -1, true);
            }
            this.RuleListID = nRuleListID;

            // The rows are sorted by parent, then by order. Every node is added to the dictionary
            // before the tree is built, so a parent's position in this order does not matter.
            IOrderedEnumerable<RuleDefinition> orderedRuleDefs =
                _dataAccess.GetRulesFromRuleOrRuleList(0, this.RuleListID)
                           .OrderBy(x => x.ParentID)
                           .ThenBy(x => x.RuleOrder);

            List<ARuleNode> previousGroups = Groups;
            Groups = new List<ARuleNode>();
            List<ARuleNode> previousRules = Rules;
            Rules = new List<ARuleNode>();

            foreach (RuleDefinition ruleDef in orderedRuleDefs)
            {
                if (ruleDef.IsGroup)
                {
                    RVPKRule rvpkGroup = new RVPKRule();
                    rvpkGroup.Name = ruleDef.GroupName;
                    rvpkGroup.ID = ruleDef.RuleID;
                    rvpkGroup.ParentGroupID = ruleDef.ParentID;
                    rvpkGroup.IsGroup = true;
                    rvpkGroup.RuleType = (SimpleRuleTypes)PrimaryRuleTypeID;
                    // A fractional stored order is floored for display. Example: 3.7 becomes 3.
                    rvpkGroup.Order = System.Convert.ToInt32(System.Math.Floor(ruleDef.RuleOrder));
                    rvpkGroup.SplitPoint = ruleDef.SplitPoint;
                    rvpkGroup.FullDescription = ruleDef.Description;
                    rvpkGroup.RuleIndex = Groups.Count;
                    Groups.Add(rvpkGroup);

                    // For a duplicate ID, only the first node goes into the tree, but every copy
                    // is still added to Groups or Rules.
                    if (!tempRuleGroups.ContainsKey(rvpkGroup.ID))
                    {
                        tempRuleGroups.Add(rvpkGroup.ID, rvpkGroup);
                        lAllRulesAndGroups.Add(rvpkGroup);
                    }

                    // Expansion and selection are carried over from the previous load by matching
                    // IDs, so a reload keeps the view state.
                    foreach (ARuleNode node in previousGroups)
                    {
                        if (node.ID == rvpkGroup.ID)
                        {
                            rvpkGroup.IsExpanded = node.IsExpanded;
                            rvpkGroup.MultiSelected = node.MultiSelected;
                            rvpkGroup.IsSelected = node.IsSelected;
                            break;
                        }
                    }
                }
                else
                {
                    RVPKRule newRule = new RVPKRule();
                    newRule.RuleType = (SimpleRuleTypes)PrimaryRuleTypeID;
                    newRule.ID = ruleDef.RuleID;
                    newRule.ParentGroupID = ruleDef.ParentID;
                    newRule.Order = System.Convert.ToInt32(System.Math.Floor(ruleDef.RuleOrder));
                    newRule.SplitPoint = ruleDef.SplitPoint;
                    newRule.FullDescription = ruleDef.Description;
                    newRule.RuleIndex = Rules.Count;
                    Rules.Add(newRule);

                    if (!tempRuleGroups.ContainsKey(newRule.ID))
                    {
                        tempRuleGroups.Add(newRule.ID, newRule);
                        lAllRulesAndGroups.Add(newRule);
                    }
                    foreach (ARuleNode node in previousRules)
                    {
                        if (node.ID == newRule.ID)
                        {
                            newRule.MultiSelected = node.MultiSelected;
                            newRule.IsSelected = node.IsSelected;
                            break;
                        }
                    }
                }
            }

        	BuildRuleTree(tempRuleGroups, lAllRulesAndGroups);
        }

        public override ObservableCollection<ARuleNode> GetRawGroupedRules()
        {
            return m_lGroupedRules;
        }

        /// <summary>
        /// Overridable method that collapses all of the groups in the collection
        /// </summary>
        public override void CollapseAll()
        {
            foreach (ARuleNode node in Groups)
            {
                node.IsExpanded = false;
            }
        }

        /// <summary>
        /// Overridable method that expands all of the groups in the collection
        /// </summary>
        public override void ExpandAll()
        {
            foreach (ARuleNode node in Groups)
            {
                node.IsExpanded = true;
            }
        }

        /// <summary>
        /// Implement the ability to mark a rule or group as the selected item
        /// </summary>
        /// <param name="itemID"></param>
        /// <param name="itemIsGroup"></param>
        public override void SelectItem(int itemID, bool itemIsGroup)
        {
            foreach(ARuleNode node in Rules)
			{
                node.IsSelected = !itemIsGroup && node.ID == itemID;
			}
            foreach (ARuleNode node in Groups)
			{
                node.IsSelected = itemIsGroup && node.ID == itemID;
			}
        }

        /// <summary>
        /// Return the selected Rule ID - for simple rules only
        /// </summary>
        /// <returns></returns>
        public override int GetSelectedRuleID()
        {
            foreach(ARuleNode node in Rules)
            {
                if (node.IsSelected)
                    return node.ID;
            }
            // -2 means no simple rule is selected.
            return -2;
        }

        /// <summary>
        /// Returns a simple rule node based on its own RuleID
        /// </summary>
        /// <param name="RuleID"></param>
        /// <returns></returns>
        public override ARuleNode GetRule(int RuleID)
        {
            foreach(ARuleNode node in Rules)
            {
                if (node.ID == RuleID)
                    return node;
            }
            return null;
        }

        /// <summary>
        /// Returns the rules as a non-hierarchical list
        /// </summary>
        /// <returns></returns>
        public override List<ARuleNode> GetFlatList()
        {
            return _getFlatList(m_lGroupedRules);
        }

        private List<ARuleNode> _getFlatList(IEnumerable sourceRules)
        {
            List<ARuleNode> returnSet = new List<ARuleNode>();
            foreach(ARuleNode childRule in sourceRules)
            {
                returnSet.Add(childRule);
                if (childRule.IsGroup)
                {
                    returnSet.AddRange(_getFlatList(childRule.ChildRules));
                }
            }
            return returnSet;
        }

        /// <summary>
        /// Returns a grouped rule node based on its own RuleID
        /// </summary>
        /// <param name="groupID"></param>
        /// <returns></returns>
        public override ARuleNode GetGroup(int groupID)
        {
            foreach(ARuleNode node in Groups)
            {
                if (node.ID == groupID)
                    return node;
            }
            return null;
        }

        /// <summary>
        /// Simple Rules - Find the rule with the next Order property from the old one
        /// </summary>
        /// <param name="previousOrder"></param>
        /// <returns></returns>
        public override ARuleNode GetNextRuleByOrder(int previousOrder)
        {
            // Rules is in load order (parent, then order), so this returns the first later node in
            // that order, not necessarily the one with the smallest larger Order.
            foreach(ARuleNode node in Rules)
            {
                if (node.Order > previousOrder)
                {
                    return node;
                }
            }
            return null;
        }

        /// <summary>
        /// Simple Rules - Find the rule with the previous stored Order property from the original
        /// </summary>
        /// <param name="nextOrder"></param>
        /// <returns></returns>
        public override ARuleNode GetPreviousRuleByOrder(int nextOrder)
        {
            ARuleNode lastNode = null;
            foreach(ARuleNode node in Rules)
            {
                // Returns null when the first rule already has an Order of nextOrder or more. When
                // no rule reaches nextOrder, the last rule is returned.
                if(node.Order >= nextOrder)
                    return lastNode;
                lastNode = node;
            }

            if (Rules.Count > 0)
                return Rules[Rules.Count - 1];
            return null;
        }
    }
}
