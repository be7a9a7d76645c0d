using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>The released configurators (no test PK), the standard one first.</summary>
        public ConfiguratorStructList GetAllConfigurators()
        {
            return GetAllConfigurators(false);
        }
    }
}
