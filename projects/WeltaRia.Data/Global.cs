/*
 * Provides small data-access helpers: a check for whether a reader has a named column, a SQL
 * Server lock hint added to query text, and debug tracing that runs only under certain
 * configuration settings. AddDebugTrace opens an indented trace block and EndDebugTrace closes it,
 * so calls are meant to be paired. All three trace methods apply the same configuration check, so
 * a block opened under one setting is closed only if that setting still holds. SendDebugObject
 * logs inside such a block.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Text;
using System.Data.Sql;
using System.Linq;

using TormeVex.Translator;
using TormeVex;
using ZALDETIA.Services.Data;
using ZALDETIA.Services.Utility;
using ZALDETIA.Services.DataAccess;
using ZALDETIA.Services.Items.Settings.Models;
using Comm = ZALDETIA.Services.Common;
using S = ZALDETIA.Services.Utility;
using WeltaRia.Data.Mappers;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        internal delegate object GetWindowSet(int WSID, bool checkProductFilters);
    }

    internal static class DataAccessExtensions
    {
        public static bool HasColumn(this IDataReader reader, string columnName)
        {
            // Compares each schema row's ColumnName using case-sensitive ordinal equality, so "Id"
            // does not match "ID".
            return reader.GetSchemaTable().Rows.OfType<DataRow>().Any(r => r["ColumnName"].ToString() == columnName);
        }

        public static StringBuilder AppendWithNoLock(this StringBuilder stringBuilder, DataProviderType? providerType)
        {
            // Appends nothing for other providers and returns the same builder, so calls can be
            // chained.
            if (providerType.SupportsWithNoLock())
            {
                stringBuilder.Append(" WITH (NOLOCK)");
            }
            return stringBuilder;
        }

        public static bool SupportsWithNoLock(this DataProviderType? providerType) => providerType.IsSqlServer();

        /// <summary>
        /// A null provider counts as SQL Server, so an unset provider still gets the NOLOCK hint.
        /// </summary>
        public static bool IsSqlServer(this DataProviderType? providerType) => !providerType.HasValue || providerType == DataProviderType.SQLServer;
    }    

public class DataAccessTraceHelper
    {
        public DataAccessTraceHelper()
        {
        }

        /// <summary>
        /// The compiler fills Name with the calling member's name, so the trace header is the
        /// prefix followed by the caller, for example "Load: " plus "GetItems". Tracing happens
        /// only when AppConfig is non-null, Trace is on and the level is Debug.
        /// </summary>
        public static void AddDebugTrace(ParadigmPlusAppConfig AppConfig, string prefix, [System.Runtime.CompilerServices.CallerMemberName] string Name = "")
        {
            if ((AppConfig != null) && AppConfig.Trace && (AppConfig.TraceLevel == TraceLevels.Debug))
            {
                TraceTool.TTrace.Debug.Indent(prefix + Name);
                if (AppConfig.TraceShowCaller)
                {
                    TraceTool.TTrace.Debug.SendCaller("Caller", 2);
                }

                if (AppConfig.TraceShowStack)
                {
                    TraceTool.TTrace.Debug.SendStack("Stack", 2);
                }
            }
        }

        public static void SendDebugObject(ParadigmPlusAppConfig AppConfig, string Message, object data)
        {
            if ((AppConfig != null) && AppConfig.Trace && (AppConfig.TraceLevel == TraceLevels.Debug))
                TraceTool.TTrace.Debug.SendObject(Message, data);
        }

        public static void EndDebugTrace(ParadigmPlusAppConfig AppConfig)
        {
            if ((AppConfig != null) && AppConfig.Trace && (AppConfig.TraceLevel == TraceLevels.Debug))
            {
                TraceTool.TTrace.Debug.UnIndent("End");
            }
        }      
    }
}
