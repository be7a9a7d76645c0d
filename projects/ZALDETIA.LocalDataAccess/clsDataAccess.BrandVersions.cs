using System;
using System.Data.Common;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The brands of each PK version on this machine, which the autoloader keeps in the local database's BrandVersions table.</summary>
    public partial class clsDataAccess
    {
        public int GetPublishVersion(int brandID, int pkVersion)
        {
            using (DbConnection connection = GetDBConnection())
            using (DbCommand command = Command("SELECT PublishVersion FROM BrandVersions WHERE BrandID = @BrandID AND PKVersion = @PKVersion AND PublishVersion IS NOT NULL",
                connection, new object[] { "@BrandID", brandID, "@PKVersion", pkVersion }))
            {
                object version = command.ExecuteScalar();
                return version == null ? -1 : Convert.ToInt32(version);
            }
        }
    }
}
