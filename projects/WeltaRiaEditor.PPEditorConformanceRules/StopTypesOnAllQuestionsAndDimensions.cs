/*
 * Finds questions and dimensions whose UnansweredStopType is NULL or not positive, skipping those
 * named in the rule's exclusion parameters. ValidateParameters must run first: it rebuilds
 * ExclusionList from parameters whose names start with ExcludeDimensionQuestion and rejects any
 * other parameter. Conforms then counts grille pattern windows to decide whether grille pattern
 * questions are included, and sends one batch of seven or eight SELECT statements. It calls
 * BuildMessage once per result set, in the same order, and each call adds a per-table section and
 * a failure count. Results are matched only by position, so the SELECT order and the call order
 * must stay in step.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;

using TormeVex.PKConformanceRules;
using WeltaRia;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    public class StopTypesOnAllQuestionsAndDimensions : ARunPKConformanceRule
    {
        /// <summary>
        /// Keys are IDs in the form BuildMessage builds, either Prefix||BackendName or a bare name;
        /// the values repeat the keys, and only ContainsKey is used. The list is null until
        /// ValidateParameters runs, so BuildMessage depends on that call having been made first.
        /// </summary>
        private Dictionary<string, string> ExclusionList;
        #region PKConformanceRule Properties

        public override PKEnvironment Environment { get; set; }
        public override PKConformanceRule ConformanceRule { get; set; }

        #endregion

        #region Private Methods
        /// <summary>
        /// Reads the reader's current result set to the end and then advances to the next one, so
        /// successive calls walk through the batch in order. Each query supplies DisplayName,
        /// BackendName and a third prefix column, which are read by index.
        /// </summary>
        private string BuildMessage(SqlDataReader reader, string tableName, out int failedRecordCount)
        {
            failedRecordCount = 0;
            StringBuilder message = new StringBuilder();
            // We have results
            while (reader.Read())
            {
                // The ID falls back to DisplayName when BackendName is NULL and then takes the
                // third column as a prefix. For example, a Questions row with BackendName Width in
                // group Frame gives Frame||Width, and only an exclusion value of exactly that
                // string, matched case-sensitively, suppresses it.
                string ID = string.Empty;
                if (!reader.IsDBNull(1))
                {
                    ID = reader.GetString(1);
                }
                else
                {
                    ID = reader.GetString(0);
                }
                if (!reader.IsDBNull(2))
                {
                    ID = reader.GetString(2) + "||" + ID;
                }

                if (!this.ExclusionList.ContainsKey(ID))
                {
                    // The header naming the table is written only before the first row that is not
                    // excluded, so a table whose rows are all excluded or absent adds nothing to
                    // the message.
                    if (message.Length == 0)
                    {
                        message.AppendLine();
                        message.AppendLine(String.Format(Strings.TheFollowingTablesDoNotHaveAStopTypeSpecified, tableName));
                        message.AppendLine();
                    }
                    if (ID.Contains("||"))
                    {
                        // Splitting on the '|' character turns Frame||Width into Frame, an empty
                        // string and Width; only the first piece is printed, giving "Frame - "
                        // followed by the display name.
                        string[] strings = ID.Split('|', '|');
                        message.Append(strings[0]);
                        message.Append(" - ");
                    }
                    message.AppendLine(Convert.ToString(reader["DisplayName"]));

                    failedRecordCount++;
                }
            }
            // Moves to the next SELECT's results. The return value is not checked, so after the
            // last result set the call just returns false.
            reader.NextResult();
            return message.ToString();
        }
        #endregion



        #region PKConformanceRule Overrides

        /// <summary>
        /// Method meant for a conformance rule type of global.
        /// </summary>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;

            bool ruleIsValid = false;
            // Starts true, which leaves the grille pattern query out; it becomes false only when
            // the count below finds windows with GPI above 1200. The same flag controls the SQL
            // text and the extra BuildMessage call: a count of 0 gives seven result sets, and a
            // count of 3 gives eight.
            bool grilleAppEngineIsUsed = true;
            string parameterErrorMessage = string.Empty;

            if (!this.ValidateParameters(out parameterErrorMessage))
            {
                throw new InvalidRuleParameterException(parameterErrorMessage);
            }

            using (SqlConnection connection = new SqlConnection(this.Environment.ParadigmPlusConnectionString))
            {
                //check to see if grille pattern engine is being used.
                connection.Open();
                using (SqlCommand cmd = new SqlCommand(@"Select COUNT(WindowID) from GrillePatternToWindow Where GPI > 1200", connection))
                {
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        // We have results
                        if (dataReader.Read())
                        {
                            // COUNT always returns one row, so Read succeeds and a zero count
                            // leaves the flag unchanged.
                            if (!dataReader.IsDBNull(0))
                            {
                                if (dataReader.GetInt32(0) > 0)
                                    grilleAppEngineIsUsed = false;
                            }
                        }
                    }
                }

                StringBuilder sbCommandText = new StringBuilder();

                // Each SELECT returns DisplayName, BackendName and a prefix column, which is
                // either a fixed label or the owning group's BackendName, in the positions
                // BuildMessage reads.
                sbCommandText.AppendLine("SELECT DisplayName, BackendName, N'GrilleApp' ");
                sbCommandText.AppendLine("FROM dbo.GrilleAppQuestion WITH (NOLOCK) ");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName ");
                sbCommandText.AppendLine();
                if (!grilleAppEngineIsUsed)
                {
                    sbCommandText.AppendLine("SELECT DisplayName, BackendName, N'GrillePattern' ");
                    sbCommandText.AppendLine("FROM dbo.GrillePatternQuestion WITH (NOLOCK) ");
                    sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                    sbCommandText.AppendLine("ORDER BY DisplayName ");
                    sbCommandText.AppendLine();
                }
                // Questions and WrappingQuestions take their group's BackendName as the prefix, so
                // exclusions for them look like GroupBackendName||QuestionBackendName. The inner
                // join checks only questions whose GroupID matches a QuestionGroups row.
                sbCommandText.AppendLine("SELECT Questions.DisplayName, Questions.BackendName, QuestionGroups.BackendName ");
                sbCommandText.AppendLine("FROM dbo.Questions WITH (NOLOCK) ");
                sbCommandText.AppendLine("INNER JOIN QuestionGroups ON Questions.GroupID = QuestionGroups.GroupID");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName\t ");
                sbCommandText.AppendLine();
                sbCommandText.AppendLine("SELECT DisplayName, BackendName, N'RoomQuestion'  ");
                sbCommandText.AppendLine("FROM dbo.RoomQuestions WITH (NOLOCK) ");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName\t ");
                sbCommandText.AppendLine();
                sbCommandText.AppendLine("SELECT WrappingQuestions.DisplayName, WrappingQuestions.BackendName, QuestionGroups.BackendName ");
                sbCommandText.AppendLine("FROM dbo.WrappingQuestions WITH (NOLOCK) ");
                sbCommandText.AppendLine("INNER JOIN QuestionGroups ON WrappingQuestions.GroupID = QuestionGroups.GroupID");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName\t ");
                sbCommandText.AppendLine();
                sbCommandText.AppendLine("SELECT DisplayName, BackendName, N'Dimension' ");
                sbCommandText.AppendLine("FROM dbo.Dimensions WITH (NOLOCK) ");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName ");
                sbCommandText.AppendLine();
                sbCommandText.AppendLine("SELECT DisplayName, BackendName, N'Window' ");
                sbCommandText.AppendLine("FROM dbo.WindowDimensions WITH (NOLOCK) ");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName ");
                sbCommandText.AppendLine();
                sbCommandText.AppendLine("SELECT DisplayName, BackendName, N'WindowGroup' ");
                sbCommandText.AppendLine("FROM dbo.WindowGroupDimensions WITH (NOLOCK) ");
                sbCommandText.AppendLine("WHERE (UnansweredStopType IS NULL OR UnansweredStopType <= 0) ");
                sbCommandText.AppendLine("ORDER BY DisplayName ");

                using (SqlCommand cmd = new SqlCommand(sbCommandText.ToString(), connection))
                {
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        int failures;
                        // These calls must follow the SELECT order exactly; each one consumes one
                        // result set and adds its failures to the total.
                        message = message + BuildMessage(dataReader, "Grille App Questions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                        if (!grilleAppEngineIsUsed)
                        {
                            message = message + BuildMessage(dataReader, "Grille Pattern Questions", out failures);
                            failedRecordCount = failedRecordCount + failures;
                        }
                        message = message + BuildMessage(dataReader, "Questions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                        message = message + BuildMessage(dataReader, "Room Questions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                        message = message + BuildMessage(dataReader, "Wrapping Questions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                        message = message + BuildMessage(dataReader, "Dimensions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                        message = message + BuildMessage(dataReader, "Window Dimensions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                        message = message + BuildMessage(dataReader, "Window Group Dimensions", out failures);
                        failedRecordCount = failedRecordCount + failures;
                    }
                }
                ruleIsValid = (failedRecordCount == 0);
            }
            return ruleIsValid;
        }

        /// <summary>
        /// Method meant for a conformance rule type of window group. Stub not in use
        /// </summary>
        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        /// <summary>
        /// Rebuilds ExclusionList from scratch on each call, adding duplicate exclusion values only
        /// once. Any parameter whose name does not start with ExcludeDimensionQuestion adds an
        /// Invalid Parameter line and fails validation, but the loop continues, so every bad name
        /// is reported.
        /// </summary>
        public override bool ValidateParameters(out string message)
        {
            StringBuilder returnMessage = new StringBuilder();
            bool ruleIsValid = true;
            this.ExclusionList = new Dictionary<string, string>();
            foreach (PKConformanceRuleParameter param in ConformanceRule.Parameters)
            {
                if (param.Name.StartsWith("ExcludeDimensionQuestion"))
                {
                    if (!this.ExclusionList.ContainsKey(param.StringValue))
                    {
                        this.ExclusionList.Add(param.StringValue, param.StringValue);
                    }
                }
                else
                {
                    returnMessage.Append("Invalid Parameter: ");
                    returnMessage.AppendLine(param.Name);
                    ruleIsValid = false;
                }
            }
            message = returnMessage.ToString();
            return ruleIsValid;

        }
        #endregion
    }
}
