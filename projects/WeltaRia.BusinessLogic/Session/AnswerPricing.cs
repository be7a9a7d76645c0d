namespace WeltaRia.BusinessLogic
{
    /// <summary>What choosing an answer would do to the price, as predicted before it is chosen.</summary>
    public class AnswerPricing
    {
        /// <summary>False where no prediction was made (predictive pricing off, or not in the DEC).</summary>
        public bool PricingValid { get; set; }
    }
}
