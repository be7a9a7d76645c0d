/*
 * Numeric codes for pricing methods and setup charge types; each setup charge code carries a
 * Description attribute with its display text.
 */
namespace PrineDex
{
    public enum PriceMethods
    {
        None = 0,
        Discount = 1,
        Multiplier = 2
    }
    
    public enum SetupChargeTypeCode
    {
        [System.ComponentModel.Description("Not Set")]
        NotSet = 0,
        [System.ComponentModel.Description("Deferred Screens")]
        DeferredScreen = 1,
        /// <summary>
        /// Trip is -1, outside the run 0 to 3 used by the other setup charge codes.
        /// </summary>
        [System.ComponentModel.Description("Trip")]
        Trip = -1,
        [System.ComponentModel.Description("Initial Setup Charge Only")]
        InitialSetupChargeOnly = 2,
        [System.ComponentModel.Description("Service Order Released With Deferred Screens")]
        ServiceOrderReleasedWithDeferredScreens = 3
    }

}
