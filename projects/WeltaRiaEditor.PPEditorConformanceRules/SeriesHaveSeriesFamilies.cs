/*
 * Lists every series that has no series family. Conforms runs one query that left-joins Templates
 * rows of Type 1 to SeriesToSeriesFamily and keeps the rows with no match. It writes a header and
 * one tab-indented display name per row, and passes only when no row comes back. The window-group
 * overload is not supported and always throws.
 */
using System;
using System.Data.SqlClient;
using System.Text;

using TormeVex.PKConformanceRules;
using WeltaRia;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    /// <summary>
    /// The SeriesHaveSeriesFamilies class is the custom conformance rule logic for ensuring all the series have a series family.
    /// </summary>
    public class SeriesHaveSeriesFamilies : WeltaRia.ARunPKConformanceRule
    {
        #region PKConformanceRule Properties

        public override TormeVex.PKConformanceRules.PKEnvironment Environment { get; set; }
        public override TormeVex.PKConformanceRules.PKConformanceRule ConformanceRule { get; set; }

        #endregion

        #region PKConformanceRule Overrides

        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;

            StringBuilder sb = new StringBuilder();

            using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();

                StringBuilder sbCommandText = new StringBuilder();
                sbCommandText.AppendLine("SELECT T.DisplayName, STSF.SeriesFamilyID ");
                sbCommandText.AppendLine("FROM Templates T ");
                // The left join keeps every template. Where no mapping row exists, the joined
                // SeriesFamilyID is NULL, and the WHERE clause below uses that to pick unassigned
                // series, so a series with at least one family never appears.
                sbCommandText.AppendLine("LEFT OUTER JOIN SeriesToSeriesFamily STSF ON STSF.SeriesID = T.ID");
                sbCommandText.AppendLine("WHERE STSF.SeriesFamilyID IS NULL AND T.Type = 1 ");
                sbCommandText.AppendLine("ORDER BY T.DisplayName ");

                using (SqlCommand cmd = new SqlCommand(sbCommandText.ToString(), connection))
                {

                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // We only want to print this out when we find a record
                            if (failedRecordCount == 0)
                                sb.AppendLine("The following Series are not assigned to a Series Family:");

                            // ToString on a NULL DisplayName gives DBNull's empty string instead
                            // of throwing, so such a series prints as a bare tab.
                            sb.AppendLine("\t" + dataReader["DisplayName"].ToString());

                            // Incremented after the header check, so the check above sees zero
                            // only on the first row.
                            failedRecordCount++;
                        }
                    }
                }
            }

            // With no failures, message keeps the empty string it was given at the start.
            if (failedRecordCount > 0)
                message = sb.ToString();

            return failedRecordCount == 0;
        }



        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }


        #endregion
    }
}
