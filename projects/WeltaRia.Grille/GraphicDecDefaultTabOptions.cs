/*
 * Tabs that can be chosen as the default tab, numbered contiguously from 0 to 9.
 */
namespace WeltaRia
{
    public enum GraphicDecDefaultTabOptions
    {
        Unit = 0,
        Pricing = 1,
        CustomerPricing = 2,
        Dimensions = 3,
        Description = 4,
        Performance = 5,
        Preferences = 6,
        Promotions = 7,
        CustomTab1 = 8,
        CustomTab2 = 9
    }
}
