using System;
using System.Data.Common;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// The brand and configurator lookups the base quote header makes (written from its calls; the server's are RemoteDataAccessSQL's):
    /// the BrandVersions and Configurators tables of the local database (the brand names as the autoloader's and the server data access's reads take them).
    /// </summary>
    public partial class clsDataAccess
    {
        public string GetBrandName(int ConfiguratorType, int PKVersion, int BrandID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT BrandName FROM BrandVersions WHERE ConfiguratorType = @ConfiguratorType AND PKVersion = @PKVersion AND BrandID = @BrandID",
                    connection, new object[] { "@BrandID", BrandID, "@ConfiguratorType", ConfiguratorType, "@PKVersion", PKVersion }))
                {
                    object oName = command.ExecuteScalar();
                    return oName == null || oName == DBNull.Value ? string.Empty : Convert.ToString(oName);
                }
            }
        }

        public ConfiguratorTypes GetConfiguratorType(Guid ConfiguratorID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT ConfiguratorType FROM Configurators WHERE ConfiguratorID = @ConfiguratorID", connection, new object[] { "@ConfiguratorID", ConfiguratorID.ToString() }))
                {
                    object oType = command.ExecuteScalar();
                    return oType == null || oType == DBNull.Value ? 0 : (ConfiguratorTypes)Convert.ToInt32(oType);
                }
            }
        }
    }
}
