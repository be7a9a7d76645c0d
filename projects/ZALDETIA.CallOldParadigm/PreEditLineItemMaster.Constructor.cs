using System.Collections.Generic;

using TormeVex.Quotation;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Keeps the state of a line before it is edited, so the overridden prices and the service lines
    /// that are taken off the line can be put back once the edit is accepted or cancelled
    /// </summary>
    public class PreEditLineItemMaster
    {
        public clsLineItemMaster OriginalLIM;
        public clsLineItemMaster ClonedOriginalLIM;
        public bool OverriddenDealerPricesRemoved;
        public bool OverriddenCustomerPricesRemoved;
        public List<clsLineItem> ServiceLines;

        /// <summary>
        /// The constructor changes the given line: its service lines are always taken off, and
        /// overridden prices are removed as the flags request. One of the restore methods must be
        /// called afterwards.
        /// </summary>
        public PreEditLineItemMaster(clsLineItemMaster line, bool keepOverrideDealerPrices, bool keepOverrideCustomerPricing)
        {
            this.OriginalLIM = line;
            if (!keepOverrideDealerPrices || !keepOverrideCustomerPricing)
            {
                // The clone is taken only when prices are about to be removed. Otherwise it stays
                // null, and the restore methods read it only when a removed flag is set.
                if (line.HasOverRiddenPrice(false))
                {
                    // Keep a copy of the line so the overridden prices can be restored later
                    this.ClonedOriginalLIM = line.SmartClone(line.Number);
                    if (!keepOverrideDealerPrices)
                    {
                        line.RemoveOverriddenDealerPricing();
                        this.OverriddenDealerPricesRemoved = true;
                    }
                    if (!keepOverrideCustomerPricing)
                    {
                        line.RemoveOverriddenCustomerPricing();
                        this.OverriddenCustomerPricesRemoved = true;
                    }
                }
            }
            // The service lines are taken off while the line is being edited
            this.ServiceLines = line.RemoveServiceLines();
        }

        /// <summary>
        /// Restores the original line and puts copies of the service lines on the updated line
        /// </summary>
        /// <param name="updatedLine"></param>
        public void RestoreOnAcceptEdit(clsLineItemMaster updatedLine)
        {
            // The original line is put back first. The updated line then gets clones, so the two
            // lines never share the same service line objects.
            this.RestoreOnCancelEdit();
            if (this.ServiceLines.Count > 0)
            {
                List<clsLineItem> clonedServiceLines = new List<clsLineItem>();
                foreach (clsLineItem serviceLine in this.ServiceLines)
                {
                    clonedServiceLines.Add(serviceLine.SmartClone(false, false));
                }
                updatedLine.RestoreServiceLines(clonedServiceLines);
            }
        }

        /// <summary>
        /// Puts the service lines and the removed overridden prices back on the original line
        /// </summary>
        public void RestoreOnCancelEdit()
        {
            this.OriginalLIM.RestoreServiceLines(this.ServiceLines);
            if (this.OverriddenDealerPricesRemoved)
            {
                this.OriginalLIM.RestoreOverriddenDealerPricing(this.ClonedOriginalLIM);
            }
            if (this.OverriddenCustomerPricesRemoved)
            {
                this.OriginalLIM.RestoreOverriddenCustomerPricing(this.ClonedOriginalLIM);
            }
        }
    }
}
