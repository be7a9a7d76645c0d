using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// A list of Branches
    /// </summary>
    /// <remarks>
    /// <para>This class is a strongly typed list of <see cref="ZALDETIA.InventoryManager.Branch"/>.</para>
    /// </remarks>
    public class BranchList : List<Branch>
    {
        /// <summary>
        /// Deep copy: each Branch is cloned via Clone.
        /// </summary>
        public BranchList CloneMe()
        {
            BranchList ret = new BranchList();

            for (int i = 0; i < this.Count; i++)
            {
                Branch o = (Branch)this[i];
                ret.Add((Branch)o.Clone());
            }

            return ret;
        }
    }
}
