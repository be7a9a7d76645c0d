using System;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the configurator bridge (ZALDETIA.CallOldParadigm's CallConfigurator) reads.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The unit system the manufacturer's data is kept in.</summary>
        public ManufacturerMeasurementTypes BackendType { get; private set; }

        /// <summary>A folder to load configurators from instead of their installed one, when debugging.</summary>
        public string DebugAppPath { get; private set; } = string.Empty;

        public bool EditServiceLinesWithOriginalPK { get; private set; }

        public bool ForceUpdatePKUponLIModification { get; private set; }

        public bool RunConfiguratorAfterShippingChanges { get; private set; }

        public bool ServiceOrdersSkipPKUpdate { get; private set; }

        private void ProcessCallConfiguratorSetting(string Name, string sValue, bool bValue)
        {
            switch (Name)
            {
                case "BackendType":
                    ManufacturerMeasurementTypes backendType;
                    if (Enum.TryParse(sValue, out backendType))
                        BackendType = backendType;
                    break;
                case "DebugAppPath": DebugAppPath = sValue; break;
                case "EditServiceLinesWithOriginalPK": EditServiceLinesWithOriginalPK = bValue; break;
                case "ForceUpdatePKUponLIModification": ForceUpdatePKUponLIModification = bValue; break;
                case "RunConfiguratorAfterShippingChanges": RunConfiguratorAfterShippingChanges = bValue; break;
                case "ServiceOrdersSkipPKUpdate": ServiceOrdersSkipPKUpdate = bValue; break;
                default: ProcessStockUnitSetting(Name, sValue, bValue); break;
            }
        }

        /// <summary>The settings as text, for a configurator in another AppDomain.</summary>
        public string GetSerialization()
        {
            return ConfiguratorParameterSerialization.ToXml(this);
        }
    }
}
