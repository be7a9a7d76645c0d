using System;

namespace ValmeVoTypes
{
    /// <summary>One way of turning a base price and the value the user typed into a customer price.</summary>
    public class CustomerPriceModifierOption
    {
        public string Name { get; set; }
        public Func<double, double, double> ModfiyFunc { get; set; }
        public string PrefixSymbol { get; set; }
        public string SuffixSymbol { get; set; }
    }
}
