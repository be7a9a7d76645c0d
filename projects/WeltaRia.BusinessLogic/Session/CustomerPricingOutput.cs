namespace WeltaRia.BusinessLogic
{
    /// <summary>The customer's price of the configuration, as the session shows it.</summary>
    public class CustomerPricingOutput
    {
        /// <summary>The price is still to be determined: the configuration is not complete enough to price.</summary>
        public bool IsTBDPrice { get; set; }
    }
}
