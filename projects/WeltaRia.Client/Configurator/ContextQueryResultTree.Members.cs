using System.Collections.Generic;
using System.Linq;

namespace ApplicationQuery.Broker
{
    public partial class ContextQueryResultTree
    {
        private ContextQueryResultTreeNode baseNode;

        /// <summary>The tree's base node (domain "Base", index 0), under which the context's nodes stand.</summary>
        public ContextQueryResultTreeNode BaseNode
        {
            get { return baseNode ?? (baseNode = new ContextQueryResultTreeNode("Base", 0)); }
        }

        /// <summary>Adds the nodes of the path (domain and index each, from the base down) that the tree lacks.</summary>
        public ContextQueryResultTreeNode AddNode(KeyValuePair<string, int>[] path)
        {
            ContextQueryResultTreeNode node = BaseNode;
            foreach (KeyValuePair<string, int> step in path)
            {
                ContextQueryResultTreeNode child = node.Children.Find(c => c.Domain == step.Key && c.Index == step.Value);
                if (child == null)
                {
                    child = new ContextQueryResultTreeNode(step.Key, step.Value);
                    node.Children.Add(child);
                }
                node = child;
            }
            return node;
        }

        /// <summary>Keeps a query's result at the node of the path (made when missing).</summary>
        public void AddQueryResultAtNode(QueryResults result, KeyValuePair<string, int>[] path)
        {
            AddNode(path).Results.Add(result);
        }

        /// <summary>The nodes of that domain, in clusters: those under one parent together.</summary>
        public List<List<ContextQueryResultTreeNodeAtPath>> GetTreeNodeClustersAtDomain(string domain)
        {
            var clusters = new List<List<ContextQueryResultTreeNodeAtPath>>();
            Collect(BaseNode, new List<KeyValuePair<string, int>>(), domain, clusters);
            return clusters;
        }

        /// <summary>Puts a node (with what stands under it) under the base node.</summary>
        public void GraftTreeNodeToBaseNode(ContextQueryResultTreeNode node)
        {
            BaseNode.Children.Add(node);
        }

        private static void Collect(ContextQueryResultTreeNode parent, List<KeyValuePair<string, int>> path, string domain, List<List<ContextQueryResultTreeNodeAtPath>> clusters)
        {
            List<ContextQueryResultTreeNodeAtPath> cluster = parent.Children.Where(c => c.Domain == domain)
                .Select(c => new ContextQueryResultTreeNodeAtPath(path.Concat(new[] { new KeyValuePair<string, int>(c.Domain, c.Index) }).ToArray(), c)).ToList();
            if (cluster.Count > 0)
            {
                clusters.Add(cluster);
            }
            foreach (ContextQueryResultTreeNode child in parent.Children)
            {
                var childPath = new List<KeyValuePair<string, int>>(path) { new KeyValuePair<string, int>(child.Domain, child.Index) };
                Collect(child, childPath, domain, clusters);
            }
        }
    }

    /// <summary>A node of a context query's result tree: its domain and index, the results kept there and the nodes under it.</summary>
    public class ContextQueryResultTreeNode
    {
        public ContextQueryResultTreeNode(string domain, int index)
        {
            Domain = domain;
            Index = index;
        }

        public string Domain { get; private set; }
        public int Index { get; private set; }
        public List<QueryResults> Results { get; } = new List<QueryResults>();
        public List<ContextQueryResultTreeNode> Children { get; } = new List<ContextQueryResultTreeNode>();
    }

    /// <summary>A node found in the tree, with its path from the base.</summary>
    public class ContextQueryResultTreeNodeAtPath
    {
        public ContextQueryResultTreeNodeAtPath(KeyValuePair<string, int>[] path, ContextQueryResultTreeNode node)
        {
            Path = path;
            Node = node;
        }

        public KeyValuePair<string, int>[] Path { get; private set; }
        public ContextQueryResultTreeNode Node { get; private set; }
    }
}
