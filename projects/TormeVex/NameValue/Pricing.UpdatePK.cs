using TormeVex.Quotation;

namespace TormeVex.NameValue
{
    public static partial class Pricing
    {
        /// <summary>
        /// Prices the line's discountable line items at the customer's discount (percent) off their customer list price;
        /// user-entered lines only when discountUserEnteredParts.
        /// </summary>
        public static void UpdatePricing(clsLineItemMaster line, float customerDiscount, bool discountUserEnteredParts)
        {
            foreach (clsLineItem item in line.GetAllLineItems())
            {
                bool userEntered = item.ConfiguratorType == ConfiguratorTypes.ManualLineType || item.ConfiguratorType == ConfiguratorTypes.CustomLineItem;
                if (!item.Discountable || item.OverrideCustomerPrice || (userEntered && !discountUserEnteredParts))
                    continue;
                item.CustomerPrice = item.CustomerListPrice * (1 - customerDiscount / 100.0);
                item.CustomerExtendedPrice = item.CustomerPrice * item.Quantity;
            }
        }
    }
}
