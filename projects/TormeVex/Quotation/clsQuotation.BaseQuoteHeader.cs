// Written from ZALDETIA.BaseQuoteHeaderCustomControl's calls (its custom quote header control).
namespace TormeVex.Quotation
{
    /// <summary>The members ZALDETIA.BaseQuoteHeaderCustomControl's custom quote header control reads.</summary>
    public partial class clsQuotation
    {
        /// <summary>Created here and not yet saved; whoever creates the quote sets it.</summary>
        public bool IsNewQuote { get; set; }

        /// <summary>
        /// Lead time has run for every line: no live window and door line that the PK did not generate
        /// still has its lead time at -1 (as GarvaFen's lead time generation judges a line).
        /// </summary>
        public bool LeadTimesComplete()
        {
            foreach (clsLineItemMaster lim in LineItemMasters)
            {
                foreach (clsLineItem li in lim.LineItems)
                {
                    if (li.ConfiguratorType == ConfiguratorTypes.WindowAndDoor && !li.IsPKGenerated && li.LeadTime == -1 && !li.Deleted && li.Canceled != CanceledStatus.Canceled)
                        return false;
                }
            }
            return true;
        }
    }

    public partial class clsLineItemMaster
    {
        /// <summary>The line belongs to a brand (BrandID 0: unbranded).</summary>
        public bool Branded
        {
            get { return BrandID != 0; }
        }
    }
}
