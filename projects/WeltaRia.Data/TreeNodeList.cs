using System.Collections;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A product tree: its top nodes.</summary>
    public partial class TreeNodeList : List<TreeNode>
    {
        public ArrayList ToArrayList()
        {
            return new ArrayList(this);
        }
    }
}
