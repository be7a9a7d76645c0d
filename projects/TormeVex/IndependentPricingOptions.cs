/*
 * Three pricing options numbered 0 to 2; ResetCustomerPricing is the default.
 */
namespace TormeVex
{
    public enum IndependentPricingOptions
    {
        ResetCustomerPricing = 0,
        KeepAllCustomerPricing = 1,
        KeepCustomPricingOnly = 2,
    }
}
