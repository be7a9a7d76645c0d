/*
 * Holds the line item master, client ID and parent configurator type for a description
 * translation. The other part of this partial class adds the target culture and error message. The
 * XML round trip lets TranslateLineItemDescription take it as a ref string.
 */
using System;
using TormeVex;
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>A line item master whose description the configurator writes in another language.</summary>
    public partial class CallConfiguratorTranslateLineItemDescriptionParams
    {
        public clsLineItemMaster LineItemMaster { get; set; }
        public Guid ClientID { get; set; }
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }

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
