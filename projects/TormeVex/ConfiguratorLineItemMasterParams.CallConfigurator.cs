namespace TormeVex
{
    public partial class ConfiguratorLineItemMasterParams
    {
        public bool ConfiguratorCalledFromPurchaseView { get; set; }

        public string ErrorMessage { get; set; }

        public string TouchQuoteParametersSerialized { get; set; }

        /// <summary>What the nomenclature PK test found, when one ran.</summary>
        public NomenclaturePKTestResultData NomenclatureTestResults { get; set; }

        /// <summary>Back to a new request's values, so one object serves one configurator call after another.</summary>
        public void Reset()
        {
            foreach (System.Reflection.PropertyInfo property in GetType().GetProperties())
            {
                if (property.CanWrite && property.GetIndexParameters().Length == 0)
                    property.SetValue(this, property.PropertyType.IsValueType ? System.Activator.CreateInstance(property.PropertyType) : null, null);
            }
        }

        public string GetSerialization()
        {
            return ConfiguratorParameterSerialization.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
