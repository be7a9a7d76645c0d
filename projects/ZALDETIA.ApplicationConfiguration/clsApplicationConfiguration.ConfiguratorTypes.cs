namespace ZALDETIA.ApplicationConfiguration
{
    public partial class clsApplicationConfiguration
    {
        /// <summary>
        /// The configuration read as the one-argument constructor reads it (the configurator then loads its
        /// serialization over it). The flag is not read: nothing in the tree shows what it changes.
        /// </summary>
        public clsApplicationConfiguration(string ConfigFolder, bool bForConfigurator) : this(ConfigFolder)
        {
        }
    }
}
