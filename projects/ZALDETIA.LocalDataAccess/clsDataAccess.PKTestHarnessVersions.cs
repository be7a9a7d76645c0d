using System;
using System.Data;
using System.Data.Common;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>
        /// The configurator's installed versions as the test harness lists them: PKVersion, Version (the version's number,
        /// -1 where the store's Versions table keeps none), VersionID, WorkingPath, PKType and CompiledPKDLLType (null where it keeps none;
        /// the autoloader writes both, as GetVersionInfo reads the latter).
        /// The local store holds released versions only, so the three flags change nothing, as in GetAllConfigurators.
        /// </summary>
        public DataSet GetConfiguratorVersions(Guid ConfiguratorID, bool IncludeTestPK, bool IncludeOtherVendors, bool flag3)
        {
            DataTable table = new DataTable("Versions");
            table.Columns.Add("PKVersion", typeof(int));
            table.Columns.Add("Version", typeof(int));
            table.Columns.Add("VersionID", typeof(Guid));
            table.Columns.Add("WorkingPath", typeof(string));
            table.Columns.Add("PKType", typeof(int));
            table.Columns.Add("CompiledPKDLLType", typeof(int));
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT * FROM Versions WHERE ConfiguratorID = @ConfiguratorID ORDER BY PKVersion DESC", connection, new object[] { "@ConfiguratorID", ConfiguratorID.ToString() }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        DataRow row = table.NewRow();
                        row["PKVersion"] = Convert.ToInt32(reader["PKVersion"]);
                        row["VersionID"] = new Guid(reader["VersionID"].ToString());
                        row["WorkingPath"] = reader["WorkingPath"].ToString();
                        object version = Column(reader, "Version");
                        row["Version"] = version == null ? -1 : Convert.ToInt32(version);
                        object pkType = Column(reader, "PKType");
                        row["PKType"] = pkType == null ? (object)DBNull.Value : Convert.ToInt32(pkType);
                        object compiled = Column(reader, "CompiledPKDLLType");
                        row["CompiledPKDLLType"] = compiled == null ? (object)DBNull.Value : Convert.ToInt32(compiled);
                        table.Rows.Add(row);
                    }
                }
            }
            DataSet versions = new DataSet();
            versions.Tables.Add(table);
            return versions;
        }

        /// <summary>The column's value; null when the row has no such column or it is null.</summary>
        private static object Column(DbDataReader reader, string name)
        {
            for (int i = 0; i < reader.FieldCount; i++)
                if (string.Equals(reader.GetName(i), name, StringComparison.OrdinalIgnoreCase))
                    return reader.IsDBNull(i) ? null : reader[i];
            return null;
        }
    }
}
