using System.Collections.Generic;
using System.Linq;

namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>The brands of the quote's lines, each once, in line order.</summary>
        public List<int> BrandIDs
        {
            get { return LineItemMasters.Cast<clsLineItemMaster>().Select(line => line.BrandID).Distinct().ToList(); }
        }

        /// <summary>The line's place in the quote; -1 when the quote does not hold it.</summary>
        public int FindLineItemMasterIndex(clsLineItemMaster lineItemMaster)
        {
            return LineItemMasters.IndexOf(lineItemMaster);
        }
    }
}
