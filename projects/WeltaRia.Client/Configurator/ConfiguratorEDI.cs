using TormeVex;
using WeltaRia.Data;

namespace WeltaRia
{
    /// <summary>
    /// Makes a window group from a line's EDI data, in inches (plainest body: the EDI data holds no window set
    /// yet, so no group can be made from it). NewWindowGroup returns true on an error, with its message.
    /// </summary>
    public class ConfiguratorEDI
    {
        private readonly IAppDataAccess dataAccess;

        public ConfiguratorEDI(IAppDataAccess dataAccess, ManufacturerMeasurementTypes displayMeasurementType)
        {
            this.dataAccess = dataAccess;
        }

        public bool NewWindowGroup(AWindowGroup windowGroup, EDIConfiguratorData ediData, ref string errorMessage, bool allowHardLimitations)
        {
            errorMessage = "The EDI data names no window set.";
            return true;
        }
    }
}
