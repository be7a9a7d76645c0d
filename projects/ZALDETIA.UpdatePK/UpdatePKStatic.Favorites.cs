using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.UpdatePK
{
    /// <summary>Where the lines an update PK runs on are kept (WeltaRia.FavoritesWindows updates its favorites in the local store).</summary>
    public enum UpdateLocations
    {
        Local,
    }

    /// <summary>The full form of the update PK WeltaRia.FavoritesWindows' favorites window calls.</summary>
    public static partial class UpdatePKStatic
    {
        /// <summary>
        /// Runs the update over the quote's listed lines (all when null), as the short form does: OK when
        /// every line was updated, Abort otherwise. The other settings of this form are not read: nothing
        /// in the tree shows what they do.
        /// </summary>
        public static DialogResult RunUpdatePK(clsQuotation quote, List<Guid> lineItemMasterIDs, clsApplicationObject appObject, AProgrammingPoints programmingPoints,
            bool keepPrices, bool keepCustomerPrices, bool suppressUI, bool useThreadedDialog, bool flag5, bool flag6, bool flag7, bool flag8, bool flag9,
            int lcid, UpdateLocations location, LineItemsOutOfDateReason reason, object context, bool flag10, ref bool repriceAll, bool flag11, bool flag12, bool flag13,
            int uiLcid, IWin32Window owner)
        {
            return RunUpdatePK(quote, lineItemMasterIDs, appObject, programmingPoints, keepPrices, keepCustomerPrices, suppressUI, useThreadedDialog, owner)
                ? DialogResult.OK : DialogResult.Abort;
        }
    }
}
