/*
 * Enumerations with explicit integer values for price types and for the kinds of detail recorded
 * about an update.
 */
namespace ZALDETIA.UpdatePKBusinessLogic
{
    public enum PriceType
    {
        List = 0,
        Manufacturer = 1,
        Dealer = 2,
        Customer = 3,
        TwoStep = 4,
    }

    public enum UpdatePKDetailTypes
    {
        AttributeChange = 0,
        PricingChange = 1,
        Limitation = 2,
        Error = 3,
        PromotionChange = 4,
    }
}
