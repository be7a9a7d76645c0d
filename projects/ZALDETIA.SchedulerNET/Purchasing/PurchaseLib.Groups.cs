using System.Collections.Generic;

using TormeVex.Purchasing;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Purchase order lines (purchased parts groups) compared and merged.</summary>
    public static partial class PurchaseLib
    {
        /// <summary>
        /// Two lines are the same when they have the same part code, are both cancelled or both
        /// not, have the same description (not compared for stock) and the same line item.
        /// </summary>
        public static bool PurchasedPartGroupsAreIdentical(PurchasedPartsGroup PPGOne, PurchasedPartsGroup PPGTwo, bool IsStock)
        {
            return PPGOne.PartCode == PPGTwo.PartCode
                && !(PPGOne.Status == PurchasedPartStatusEnum.Cancelled ^ PPGTwo.Status == PurchasedPartStatusEnum.Cancelled)
                && (IsStock || PPGOne.Description.Trim() == PPGTwo.Description.Trim())
                && PPGOne.LineItemID == PPGTwo.LineItemID;
        }

        public static void MergePurchasedPartWithPurchasedPartGroup(List<PurchasedPartsGroup> PurchasedPartsGroups, PurchasedPartsGroup NewGroup)
        {
            MergePurchasedPartWithPurchasedPartGroup(PurchasedPartsGroups, NewGroup, NewGroup.Type == PurchaseOrderType.Stock);
        }

        /// <summary>
        /// Adds a line to a list of lines: a new line the same as one already there (not deleted)
        /// adds its quantities and parts to it; any other line is appended.
        /// </summary>
        public static void MergePurchasedPartWithPurchasedPartGroup(List<PurchasedPartsGroup> PurchasedPartsGroups, PurchasedPartsGroup NewGroup, bool IsStock)
        {
            foreach (PurchasedPartsGroup group in PurchasedPartsGroups)
            {
                if (group != NewGroup && !group.ToBeDeleted && NewGroup.IsNew && PurchasedPartGroupsAreIdentical(group, NewGroup, IsStock))
                {
                    group.Quantity += NewGroup.Quantity;
                    group.QuantityReceived += NewGroup.QuantityReceived;
                    group.PurchasedParts.AddRange(NewGroup.PurchasedParts);
                    return;
                }
            }
            PurchasedPartsGroups.Add(NewGroup);
        }
    }
}
