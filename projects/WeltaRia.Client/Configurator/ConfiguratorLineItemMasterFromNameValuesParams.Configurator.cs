namespace WeltaRia
{
    public partial class ConfiguratorLineItemMasterFromNameValuesParams : TormeVex.ConfiguratorLineItemMasterParams
    {
        public ConfiguratorLineItemMasterFromNameValuesParams()
        {
        }

        /// <summary>The parameters of the line the pairs make (272 starts from its new line's).</summary>
        public ConfiguratorLineItemMasterFromNameValuesParams(TormeVex.ConfiguratorLineItemMasterParams source)
            : base(source)
        {
        }

        public bool ShowConfiguratorUI { get; set; }
        /// <summary>The units' name/value pairs to make the line from, and the import's log messages.</summary>
        public FENMEROLineData LineData { get; set; }

    }
}
