using System.Data.Common;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>What the PK test harness asks of the local store beside CallConfigurator's calls.</summary>
    public partial class clsDataAccess
    {
        /// <summary>The autoloader's DLL lists of the PK versions; created on the first read when missing, as the reports' table.</summary>
        private const string cPKDLLListTable = "CREATE TABLE IF NOT EXISTS PKDLLList (ID INT NOT NULL PRIMARY KEY, ConfiguratorType INT, PKVersion INT, DLLListXML TEXT)";

        /// <summary>
        /// The PK version's DLL list XML as the autoloader keeps it in the local PKDLLList table (one row for a
        /// configurator type and PK version); empty when there is no row or no XML, as the server's form returns.
        /// </summary>
        public string GetPKVersionXML(int ConfiguratorType, int PKVersion)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                {
                    using (DbCommand create = Command(cPKDLLListTable, connection, new object[0]))
                        create.ExecuteNonQuery();
                    using (DbCommand command = Command("SELECT DLLListXML FROM PKDLLList WHERE ConfiguratorType = @ConfiguratorType AND PKVersion = @PKVersion", connection,
                        new object[] { "@ConfiguratorType", ConfiguratorType, "@PKVersion", PKVersion }))
                    using (DbDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read() && !reader.IsDBNull(0))
                            return reader.GetString(0);
                    }
                }
            }
            return string.Empty;
        }
    }
}
