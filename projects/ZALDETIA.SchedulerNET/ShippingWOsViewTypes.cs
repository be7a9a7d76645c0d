namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Different views supported in Shipping WOs
    /// </summary>
    public enum ShippingWOsViewTypes
    { 
        /// <summary>
        /// Values are fixed explicitly, so stored or compared numbers stay valid if members are
        /// reordered.
        /// </summary>
        ViewLocationInfo = 0,
        ViewShippingInfo = 1,
        ViewBoth =        2
    }
}
