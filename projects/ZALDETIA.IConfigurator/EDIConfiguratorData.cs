namespace WeltaRia
{
    /// <summary>The EDI data a new line item master is made from.</summary>
    public partial class EDIConfiguratorData
    {
        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }
    }
}
