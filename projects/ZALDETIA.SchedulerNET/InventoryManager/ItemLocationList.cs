/*
 * A list of ItemLocation entries that can be copied item by item with or without quantities and
 * can report the branch of each entry.
 */
using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// A list of ItemLocations
    /// </summary>
    /// <remarks>
    /// <para>This class is a strongly typed list of <see cref="ZALDETIA.InventoryManager.ItemLocation"/>.</para>
    /// </remarks>
    public class ItemLocationList : List<ItemLocation>
    {
        /// <summary>
        /// The default copy includes quantities.
        /// </summary>
        public ItemLocationList CloneMe()
        {
            return CloneMeWithQuantities();
        }

        public ItemLocationList CloneMeWithQuantities()
        {
            ItemLocationList ret = new ItemLocationList();

            for (int i = 0; i < this.Count; i++)
            {
                ItemLocation o = (ItemLocation)this[i];
                ret.Add((ItemLocation)o.CloneWithQuantities());
            }

            return ret;
        }

        public ItemLocationList CloneMeWithoutQuantities()
        {
            ItemLocationList ret = new ItemLocationList();

            for (int i = 0; i < this.Count; i++)
            {
                ItemLocation o = (ItemLocation)this[i];
                ret.Add((ItemLocation)o.CloneWithOutQuantities());
            }

            return ret;
        }

        /// <summary>
        /// Returns one branch ID per entry in list order, so duplicates remain when several
        /// locations share a branch; an empty list gives an empty result.
        /// </summary>
        public List<int> GetBranchIDs()
        {
            List<int> result = new List<int>();
            foreach (ItemLocation il in this) { result.Add(il.BranchID); }
            return result;
        }
    }
}
