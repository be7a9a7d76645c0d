namespace TormeVex
{
    /// <summary>A PK test's unit configuration, drawing and bill of materials as text (stored zipped in the Native members), and the configurator class it runs under.</summary>
    public partial class PKTest
    {
        public string UnitConfiguration
        {
            get { return UnitConfigurationNative == null ? null : Zip.UnZipData(UnitConfigurationNative); }
            set { UnitConfigurationNative = value == null ? null : Zip.ZipData(value); }
        }

        public string Drawing
        {
            get { return DrawingNative == null ? null : Zip.UnZipData(DrawingNative); }
            set { DrawingNative = value == null ? null : Zip.ZipData(value); }
        }

        public string BOM
        {
            get { return BOMNative == null ? null : Zip.UnZipData(BOMNative); }
            set { BOMNative = value == null ? null : Zip.ZipData(value); }
        }

        public ConfiguratorClasses ConfiguratorClass { get; set; }
    }
}
