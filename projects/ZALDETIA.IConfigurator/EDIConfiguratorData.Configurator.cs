/*
 * Adds the read half of the EDI data's XML round trip; the other part writes it with
 * GetSerialization.
 */
namespace WeltaRia
{
    public partial class EDIConfiguratorData
    {
        /// <summary>Reads back what GetSerialization wrote.</summary>
        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
