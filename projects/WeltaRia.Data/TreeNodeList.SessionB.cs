using System;
using System.Collections;

namespace WeltaRia.Data
{
    public partial class TreeNodeList
    {
        /// <summary>Gives every node of the tree, each before its children, a new unique ID.</summary>
        public void AssignUniqueIdentifiers()
        {
            Assign(this);
        }

        private static void Assign(IEnumerable nodes)
        {
            if (nodes == null)
            {
                return;
            }

            foreach (TreeNode node in nodes)
            {
                node.UniqueID = Guid.NewGuid();
                Assign(node.Children);
            }
        }
    }
}
