using System.Collections.Generic;

namespace ValmeVoTypes
{
    /// <summary>A customer price option: its base price and the chosen way of modifying it.</summary>
    public class CustomerPriceOption
    {
        public string Name { get; set; }
        public CustomerPriceOptionTypes OptionType { get; set; }
        public List<CustomerPriceModifierOption> ModifierOptions { get; set; }
        public CustomerPriceModifierOption SelectedModOption { get; set; }

        /// <summary>The base price modified by the selected modifier with the given value.</summary>
        public double CalcPrice(double basePrice, double modifierValue)
        {
            return SelectedModOption.ModfiyFunc(basePrice, modifierValue);
        }
    }
}
