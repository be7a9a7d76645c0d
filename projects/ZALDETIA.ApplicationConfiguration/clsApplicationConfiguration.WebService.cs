namespace ZALDETIA.ApplicationConfiguration
{
    public partial class clsApplicationConfiguration
    {
        /// <summary>
        /// Reads the folder's configuration files again over the settings held (a web service's
        /// configuration when its files change); with ReadAssemblyFolder the files beside this
        /// assembly first.
        /// </summary>
        public void ReInitialize(string ConfigFolder, bool ReadAssemblyFolder)
        {
            if (ReadAssemblyFolder)
            {
                LoadFolder(AssemblyFolder);
            }
            LoadFolder(ConfigFolder);
        }
    }
}
