namespace TormeVex
{
    public partial class ConfiguratorLineItemMasterParams
    {
        public ConfiguratorLineItemMasterParams()
        {
        }

        /// <summary>A copy of the parameters another call was made with (the PK test harness goes on from a name/value import's).</summary>
        public ConfiguratorLineItemMasterParams(ConfiguratorLineItemMasterParams source)
        {
            foreach (System.Reflection.PropertyInfo property in typeof(ConfiguratorLineItemMasterParams).GetProperties())
            {
                if (property.CanRead && property.CanWrite && property.GetIndexParameters().Length == 0)
                    property.SetValue(this, property.GetValue(source, null), null);
            }
        }
    }
}
