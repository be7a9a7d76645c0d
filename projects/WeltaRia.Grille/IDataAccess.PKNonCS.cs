using TormeVex;

namespace WeltaRia.Data
{
    public partial interface IDataAccess
    {
        /// <summary>The unit system the brand's PK data is kept in.</summary>
        ManufacturerMeasurementTypes BackendMeasurementType { get; }

        /// <summary>The unit system the user chose to see sizes in (More >> Options).</summary>
        ManufacturerMeasurementTypes UserMeasurementType { get; }

        /// <summary>The folder of the configurator's images, relative to the program's, which image names are appended to.</summary>
        string ConfiguratorImagesRelativePath { get; set; }
    }
}
