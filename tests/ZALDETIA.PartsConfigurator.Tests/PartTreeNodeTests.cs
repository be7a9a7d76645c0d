/*
 * Tests two list operations on PartTreeNode. HideDuplicates folds same-label neighbours into one
 * node, and FilteringTreeNodesOnProductGroups drops nodes outside a product-group filter. A helper
 * builds category nodes with a database number and a set of groups.
 */
using System.Collections.Generic;
using Xunit;

namespace ZALDETIA.PartsConfigurator.Tests
{
    public class PartTreeNodeTests
    {
        private static PartTreeNode Node(int id, string label, int database, params string[] groups)
        {
            PartTreeNode node = new PartTreeNode(PartTreeNodeType.Category, database) { ID = id, Label = label };
            node.AssociatedProductGroups.AddRange(groups);
            return node;
        }

        [Fact]
        public void HideDuplicatesMergesAdjacentSameLabelsOfOneDatabase()
        {
            List<PartTreeNode> nodes = new List<PartTreeNode> { Node(1, "A", 0), Node(2, "A", 0), Node(3, "A", 1), Node(4, "B", 1), Node(5, "A", 1) };

            // Only neighbours with the same label and the same database merge. Node 2 folds into
            // 1; node 3 stays because its database differs, and node 5 stays because node 4 stands
            // between it and 3.
            List<PartTreeNode> result = PartTreeNode.HideDuplicates(nodes);

            Assert.Equal(new[] { 1, 3, 4, 5 }, result.ConvertAll(n => n.ID));
            Assert.Equal(new List<int> { 2 }, result[0].HiddenSiblings);
            // A node that hid nothing has a null HiddenSiblings, not an empty list.
            Assert.Null(result[1].HiddenSiblings);
        }

        [Fact]
        public void FilteringKeepsMatchingAndUngroupedNodes()
        {
            List<string> filter = new List<string> { "Doors" };
            List<PartTreeNode> nodes = new List<PartTreeNode> { Node(1, "A", 0, "Windows"), Node(2, "B", 0, "Windows"), Node(3, "C", 0, "Doors", "Windows"), Node(4, "D", 0) };

            PartTreeNode.FilteringTreeNodesOnProductGroups(nodes, filter, false);

            // Nodes without groups survive the filter. Each survivor's groups are replaced by the
            // filter, and node 4 ends up holding the very list that was passed in.
            Assert.Equal(new[] { 3, 4 }, nodes.ConvertAll(n => n.ID));
            Assert.Equal(filter, nodes[0].AssociatedProductGroups);
            Assert.Same(filter, nodes[1].AssociatedProductGroups);
        }
    }
}
