/*
 * Checks stored script text in eleven database tables for lines that use a forbidden keyword
 * outside a comment. The base rule builds one batched query that returns one result set per table,
 * optionally filtered by the DevelopmentType parameter. It then hands the same reader to
 * BuildMessage once per table, in query order. Each call scans its table's scripts with
 * ScriptRegex, writes a section headed by TableHeaderMessageFormat, counts the failing records and
 * moves the reader to the next result set. Each subclass only sets its keyword pattern and header
 * text in its constructor, and the rule passes when no record in any table matched.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text;
using zaldetia.asicommon.Library;
using WeltaRia;
using TormeVex.PKConformanceRules;
using System.Text.RegularExpressions;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    /// <summary>
    /// Flags script lines that call any of the listed message, progress or input box names.
    /// </summary>
    public class PKScriptsNoMessageBox : PKScriptRegexConformanceRule
    {
        public PKScriptsNoMessageBox()
        {
            // Because nothing follows the alternation, a name also matches at the start of a
            // longer identifier. For example, an uncommented line containing "MessageBoxButtons"
            // is flagged through "MessageBox".
            ScriptRegex = new Regex(RegexStart + @"(MessageBox|MsgBox|ZALDETIABox|ZALDETIAProgressBox|ZALDETIAThreadBox|FormTextBoxMessage|FENMEROInputBox)", RegexOptions);
            TableHeaderMessageFormat = Strings.TableScriptsDisplayMessageBox;
        }
    }

    /// <summary>
    /// Flags lines that name a database connection type. SqlConnection is also in
    /// PKScriptsSupportMixedMode's pattern, so such a line fails both rules when both run.
    /// </summary>
    public class PKScriptsNoDirectDBConnection : PKScriptRegexConformanceRule
    {
        public PKScriptsNoDirectDBConnection()
        {
            ScriptRegex = new Regex(RegexStart + @"(SqlConnection|OleDbConnection|OdbcConnection|SQLiteConnection)", RegexOptions);
            TableHeaderMessageFormat = Strings.TableScriptsConnectToDatabase;
        }
    }

    /// <summary>
    /// Flags lines that name any of the listed mail-sending types.
    /// </summary>
    public class PKScriptsNoEmail : PKScriptRegexConformanceRule
    {
        public PKScriptsNoEmail()
        {
            ScriptRegex = new Regex(RegexStart + @"(SmtpClient|clsEmail|SmtpMail)", RegexOptions);
            TableHeaderMessageFormat = Strings.TableScriptsSendEmail;
        }
    }

    /// <summary>
    /// Flags lines that use threading, async or shared-state constructs.
    /// </summary>
    public class PKScriptsThreadSafe : PKScriptRegexConformanceRule
    {
        public PKScriptsThreadSafe()
        {
            // "Shared " counts only when it is not followed by Function, Sub, an operator form or
            // ReadOnly, each optionally preceded by Shadows. So "Shared Sub Init()" passes while
            // "Shared counter As Integer" is flagged. The trailing spaces in "Await " and
            // "SyncLock " mean the keyword must be followed by a space to match.
            ScriptRegex = new Regex(RegexStart + @"(ThreadStatic" +
                                                @"|CreateThread\(" +
                                                @"|SuspendThread" +
                                                @"|ResumeThread" +
                                                @"|TerminateThread" +
                                                @"|Await " +
                                                @"|Async" +
                                                @"|SyncLock " +
                                                @"|(Shared (?!(Function " +
                                                                    "|Shadows Function " +
                                                                    "|Sub " +
                                                                    "|Shadows Sub " +
                                                                    "|Operator " +
                                                                    "|Shadows Operator " +
                                                                    "|Narrowing Operator " +
                                                                    "|Shadows Narrowing Operator " +
                                                                    "|Widening Operator " +
                                                                    "|Shadows Widening Operator " +
                                                                    "|ReadOnly " +
                                                                    "|Shadows ReadOnly )))|" +
                                                @"Threading|" +
                                                @"AsParallel|" +
                                                @"ThreadManager" +
                                      @")", RegexOptions);
            TableHeaderMessageFormat = Strings.TableScriptsAreNotThreadSafe;
        }
    }
    
    /// <summary>
    /// Flags lines that refer to remote or local data access names or to SqlClient data types.
    /// </summary>
    public class PKScriptsSupportMixedMode : PKScriptRegexConformanceRule
    {
        public PKScriptsSupportMixedMode()
        {
            ScriptRegex = new Regex(RegexStart + @"(RemoteMode|LocalDataAccess|RemoteDataAccess|SqlClient|SqlConnection|SqlCommand|SqlDataReader|SqlDataAdapter|SqlParameter)", RegexOptions);
            TableHeaderMessageFormat = Strings.TableScriptsDisallowMixedMode;
        }
    }

    /// <summary>
    /// ScriptRegex must be set before Conforms reads any script, which each subclass does in its
    /// constructor. The base constructor runs first, so a subclass's header assignment replaces the
    /// generic default.
    /// </summary>
    public class PKScriptRegexConformanceRule : ARunPKConformanceRule
    {
        #region Overriden Method
        /// <summary>
        /// Supplies the connection string that Conforms opens.
        /// </summary>
        public override PKEnvironment Environment {get; set;}
        /// <summary>
        /// Supplies the Parameters dictionary that Conforms reads DevelopmentType from.
        /// </summary>
        public override PKConformanceRule ConformanceRule {get; set;}
        #endregion Overriden Method

        /// <summary>
        /// Every pattern starts at a line break and then consumes characters up to the keyword, as
        /// long as none of them is an apostrophe or '#'. A keyword placed after a comment mark on
        /// its line is therefore skipped, and because '.' does not cross '\n' the keyword must be
        /// on the line that the break opens. For example, "\r\n x = 1 ' MsgBox" does not match,
        /// while "\r\n MsgBox x" does. Each match consumes its own leading break, so one line
        /// yields at most one match.
        /// </summary>
        protected const string RegexStart = @"(\r\n|\r|\n)(?:(?!(\'|#)).)*";

        /// <summary>
        /// IgnoreCase makes "msgbox" and "MSGBOX" match alike, and CultureInvariant keeps case
        /// folding independent of the current culture.
        /// </summary>
        protected readonly RegexOptions RegexOptions = RegexOptions.IgnoreCase | RegexOptions.CultureInvariant;
        public Regex ScriptRegex { get; set; }
        /// <summary>
        /// A composite format filled with the table's display name as its only argument. It is
        /// written once, above the first failing record of a table.
        /// </summary>
        protected string TableHeaderMessageFormat { get; set; }

        public PKScriptRegexConformanceRule()
        {
            TableHeaderMessageFormat = Strings.TableScriptsDoNotConform;
        }

        /// <summary>
        /// Reads DevelopmentType, queries every script table in one batch and sums the failing
        /// records across tables. message is the concatenation of the non-empty table sections in
        /// query order.
        /// </summary>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;
            string parameterVal = string.Empty;
            PKScriptDevelopmentTypes developmentTypeParam = PKScriptDevelopmentTypes.Undetermined;
            // The value must exactly name an enum member, because Enum.IsDefined compares a string
            // case-sensitively. For example, "Custom" filters but "custom" does not. A missing or
            // unknown value leaves Undetermined, which adds no WHERE clause, so every row is
            // checked.
            if ((ConformanceRule.Parameters.TryGetValue("DevelopmentType", out parameterVal) == true)
                && (Enum.IsDefined(typeof(PKScriptDevelopmentTypes), parameterVal) == true))
            {
                developmentTypeParam = (PKScriptDevelopmentTypes)Enum.Parse(typeof(PKScriptDevelopmentTypes), parameterVal);
            }

            // The using blocks dispose the connection and the reader even if a BuildMessage call
            // throws.
            using (var connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();
                // Build Query
                StringBuilder strbQuery = new StringBuilder();
                // Every SELECT returns the same three column names, so BuildMessage can read any
                // result set by name. Tables without a number column return NULL, which
                // BuildMessage leaves out of the output.
                strbQuery.AppendLine("SELECT LibraryNumber = NULL, ID as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.Common WITH (NOLOCK) ");
                // Custom keeps rows whose AllowUpgrade is NULL or 0, Standard keeps only
                // AllowUpgrade = 1, and any other value leaves the table unfiltered. The same
                // branch is repeated for every table below.
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                // Sets the order in which failing records are listed within this table's section.
                strbQuery.AppendLine("ORDER BY ID ");
                // All statements run as one batch, and each SELECT becomes its own result set.
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT GAI AS LibraryNumber, DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.GrilleApp WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY GAI, DisplayName ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT LibraryNumber = NULL, ID as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.GrilleEngine WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY ID ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT GPI AS LibraryNumber, DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.GrillePattern WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY GPI, DisplayName ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT LibraryNumber = NULL, ID as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.Library WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY ID ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT ID AS LibraryNumber, Name as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.Parametrics WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY ID, Name ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT ID AS LibraryNumber, Name as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.PKLibrary WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY ID, Name ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT WindowID AS LibraryNumber, Name as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.Windows WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY WindowID, Name ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT LibraryNumber = NULL, ID as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.WindowGroup WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY ID ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT WindowSetID AS LibraryNumber, DispName as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.WindowSets WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY WindowSetID, DispName ");
                strbQuery.AppendLine();

                strbQuery.AppendLine("SELECT LibraryNumber = NULL, WrapID as DisplayName, Script ");
                strbQuery.AppendLine("FROM dbo.Wrapping WITH (NOLOCK) ");
                if (developmentTypeParam == PKScriptDevelopmentTypes.Custom)
                    strbQuery.AppendLine("WHERE (AllowUpgrade IS NULL OR AllowUpgrade = 0) ");
                else if (developmentTypeParam == PKScriptDevelopmentTypes.Standard)
                    strbQuery.AppendLine("WHERE AllowUpgrade = 1 ");
                strbQuery.AppendLine("ORDER BY WrapID ");

                // The eleven result sets must be read in the same order as the SELECTs were
                // appended. Each BuildMessage call reads one set and advances to the next, so
                // adding or reordering a SELECT needs a matching change to the calls below.
                using (var cmd = new SqlCommand(strbQuery.ToString(), connection))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Common
                    int detailResultCount = 0;
                    // detailResultCount is overwritten by every call, and each table's record
                    // count is added to the running total.
                    message = message + BuildMessage(reader, Strings.Common, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Grille Application
                    message = message + BuildMessage(reader, Strings.GrilleApp, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Grille Engine
                    message = message + BuildMessage(reader, Strings.GrilleEngine, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Grille Pattern
                    message = message + BuildMessage(reader, Strings.GrillePattern, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Library
                    message = message + BuildMessage(reader, Strings.Library, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Parametrics
                    message = message + BuildMessage(reader, Strings.Parametric, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // PKLibrary
                    message = message + BuildMessage(reader, Strings.PKLibrary, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Window
                    message = message + BuildMessage(reader, Strings.Window, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // WindowGroup
                    message = message + BuildMessage(reader, Strings.WindowGroup, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // WindowSet
                    message = message + BuildMessage(reader, Strings.WindowSet, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;

                    // Wrapping
                    message = message + BuildMessage(reader, Strings.Wrapping, out detailResultCount);
                    failedRecordCount = failedRecordCount + detailResultCount;
                }
            }
            // Counts are per record, not per match, so any single flagged line anywhere fails the
            // rule.
            return failedRecordCount == 0;
        }

        /// <summary>
        /// Reads the current result set to its end and then advances the reader, so the next call
        /// starts on the next table. It returns an empty string when no row matched, so a clean
        /// table adds nothing to the message. A script with three flagged lines adds 1 to
        /// failedRecordCount, not 3.
        /// </summary>
        public virtual string BuildMessage(SqlDataReader reader, string tableName, out int failedRecordCount)
        {
            failedRecordCount = 0;
            StringBuilder detailResults = new StringBuilder();

            while (reader.Read())
            {
                // Rows with a NULL script are skipped and never counted.
                if (reader["Script"] != DBNull.Value)
                {
                    string script = Convert.ToString(reader["Script"]);
                    bool anyMatch = false;
                    List<string> matchLocations = new List<string>();

                    // Matches are found left to right without overlap, so the listed lines follow
                    // script order.
                    foreach (Match match in ScriptRegex.Matches(script))
                    {
                        anyMatch = true;
                        // The prefix before match.Index still contains every line break before the
                        // matched line. Removing CR and LF from it measures how many break
                        // characters it had.
                        string fistPartOfScript = script.Substring(0, match.Index).Replace("\r", string.Empty).Replace("\n", string.Empty);
                        // Halving the removed characters counts the CRLF pairs before the match.
                        // Adding 1 covers the break that starts the match and adding 1 more makes
                        // the number 1-based. For example, in "A\r\nB\r\nMsgBox x" the match
                        // starts at index 4, "A\r\nB" has length 4 against 2 for "AB", and (2 / 2)
                        // + 2 = 3.
                        int matchLineNumber = ((script.Substring(0, match.Index).Length - fistPartOfScript.Length) / 2) + 2;
                        // Skips the two characters of the CRLF that opens the match. The line text
                        // then runs to the next CRLF, or to the end of the script; in the example
                        // above it is "MsgBox x".
                        string afterMatch = script.Substring(match.Index + 2);
                        int lineEnd = afterMatch.IndexOf("\r\n");
                        string matchContents = (lineEnd >= 0 ? afterMatch.Substring(0, lineEnd) : afterMatch).Trim();

                        // Every subclass uses this same detail format, filled with the line number
                        // and the trimmed line text.
                        matchLocations.Add(string.Format(Strings.PKScriptThreadSafeResultDetail, matchLineNumber, matchContents));
                    }

                    if (anyMatch)
                    {
                        // The header and its surrounding blank lines are written only before the
                        // first failing record of the table.
                        if (detailResults.Length == 0)
                        {
                            detailResults.AppendLine();
                            detailResults.AppendLine(string.Format(TableHeaderMessageFormat, tableName));
                            detailResults.AppendLine();
                        }
                        // Records from tables that have a number column are prefixed with that
                        // number and a tab. Records from tables that return NULL show only
                        // DisplayName.
                        if (reader["LibraryNumber"] != DBNull.Value)
                            detailResults.Append(Convert.ToString(reader["LibraryNumber"]) + "\t");
                        detailResults.AppendLine(Convert.ToString(reader["DisplayName"]));

                        if (matchLocations.Count > 0)
                        {
                            foreach (string matchLocation in matchLocations)
                            {
                                detailResults.AppendLine("\t" + matchLocation);
                            }
                        }

                        // Counted once per record, however many lines matched.
                        failedRecordCount = failedRecordCount + 1;
                    }
                }
            }
            // Moves the shared reader to the next table's result set. The return value is not
            // used, so after the last set the call simply returns false.
            reader.NextResult();
            return detailResults.ToString();
        }

        /// <summary>
        /// Only the environment-wide overload is supported, and this one always throws.
        /// </summary>
        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }
    }
}
