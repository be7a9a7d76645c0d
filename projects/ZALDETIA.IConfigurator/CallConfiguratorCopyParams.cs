/*
 * Carries a line item master and its copy options to the configurator, and the outcome back.
 * GetSerialization and LoadSerialization turn it into XML and back, so it can cross an AppDomain
 * as the string that UpdateLineItemMasterForCopy takes by ref.
 */
using TormeVex;
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>A line item master updated for a copy, and the outcome.</summary>
    public class CallConfiguratorCopyParams
    {
        public clsLineItemMaster LineItemMaster { get; set; }
        public bool KeepPrices { get; set; }
        public bool KeepCustomerPrices { get; set; }
        public bool UseThreadedDialog { get; set; }
        public bool ForCopy { get; set; }
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }
        public string ErrorMessage { get; set; }

        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
