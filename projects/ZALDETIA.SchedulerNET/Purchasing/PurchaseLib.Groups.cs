using System.Collections.Generic;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (the purchase order editor and landed cost control). PurchaseLib's
    /// merging of purchase order lines (PurchasedPartsGroups), beside the merging of part records.
    /// </summary>
    public static partial class PurchaseLib
    {
        /// <summary>Whether two lines are the same line of the order (see PurchasedPartsGroup.IsIdenticalTo); IgnoreDescription for stock lines.</summary>
        public static bool PurchasedPartGroupsAreIdentical(PurchasedPartsGroup One, PurchasedPartsGroup Two, bool IgnoreDescription)
        {
            return One != null && One.IsIdenticalTo(Two, IgnoreDescription);
        }

        /// <summary>
        /// Adds the line to the order's lines, or, when an identical line is there, folds it into that one: the
        /// quantities add up and its part records join the existing line's.
        /// </summary>
        public static void MergePurchasedPartWithPurchasedPartGroup(List<PurchasedPartsGroup> Groups, PurchasedPartsGroup Group, bool IsStock = false)
        {
            PurchasedPartsGroup existing = Groups.Find(g => !g.ToBeDeleted && PurchasedPartGroupsAreIdentical(g, Group, IsStock));
            if (existing == null)
            {
                Groups.Add(Group);
                return;
            }
            existing.Quantity += Group.Quantity;
            existing.QuantityReceived += Group.QuantityReceived;
            foreach (PurchasedPart part in Group.PurchasedParts)
            {
                if (!existing.PurchasedParts.Contains(part))
                    existing.PurchasedParts.Add(part);
            }
        }
    }
}
