using System;
using TormeVex;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using System.Collections;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Helpers for merging purchase order lines and working out stock quantity changes during
    /// receiving.
    /// </summary>
    public static partial class PurchaseLib
    {
        public static System.Collections.Generic.List<PurchasedPart> CombineIdenticalPurchasedParts(System.Collections.ArrayList alPurchasedParts)
        {
            // The one-argument form treats lines as non-stock with an empty PO ID, so descriptions
            // must match for a merge and lines are numbered from 1.
            return CombineIdenticalPurchasedParts(alPurchasedParts, false, string.Empty);
        }

        // If two Purchase Parts are identical then we need to group
        // them together.
        public static System.Collections.Generic.List<PurchasedPart> CombineIdenticalPurchasedParts(System.Collections.ArrayList alPurchasedParts, bool isStock, string sPOID)
        {
            // Merged entries are clones of the first line in each group, so adding quantities
            // changes the clones and never the caller's first line; later merged lines do get
            // their order fields changed by FixOrdering.
            System.Collections.Generic.List<PurchasedPart> alRetList = new System.Collections.Generic.List<PurchasedPart>();
            bool bFound = false;
			bool isOrdered = false;
            bool bNotOrdered = false;
            int currentBasicOrderCount;
            //if this is a stock part
            if (sPOID == System.Guid.Empty.ToString() || sPOID == "0")
            {
                bNotOrdered = true;
            }
            //loop through checking if we have anything in an order, if not then it is not ready to use.
            foreach (PurchasedPart oPP in alPurchasedParts)
            {
                // The given order values are kept only if at least one line already has an order
                // value above zero; otherwise every line is renumbered.
                if (oPP.PurchasedPartOrder > 0)
                {
                    isOrdered = true;
                    break;
                }
            }

            //if it says it is in order, then we have to check again
            //to make sure all the parts are in order...
            // this means we must have every line item ordered...
            // see bug #2196
            foreach (PurchasedPart oPP in alPurchasedParts)
            {
                if (bNotOrdered)
                {
                    // For an unsaved order, one line not flagged as properly ordered makes the
                    // whole list renumber.
                    if (oPP.IsInProperOrder == false)
                    {
                        isOrdered = false;
                        break;
                    }
                }
            }

            //when we get here, we have another check - see if isOrdered is true, then all the parts
            //must be in order and have a forward sequence, if not then we have to setup our
            //own sequence
            {//start iterating
                currentBasicOrderCount = 0;
                // Renumbering starts at 0 for stock and at 1 otherwise, and goes up by one for
                // each new distinct line. Example: non-stock A,B,A gives A=1, B=2.
                if (isStock == false)
                {
                    currentBasicOrderCount = 1;
                }

                foreach (PurchasedPart oPP1 in alPurchasedParts)
                {
                    bFound = false;
                    if (alRetList.Count == 0)
                    {
                        FixOrdering(isOrdered, oPP1, currentBasicOrderCount);
                        currentBasicOrderCount++;
                        SetupPurchasedPartGroup(oPP1, oPP1);
                        alRetList.Add((PurchasedPart)oPP1.Clone());
                        continue;
                    }

                    //if we have any in the list then we need to 
                    //get the next line number in the sequence
                    foreach (PurchasedPart oPP2 in alRetList)
                    {
                        // The loop does not stop at the first match, so a line matching more than
                        // one merged entry would be added to each of them.
                        if (CheckIfPPsAreIdentical(oPP2, oPP1, isStock) == true)
                        {
                            oPP2.Quantity = oPP2.Quantity + oPP1.Quantity;
                            oPP2.QuantityReceived = oPP2.QuantityReceived + oPP1.QuantityReceived;
                            oPP2.PreviousQuantityReceived = oPP2.PreviousQuantityReceived + oPP1.PreviousQuantityReceived;
                            bFound = true;

                            //if we have no order, then we fix it now.
                            FixOrdering(isOrdered, oPP1, oPP2.PurchasedPartOrder);

                            switch (oPP1.Status)
                            {
                                // Just the status of the line pp1
                                case PurchasedPartStatusEnum.Received:
                                    // Merging statuses: Received with Open or partial gives
                                    // ReceivePartial, and Received with Received stays Received. A
                                    // cancelled line only merges with cancelled ones and keeps the
                                    // status of the group.
                                    if (oPP2.Status == PurchasedPartStatusEnum.Open ||
                                        oPP2.Status == PurchasedPartStatusEnum.ReceivePartial)
                                    {
                                        oPP2.Status = PurchasedPartStatusEnum.ReceivePartial;
                                    }
                                    else
                                    {
                                        oPP2.Status = PurchasedPartStatusEnum.Received;
                                    }
                                    break;
                                case PurchasedPartStatusEnum.ReceivePartial:
                                    oPP2.Status = PurchasedPartStatusEnum.ReceivePartial;
                                    break;
                                case PurchasedPartStatusEnum.Open:
                                    if (oPP2.Status == PurchasedPartStatusEnum.Received ||
                                        oPP2.Status == PurchasedPartStatusEnum.ReceivePartial)
                                    {
                                        oPP2.Status = PurchasedPartStatusEnum.ReceivePartial;
                                    }
                                    else
                                    {
                                        oPP2.Status = PurchasedPartStatusEnum.Open;
                                    }
                                    break;
                            }
                            SetupPurchasedPartGroup(oPP2, oPP1);
                        }
                    }
                    if (bFound == false)
                    {
                        FixOrdering(isOrdered, oPP1, currentBasicOrderCount);
                        currentBasicOrderCount++;
                        SetupPurchasedPartGroup(oPP1, oPP1);
                        alRetList.Add((PurchasedPart)oPP1.Clone());
                    }
                }//end iterating
            }//end sorting

            //lets sort it 
            alRetList.Sort(delegate(PurchasedPart pp1, PurchasedPart pp2) { return pp1.PurchasedPartOrder.CompareTo(pp2.PurchasedPartOrder); });

            return alRetList;
        }

        // We want to compare all the values to make sure that they are the same.
        // and not just the part id.
        public static bool CheckIfPPsAreIdentical(PurchasedPart oPPOne, PurchasedPart oPPTwo, bool isStock)
        {
            // Lines match when they have the same part number and are both cancelled or both not
            // cancelled, a trimmed description match (skipped for stock), and the same LineItemID.
            if ((oPPOne.PartNumber == oPPTwo.PartNumber)
                && (!(oPPOne.Status == PurchasedPartStatusEnum.Cancelled ^ oPPTwo.Status == PurchasedPartStatusEnum.Cancelled)))
            {
                //for inventory parts, it doesn't matter if the description is different
                //because we are not typeing any descriptions in. If we have a description
                //and now we see it has gone to inventory, older descriptions go away
                if (oPPOne.Description.Trim() == oPPTwo.Description.Trim() || isStock == true)
                {
                    //must have same line item
                    if (oPPOne.LineItemID == oPPTwo.LineItemID)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        //this will fix the ordering for us if it has to be redone
        public static void FixOrdering(bool isOrdered, PurchasedPart oPPInsert, int iNewOrder)
        {
            // Does nothing when the existing order values are kept; otherwise it sets the new
            // order value and marks the line as in proper order.
            if (isOrdered == false)
            {
                oPPInsert.PurchasedPartOrder = iNewOrder;
                oPPInsert.IsInProperOrder = true;
            }
        }
        
        public static void SetupPurchasedPartGroup(PurchasedPart oPurchasedPartGroup, PurchasedPart oPurchasedPart)
        {
            // Contains uses the list's equality, so the same line is never added twice to its own
            // group.
            if (oPurchasedPartGroup.PurchasedPartGroupParts.Contains(oPurchasedPart) == false)
            {
                oPurchasedPartGroup.PurchasedPartGroupParts.Add(oPurchasedPart);
            }
        }

        // this will add quantity to parts that are the same
        // part number, vendor

        public static ArrayList CombineIdenticalPurchasedPartsForBrarerel(ArrayList alPurchasedParts)
        {
            // Rows are lists: index 2 is the part number, index 4 the vendor, and index 1 the
            // quantity, which is summed as an integer.
            ArrayList alRetList = new ArrayList();
            bool bFound = false;
            foreach (ArrayList alRow in alPurchasedParts)
            {
                bFound = false;
                foreach (ArrayList alTestRow in alRetList)
                {
                    if (Convert.ToString(alTestRow[2]).Trim() == Convert.ToString(alRow[2]).Trim() &&  //part number
                        Convert.ToString(alTestRow[4]).Trim() == Convert.ToString(alRow[4]).Trim())    //vendor
                    {
                        alTestRow[1] = Convert.ToInt32(alTestRow[1]) + Convert.ToInt32(alRow[1]);
                        bFound = true;
                    }
                }
                if (bFound == false)
                {
                    // The first row for each part and vendor is copied as a shallow copy, so
                    // adding quantities never changes the caller's row.
                    ArrayList alRowInsert = new ArrayList();
                    for (int iTmp = 0; iTmp < alRow.Count; iTmp++)
                    {
                        alRowInsert.Add(alRow[iTmp]);
                    }
                    alRetList.Add(alRowInsert);
                }
            }
            return alRetList;
        }

        

        //////////////////////////////////////////////////
        // Inventory UOMs
        //////////////////////////////////////////////////
        public static double CalculateOrderedQuantity(double OrderedQuantity, double QuantityToBeReceived,
            double PreviousQuantityReceived, PurchasedPartStatusEnum PurchaseOrderStatus,
            PurchasedPartStatusEnum OldPurchaseStatus, double ConversionFactor, PurchasedPartStatusEnum PurchasedPartStatus)
        {
            
            // Returns the signed stock change in inventory units: the change in purchase units
            // times ConversionFactor. Lines already fully received only change when a negative
            // receipt brings them back below the ordered amount.
            double dRetVal = 0;
            //there is no retval if we are cancelled if this is received before, just an update
            //act like we are open..this is essentially a check for ectra creation just
            //for the update because we did an update receive

            if (PreviousQuantityReceived < OrderedQuantity)
            {
                if (QuantityToBeReceived > 0)
                {
                    if (QuantityToBeReceived + PreviousQuantityReceived >= OrderedQuantity)
                    {
                        // A receipt that fills or passes the order is capped at what was still
                        // outstanding. Example: ordered 10, 6 received before, 5 now, factor 12
                        // gives -(4*12) = -48.
                        dRetVal = -(OrderedQuantity - PreviousQuantityReceived) * ConversionFactor;
                    }
                    else if (PurchaseOrderStatus == PurchasedPartStatusEnum.Received)
                    {
                        // Closing a line as Received on a short receipt takes off the whole
                        // outstanding amount, not just this receipt. Example: 10 ordered, 2
                        // before, 3 now, factor 1 gives -8.
                        dRetVal = -((OrderedQuantity - PreviousQuantityReceived) * ConversionFactor);
                    }
                    else if (OldPurchaseStatus == PurchasedPartStatusEnum.Received)
                    {
                        // Reopening a line that was Received puts the still-unreceived amount back
                        // with a positive sign.
                        dRetVal = (OrderedQuantity - QuantityToBeReceived - PreviousQuantityReceived) * ConversionFactor;
                    }
                    else
                    {
                        dRetVal = -(QuantityToBeReceived * ConversionFactor);
                    }
                }
                else
                {
                    // With nothing received now, a Received or Cancelled line takes off the whole
                    // outstanding amount.
                    if (PurchaseOrderStatus == PurchasedPartStatusEnum.Received ||
                        PurchasedPartStatus == PurchasedPartStatusEnum.Cancelled)
                    {
                        dRetVal = -((OrderedQuantity - QuantityToBeReceived - PreviousQuantityReceived) * ConversionFactor);
                    }
                    else if (OldPurchaseStatus == PurchasedPartStatusEnum.Received)
                    {
                        dRetVal = (OrderedQuantity - QuantityToBeReceived - PreviousQuantityReceived) * ConversionFactor;
                    }
                    else
                    {
                        dRetVal = -(QuantityToBeReceived * ConversionFactor);
                    }
                }
            }
            else
            {
                if (QuantityToBeReceived < 0 &&
                    (QuantityToBeReceived + PreviousQuantityReceived) < OrderedQuantity &&
                    PurchaseOrderStatus != PurchasedPartStatusEnum.Received)
                {
                    // A negative receipt on a fully received line puts back the outstanding amount
                    // minus the negative quantity. Example: 10 ordered, 10 before, -2 now gives
                    // (10-10+2)*factor.
                    dRetVal = (OrderedQuantity - PreviousQuantityReceived - QuantityToBeReceived) * ConversionFactor;
                }
            }
            return dRetVal;
        }

    }
}
