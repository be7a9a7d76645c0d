using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.Data
{
    /// <summary>
    /// Reads the client's local database (its file path) for the brand data access: shipping
    /// branches, lead time codes, deferred conversions and the transformation PK releases, each
    /// from the table of that name. The file is opened by its provider (DBFactory) for each call.
    /// A fresh client database (the Autoloader's blank one) lacks the lead time codes and the
    /// transformation releases: their reads create them when missing, as the local store's own
    /// tables (ZALDETIA.LocalDataAccess's clsDataAccess).
    /// </summary>
    internal static class BrabeRenLocalDataAccess
    {
        private const string cLeadTimeCodesTable = "CREATE TABLE IF NOT EXISTS LeadTimeCodes (Code TEXT, LeadTime INT)";

        internal static Guid GetShippingBranchID(string databasePath, string branchName)
        {
            object value = Scalar(databasePath, null, "SELECT ShippingBranchID FROM ShippingBranches WHERE Name = @Name", "@Name", branchName);
            return DBFactory.GetGUID(DBFactory.GetDataProviderType(databasePath), value);
        }

        internal static string GetShippingBranchName(string databasePath, Guid id)
        {
            object value = Scalar(databasePath, null, "SELECT Name FROM ShippingBranches WHERE ShippingBranchID = @ID", "@ID", id.ToString());
            return value == null || value is DBNull ? string.Empty : value.ToString();
        }

        /// <summary>The lead time of a lead time code; null when the code is not there.</summary>
        internal static LeadTimeCode GetLeadTimeCode(string databasePath, string code)
        {
            object value = Scalar(databasePath, cLeadTimeCodesTable, "SELECT LeadTime FROM LeadTimeCodes WHERE Code = @Code", "@Code", code);
            return value == null || value is DBNull ? null : new LeadTimeCode { Code = code, LeadTime = Convert.ToInt32(value) };
        }

        internal static List<DeferredConversionData> GetDeferredConversionData(string databasePath)
        {
            List<DeferredConversionData> result = new List<DeferredConversionData>();
            Read(databasePath, null, "SELECT ID, Name, Completed FROM DeferredConversions", reader =>
                result.Add(new DeferredConversionData { ID = Convert.ToInt32(reader[0]), Name = reader[1].ToString(), Completed = Convert.ToBoolean(reader[2]) }));
            return result;
        }

        internal static TransformationPKInfoList GetTransformationPKInfoStatic(string databasePath)
        {
            TransformationPKInfoList result = new TransformationPKInfoList();
            Read(databasePath, ZALDETIA.LocalDataAccess.clsDataAccess.cTransformationPKInfoTable, "SELECT PKVersion, BrandID, IsTransformationRelease, DateReleased FROM TransformationPKInfo", reader =>
                result.Add(new TransformationPKInfo
                {
                    PKVersion = Convert.ToInt32(reader[0]),
                    BrandID = Convert.ToInt32(reader[1]),
                    IsTransformationRelease = Convert.ToBoolean(reader[2]),
                    DateReleased = Convert.ToDateTime(reader[3])
                }));
            return result;
        }

        private static object Scalar(string databasePath, string createTable, string sql, string name, object value)
        {
            object result = null;
            Read(databasePath, createTable, sql, reader => result = reader[0], name, value);
            return result;
        }

        private static void Read(string databasePath, string createTable, string sql, Action<IDataReader> row, params object[] parameters)
        {
            DataProviderType providerType = DBFactory.GetDataProviderType(databasePath);
            string connectionString = DBFactory.GetConnectionString(providerType, databasePath, DBFactory.GetPassword(providerType, databasePath));
            using (DbConnection connection = DBFactory.GetConnection(providerType, connectionString))
            {
                connection.Open();
                if (createTable != null)
                {
                    using (DbCommand create = DBFactory.GetCommand(providerType, createTable, connection))
                        create.ExecuteNonQuery();
                }
                using (DbCommand command = DBFactory.GetCommand(providerType, sql, connection))
                {
                    for (int i = 0; i + 1 < parameters.Length; i += 2)
                    {
                        command.Parameters.Add(DBFactory.GetParameter(providerType, (string)parameters[i], parameters[i + 1]));
                    }
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            row(reader);
                        }
                    }
                }
            }
        }
    }

    /// <summary>A lead time code of the client's database and its lead time in days.</summary>
    internal class LeadTimeCode
    {
        public string Code { get; set; }
        public int LeadTime { get; set; }
    }
}
