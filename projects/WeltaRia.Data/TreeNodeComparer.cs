/*
 * Sorts product tree nodes by Order, breaking ties by DisplayName in the current culture; the
 * untyped overload lets non-generic sorts such as ArrayList.Sort use the same rule.
 */
using System.Collections;
using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>Orders product tree nodes by their position, then by name.</summary>
    public class TreeNodeComparer : IComparer<TreeNode>, System.Collections.IComparer
    {
        public int Compare(TreeNode x, TreeNode y)
        {
            int order = x.Order.CompareTo(y.Order);
            // Order 1 sorts before Order 2 whatever the names; names decide only when orders are
            // equal.
            return order != 0 ? order : string.Compare(x.DisplayName, y.DisplayName, StringComparison.CurrentCulture);
        }

        public int Compare(object x, object y)
        {
            return Compare((TreeNode)x, (TreeNode)y);
        }
    }
}
