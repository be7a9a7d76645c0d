using System;
using System.Collections.Generic;
using System.Data.Common;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// The reports in the local database (TalsaVel's PDF export runs one over each line's data): the
    /// ActiveReports table, with the columns a report reads itself from (TormeVex.ActiveReport).
    /// </summary>
    public partial class clsDataAccess
    {
        private const string cActiveReportsTable = "CREATE TABLE IF NOT EXISTS ActiveReports (ReportID TEXT PRIMARY KEY, Name TEXT, Description TEXT, XMLDefinition TEXT, " +
            "RecordSetPattern TEXT, MultipleQuoteReport INT, ManufacturerOnly INT, SubReport INT, ReportOptionsXml TEXT, LayoutType INT)";

        /// <summary>
        /// Every report, by name (the report run looks its subreports up in them). The clients, user
        /// type and quote kinds are handed to choose by, but the table keeps no client associations
        /// and no given file shows how the others choose, so none is left out.
        /// </summary>
        public ActiveReportList GetAllActiveReports(List<Guid> ClientIDs, bool ManufacturerUser, bool ManufacturerSeeAllReports, List<ReportQuoteNum?> ReportQuoteNumbers)
        {
            return ReadActiveReports("SELECT * FROM ActiveReports ORDER BY Name");
        }

        /// <summary>The report of that name; null when there is none.</summary>
        public ActiveReport GetActiveReport(string Name)
        {
            ActiveReportList reports = ReadActiveReports("SELECT * FROM ActiveReports WHERE Name = @Name", "@Name", Name);
            return reports.Count > 0 ? reports[0] : null;
        }

        private ActiveReportList ReadActiveReports(string sql, params object[] nameValues)
        {
            ActiveReportList reports = new ActiveReportList();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                {
                    using (DbCommand create = Command(cActiveReportsTable, connection, new object[0]))
                        create.ExecuteNonQuery();
                    using (DbCommand command = Command(sql, connection, nameValues))
                    using (DbDataReader reader = command.ExecuteReader())
                    {
                        bool hasClientAssociations;
                        while (reader.Read())
                            reports.Add(new ActiveReport(reader, out hasClientAssociations));
                    }
                }
            }
            return reports;
        }
    }
}
