/*
 * Represents one node of a part browser tree and offers two static passes over lists of sibling
 * nodes. HideDuplicates folds each run of adjacent nodes with equal label and database ID into its
 * first node, keeping the folded IDs in HiddenSiblings. FilteringTreeNodesOnProductGroups narrows
 * each node's product groups to a filter list and removes, in place, the nodes left with none.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.PartsConfigurator
{
    public class PartTreeNode
    {
        public const Int32 PART_BROWSER_ROOT_NODE = Int32.MinValue+1;

        public int ID { get; set; }

        public string Label { get; set; }

        public string ToolTip { get; set; }

        public PartTreeNodeType Type { get; set; }

        public bool ChildrenLoaded { get; set; }

        public List<int> HiddenSiblings { get; set; }

        public int AdditionalDatabaseID { get; set; }

        public string ImageLocation { get; set; }

        public string QuestionName { get; set; }

        public int ParentID { get; set; }

        public List<string> AssociatedProductGroups { get; set; }

        public bool StockItem { get; set; }

        public Part CustomPart { get; set; }

        public List<PartTreeNode> ChildNodes { get; set; }

        public HashSet<int> PartIds { get; set; }

        public List<int> TreeIDs { get; set; }

        /// <summary>
        /// Leaves every property at its type default, so the lists and PartIds stay null, unlike in
        /// the typed constructor.
        /// </summary>
        public PartTreeNode()
        {
            
        }

        /// <summary>
        /// customPart must be non-null, because its AdditionalDatabaseID is read for the chained
        /// constructor.
        /// </summary>
        public PartTreeNode(Part customPart):this(PartTreeNodeType.Custom,customPart.AdditionalDatabaseID)
        {
            CustomPart = customPart;
        }

        /// <summary>
        /// HiddenSiblings and TreeIDs stay null; HideDuplicates creates HiddenSiblings when it
        /// first folds a node into this one.
        /// </summary>
        public PartTreeNode(PartTreeNodeType Type, int intAdditionalDatabaseID)
		{
			this.ID = -1;
			this.Label = string.Empty;
			this.ToolTip = string.Empty;
			this.Type = Type;
			this.ChildrenLoaded = false;
			this.HiddenSiblings = null;
			this.AdditionalDatabaseID = intAdditionalDatabaseID;
			this.ImageLocation = string.Empty;
			this.QuestionName = string.Empty;
			this.ParentID = 0;
			this.StockItem = false;
            this.AssociatedProductGroups = new List<string>();
            this.PartIds = new HashSet<int>();
            this.ChildNodes = new List<PartTreeNode>();
		}
		/// <summary>
		/// Only adjacent nodes merge, and labels compare ordinally and case-sensitively. Example:
		/// labels A(1), A(2), B(3), A(4) with one database ID give A(1) with hidden [2], then B(3),
		/// then A(4). A list of fewer than two is returned as the same instance; otherwise a new
		/// list is returned, and the kept nodes are changed in place.
		/// </summary>
		static public List<PartTreeNode> HideDuplicates(List<PartTreeNode> nodes)
		{
			if(nodes.Count < 2)
				return nodes;
			List<PartTreeNode> listResult = new List<PartTreeNode>(nodes.Count);
			PartTreeNode lastNode = nodes[0];
			listResult.Add(lastNode);
			for(int i = 1; i < nodes.Count; ++i)
			{
                // The test compares against the first node of the current run, so a run of three
                // adds two IDs to that node.
                if (lastNode.Label.Equals(nodes[i].Label) && lastNode.AdditionalDatabaseID == nodes[i].AdditionalDatabaseID)
				{
					if(lastNode.HiddenSiblings == null)
						lastNode.HiddenSiblings = new List<int>();
					lastNode.HiddenSiblings.Add(nodes[i].ID);
				}
				else
				{
					lastNode = nodes[i];
					listResult.Add(nodes[i]);
				}
			}
			return listResult;
		}
        /// <summary>
        /// A node with no groups is kept. A node with groups keeps only those found in the filter,
        /// duplicates included, and is removed when none match.
        /// </summary>
        static public void FilteringTreeNodesOnProductGroups(List<PartTreeNode> TreeNodes, List<string> filteringProductGroups, bool FilteringOnly)
        {
            bool add;
            List<String> productGroup;
            for (int i = 0; i < TreeNodes.Count; i++)
            {
                add = false;
                productGroup = new List<string>();
                if (TreeNodes[i].AssociatedProductGroups.Count > 0)
                {
                    for (int j = 0; j < TreeNodes[i].AssociatedProductGroups.Count; j++)
                    {
                        if (filteringProductGroups.Contains(TreeNodes[i].AssociatedProductGroups[j]))
                        {
                            add = true;
                            productGroup.Add(TreeNodes[i].AssociatedProductGroups[j]);
                        }
                    }
                    TreeNodes[i].AssociatedProductGroups = productGroup;
                }
                else
                {
                    add = true;
                    // Each such node receives the caller's list instance itself, not a copy.
                    TreeNodes[i].AssociatedProductGroups = filteringProductGroups;
                }
                if (add == false)
                {
                    // Stepping i back makes the loop examine the element that shifted into the
                    // removed slot.
                    TreeNodes.RemoveAt(i);
                    i--;
                }
            }
        }
    }
}
