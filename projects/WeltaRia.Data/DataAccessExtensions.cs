/*
 * Extension helpers for provider-aware data access: checking whether a reader's result has a given
 * column, and appending a WITH (NOLOCK) table hint only when the provider allows it.
 * AppendWithNoLock asks SupportsWithNoLock, which defers to IsSqlServer, so a null provider gets
 * the hint as SQL Server does.
 */
using System.Data;
using System.Linq;
using System.Text;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data
{
    static class DataAccessExtensions
    {
        public static bool HasColumn(this IDataReader reader, string columnName)
        {
            // Scans the reader's schema table rows; the name match is exact and case-sensitive, so
            // "id" does not match "ID".
            return reader.GetSchemaTable().Rows.OfType<DataRow>().Any(r => r["ColumnName"].ToString() == columnName);
        }

        public static StringBuilder AppendWithNoLock(this StringBuilder stringBuilder, CommonLibrary.DataProviderType? providerType)
        {
            if (SupportsWithNoLock(providerType))
            {
                stringBuilder.Append($@" WITH (NOLOCK)");
            }
            
            return stringBuilder;
        }

        public static bool SupportsWithNoLock(this CommonLibrary.DataProviderType? providerType)
        {
            return IsSqlServer(providerType);
        }

        public static bool IsSqlServer(this CommonLibrary.DataProviderType? providerType)
        {
            return (providerType == CommonLibrary.DataProviderType.SqlServer ||
                providerType == null /* Default */);
        }
    }
}
