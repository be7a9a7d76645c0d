namespace TormeVex.PKConformanceRules
{
    public partial class PKEnvironment
    {
        public PKEnvironment()
        {
        }

        /// <summary>The environment of a brand's PK database and images folder (the configurator's rule runs).</summary>
        public PKEnvironment(string ParadigmPlusConnectionString, string PKImagesPath)
        {
            this.ParadigmPlusConnectionString = ParadigmPlusConnectionString;
            this.PKImagesPath = PKImagesPath;
        }
    }
}
