/*
 * Pairs an indicator string with a default flag, and formatting the object yields the indicator
 * string itself.
 */
namespace WeltaRia.BusinessLogic
{
    public class VisualIndicator
    {
        /// <summary>
        /// Chains to the two-argument constructor, so IsDefault starts false.
        /// </summary>
        public VisualIndicator(string indicator) : this(indicator, false)
        {
        }

        public VisualIndicator(string indicator, bool isDefault)
        {
            Indicator = indicator;
            IsDefault = isDefault;
        }



        public string Indicator {get; set; }
        public bool IsDefault { get; set; }

        public override string ToString() 
        {         
            return Indicator;
        }
    }
}
