using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.HelperClasses;

namespace ZALDETIA.UpdatePK
{
    /// <summary>Update PK: lines run again through their configurators with the latest product knowledge (BrataTec, ZALDETIA.BaseQuoteHeaderCustomControl).</summary>
    public static partial class UpdatePKStatic
    {
        /// <summary>
        /// Updates the quote's lines whose IDs are listed (all when the list is null) and puts the
        /// updated lines in place of the old ones; false when a line fails (its error is shown
        /// unless suppressUI is set).
        /// </summary>
        public static bool RunUpdatePK(clsQuotation quote, List<Guid> lineItemMasterIDs, clsApplicationObject appObject, AProgrammingPoints programmingPoints,
            bool keepPrices, bool keepCustomerPrices, bool suppressUI, bool useThreadedDialog, IWin32Window owner)
        {
            bool success = true;
            for (int n = 0; n < quote.LineItemMasters.Count; n++)
            {
                clsLineItemMaster line = quote.LineItemMasters[n];
                if (lineItemMasterIDs != null && !lineItemMasterIDs.Contains(line.LineItemMasterID))
                    continue;
                string error = CopyLineHelper.RunConfiguratorForCopyLine(ref line, quote, appObject, programmingPoints, keepPrices, keepCustomerPrices,
                    useThreadedDialog, true, false, owner == null ? (IntPtr?)null : owner.Handle);
                if (error.Length > 0)
                {
                    success = false;
                    if (!suppressUI)
                        MessageBox.Show(owner, error);
                    continue;
                }
                quote.LineItemMasters[n] = line;
            }
            return success;
        }
    }
}
