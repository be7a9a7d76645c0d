using TormeVex.Quotation;

namespace ZALDETIA.CallOldParadigm
{
    public static partial class ManagedAccessoryHelpers
    {
        /// <summary>Hands the quote's managed accessories to each of its line item masters (the test harness, after its accessories window).</summary>
        public static void SetMangedAccessories(clsQuotation quote)
        {
            foreach (clsLineItemMaster lineItemMaster in quote.LineItemMasters)
                SetMangedAccessories(lineItemMaster, quote.ManagedAccessories, quote);
        }
    }
}
