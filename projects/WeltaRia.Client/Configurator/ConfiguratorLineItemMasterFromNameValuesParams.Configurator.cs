using TormeVex.Preferences;
using TormeVex.Quotation;

namespace WeltaRia
{
    public partial class ConfiguratorLineItemMasterFromNameValuesParams
    {
        /// <summary>The line to make (its ID, number and room), and the lines made.</summary>
        public clsLineItemMaster LineItemMaster { get; set; }
        public LineItemMasterList LineItemMasterList { get; set; }
        public bool ShowConfiguratorUI { get; set; }
        /// <summary>The units' name/value pairs to make the line from, and the import's log messages.</summary>
        public FENMEROLineData LineData { get; set; }
        public bool ConfiguratorCalledFromPurchaseView { get; set; }
        /// <summary>Whether the user's preferences changed in the configurator, and the brands' preferences then.</summary>
        public bool UpdatePreferences { get; set; }
        public clsPreferencesList UpdatedPreferences { get; set; }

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
