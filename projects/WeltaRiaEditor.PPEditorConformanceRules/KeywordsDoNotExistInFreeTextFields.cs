/*
 * Checks every table that has varchar, nvarchar or text columns for values that contain any
 * configured keyword as a whole word, and reports counts per table, column and keyword.
 * ValidateParameters fills DisallowedKeywords from the rule's parameters, and Conforms calls it
 * first and throws when no keyword is found. Conforms reads the schema from INFORMATION_SCHEMA in
 * one batch. It then uses the same connection to select each table's text columns and scan every
 * row, tallying hits in nested dictionaries keyed by table name and by ColumnKeyword. A record
 * counts as failed once however many keywords or columns match, and the rule conforms only when no
 * record fails.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using TormeVex.PKConformanceRules;
using System.Linq;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    /// <summary>
    /// Searches all tables with text fields to find records whose text field includes a specified keyword
    /// </summary>
    public class KeywordsDoNotExistInFreeTextFields : WeltaRia.ARunPKConformanceRule
    {
        #region Construction

        /// <summary>
        /// The keyword list starts empty and is filled only by ValidateParameters, which Conforms
        /// calls before it runs any query.
        /// </summary>
        public KeywordsDoNotExistInFreeTextFields()
        {
            this.DisallowedKeywords = new List<string>();
        }
        #endregion Construction

        #region Properties
        public override TormeVex.PKConformanceRules.PKEnvironment Environment
        {
            get;
            set;
        }

        public override TormeVex.PKConformanceRules.PKConformanceRule ConformanceRule
        {
            get;
            set;
        }

        /// <summary>
        /// List of keywords to be checked against the text fields
        /// </summary>
        private List<string> DisallowedKeywords
        {
            get;
            set;
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// This overload is made to handle "Script rule" PK conformance rules and "Cross Rule" PK conformance rules.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="failedRecordCount"></param>
        /// <returns></returns>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;

            string validateParametersMessage;
            // Validation also loads the keywords. When the list ends up empty,
            // InvalidRuleParameterException is thrown instead of returning false, so a missing
            // keyword parameter never produces a plain non-conforming result.
            if (!this.ValidateParameters(out validateParametersMessage))
            {
                message = validateParametersMessage;
                throw new InvalidRuleParameterException(validateParametersMessage);
            }

            // use a dictionary instead of a data table because the latter is too slow
            Dictionary<string, Dictionary<ColumnKeyword, int>> tableResults = new Dictionary<string, Dictionary<ColumnKeyword, int>>();

            // Each pair is matched with Key as a column name and Value as a table name (see the
            // Contains check in the column loop). These entries therefore skip the column named
            // Script in each listed table.
            List<KeyValuePair<string, string>> keysToExclude = new List<KeyValuePair<string, string>>();

            // Exclude any sub-expressions within the Script table. Purpose is to exclude random generated numbers matching a keyword by veeeery slim chance 
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "Common"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "GrilleApp"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "GrilleEngine"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "GrillePattern"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "GrilleApp"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "Library"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "Parametrics"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "PKLibrary"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "WindowGroup"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "Windows"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "Wrapping"));
            keysToExclude.Add(new KeyValuePair<string, string>("Script", "Workstation"));

            StringBuilder detailsSB = new StringBuilder();
            bool bConforms = false;

            using (SqlConnection dbConn = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                dbConn.Open();

                DataSet tablesAndColumns = new DataSet();
                StringBuilder commText = new StringBuilder();
                // The batch returns two result sets, which Fill loads as Tables[0] (distinct
                // schema and table pairs) and Tables[1] (every matching column with its table).
                // Only these three data types are scanned, so char, nchar and ntext columns are
                // never checked.
                commText.AppendLine("SELECT DISTINCT TABLE_SCHEMA, TABLE_NAME ");
                commText.AppendLine("FROM INFORMATION_SCHEMA.COLUMNS");
                commText.AppendLine("WHERE DATA_TYPE IN ('varchar', 'nvarchar', 'text') ");
                commText.AppendLine("ORDER BY TABLE_NAME ");

                commText.AppendLine("SELECT COLUMN_NAME, TABLE_SCHEMA, TABLE_NAME ");
                commText.AppendLine("FROM INFORMATION_SCHEMA.COLUMNS");
                commText.AppendLine("WHERE DATA_TYPE IN ('varchar', 'nvarchar', 'text') ");
                commText.AppendLine("ORDER BY COLUMN_NAME ");

                using (SqlCommand command = new SqlCommand(commText.ToString(), dbConn))
                {
                    using (SqlDataAdapter tablesAndColumnsDataAdapter = new SqlDataAdapter(command))
                    {
                        tablesAndColumnsDataAdapter.Fill(tablesAndColumns);
                        foreach (DataRow tableRow in tablesAndColumns.Tables[0].Rows)
                        {
                            string tableName = (string)tableRow["TABLE_NAME"];
                            string tableSchema = (string)tableRow["TABLE_SCHEMA"];
                            string columns = null;
                            // The table's columns are pulled from Tables[1] with a
                            // DataTable.Select filter. Single quotes in the names are doubled so
                            // they stay literal inside the filter's quoted strings.
                            System.Data.DataRow[] getColumns = tablesAndColumns.Tables[1].Select("TABLE_SCHEMA = '" + tableSchema.Replace("'", "''") + "' AND TABLE_NAME = '" + tableName.Replace("'", "''") + "'");
                            List<string> selectedColumns = new List<string>();

                            // skip any column-table pairs in the keysToExclude list
                            foreach (DataRow getColumn in getColumns)
                            {
                                string columnName = (string)getColumn["COLUMN_NAME"];

                                // Builds a comma-separated column list, bracket-quoting each name
                                // and doubling any closing bracket, so a column Note]X becomes
                                // [Note]]X]. If every column of a table is excluded, columns stays
                                // null and the table is not queried.
                                if (!keysToExclude.Contains(new KeyValuePair<string, string>(columnName, tableName)))
                                {
                                    if (columns != null)
                                    {
                                        columns += ",";
                                    }

                                    columns += "[" + columnName.Replace("]", "]]") + "]";
                                    selectedColumns.Add(columnName);
                                }
                            }

                            if (columns != null)
                            {
                                // Reuses the same command object, whose schema batch Fill has
                                // already consumed, so only CommandText changes.
                                command.CommandText = "SELECT " + columns + " FROM [" + tableSchema.Replace("]", "]]") + "].[" + tableName.Replace("]", "]]") + "]";
                                SqlDataReader getColumnsReader = command.ExecuteReader();

                                while (getColumnsReader.Read())
                                {
                                    // Set when any field in this row holds a keyword. It makes the
                                    // row a single failed record however many hits it has.
                                    bool recordFailed = false;
                                    for (int i = 0; i < getColumnsReader.FieldCount; i++)
                                    {
                                        string columnName = getColumnsReader.GetName(i);
                                        object value = getColumnsReader[columnName];

                                        // NULL fields are skipped; any other value is converted to
                                        // text and split into words.
                                        if (value != DBNull.Value)
                                        {
                                            // Only these characters separate words, so commas,
                                            // hyphens and quotes stay attached to a word. With
                                            // keyword asap, "call me: ASAP." splits into call, me
                                            // and ASAP and matches, while "asap," does not.
                                            string[] words = Convert.ToString(value).Split(new string[] { " ", "!", ".", "/", "\\", "(", ")", ":", ";", "\r", "\n", "\t" }, StringSplitOptions.RemoveEmptyEntries);
                                            // Created per field, so each keyword is counted at
                                            // most once per field per row. For example, "TEST
                                            // test" adds one, not two, to that column's count for
                                            // keyword TEST.
                                            HashSet<string> foundKeywords = new HashSet<string>();

                                            foreach (string word in words)
                                            {
                                                foreach (string keyword in this.DisallowedKeywords)
                                                {
                                                    // Matching is whole-word and case-insensitive under
                                                    // the invariant culture. HashSet.Add runs only after
                                                    // a match and returns false for a keyword already
                                                    // counted in this field.
                                                    if (word.Equals(keyword, StringComparison.InvariantCultureIgnoreCase) && foundKeywords.Add(keyword))
                                                    {
                                                        ColumnKeyword columnKeyword = new ColumnKeyword(columnName, keyword);

                                                        // Counts are nested first by table name, then by
                                                        // column and keyword. The first hit in a table
                                                        // creates its inner dictionary with a count of 1.
                                                        if(tableResults.ContainsKey(tableName))
                                                        {
                                                            if(tableResults[tableName].ContainsKey(columnKeyword))
                                                            {
                                                                tableResults[tableName][columnKeyword] = tableResults[tableName][columnKeyword] + 1;
                                                            }
                                                            else
                                                            {
                                                                tableResults[tableName].Add(columnKeyword, 1);
                                                            }
                                                        }
                                                        else
                                                        {
                                                            Dictionary<ColumnKeyword, int> columnsResults = new Dictionary<ColumnKeyword, int>();
                                                            columnsResults.Add(columnKeyword, 1);
                                                            tableResults.Add(tableName, columnsResults);
                                                        }

                                                        recordFailed = true;
                                                    }
                                                }
                                            }
                                        }
                                    }

                                    // failedRecordCount counts rows, while the tallies count
                                    // fields. A row that hits in two columns adds 1 here and 1 to
                                    // each column's tally.
                                    if (recordFailed)
                                    {
                                        failedRecordCount += 1;
                                    }
                                }

                                // The reader is disposed before the next table's ExecuteReader,
                                // because SqlClient allows only one open reader per connection
                                // unless Multiple Active Result Sets is enabled.
                                getColumnsReader.Dispose();
                            }
                        }
                    }
                }

                // For each table, writes the table name, a blank line, one sentence per column and
                // keyword pair, and then two blank lines as a separator.
                foreach(string table in tableResults.Keys)
                {
                    detailsSB.AppendLine(table);
                    detailsSB.AppendLine();

                    foreach(KeyValuePair<ColumnKeyword, int> columnsResults in tableResults[table])
                    {
                        int count = columnsResults.Value;

                        // Uses singular wording when the count is exactly 1 and plural wording
                        // otherwise.
                        if(count == 1)
                            detailsSB.AppendLine(Strings.ThereIs + " " + count.ToString() + " " + Strings.RecordThatIncludes + " '" + columnsResults.Key.Keyword + "' " + Strings.InThe + " " + columnsResults.Key.Column + " " + Strings.FieldPeriod);
                        else
                            detailsSB.AppendLine(Strings.ThereAre + " " + count.ToString() + " " + Strings.RecordsThatInclude + " '" + columnsResults.Key.Keyword + "' " + Strings.InThe + " " + columnsResults.Key.Column + " " + Strings.FieldPeriod);
                    }

                    detailsSB.AppendLine();
                    detailsSB.AppendLine();
                }

                // With no failed records the tallies are empty, so the message is an empty string.
                bConforms = (failedRecordCount == 0);
                message = detailsSB.ToString();
            }

            return bConforms;
        }

        /// <summary>
        /// This overload is made to handle the "Check Window Group" PK conformance rule
        /// We use a window group object. We get the components to check this conformance rule. At the time
        /// we construct the plkArgument object, we will only pass in the relevant rule-specific lists
        /// All other lists will be empty.
        /// ConformanceRule object will have reference to the rule object
        /// </summary>
        /// <param name="windowGroup"></param>
        /// <param name="message"></param>
        /// <param name="failedRecordCount"></param>
        /// <returns></returns>
        public override bool Conforms(WeltaRia.AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            // This rule has no window-group form; this overload always throws.
            throw new Exception(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        /// <summary>
        /// Validate the conformance rule's parameters and return true if they are all valid. If not, return false
        /// with a message specifying why not.
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        public override bool ValidateParameters(out string message)
        {
            // Takes ValueForEditing from every parameter whose name begins with Keyword in any
            // case, such as Keyword1 or KEYWORD_B. A value already in the list is not added again,
            // so repeated calls do not duplicate keywords.
            message = string.Empty;

            foreach (var param in this.ConformanceRule.Parameters)
            {
                if (param.Name.StartsWith("Keyword", StringComparison.InvariantCultureIgnoreCase) && !this.DisallowedKeywords.Contains(param.ValueForEditing))
                {
                    this.DisallowedKeywords.Add(param.ValueForEditing);
                }
            }

            // Since the list is never cleared, keywords collected on earlier calls still count
            // here, and validation fails only when none has ever been collected.
            bool success = (this.DisallowedKeywords.Count > 0);

            if (!success)
            {
                message = Strings.ThereMustBeAtLeastOneParameterThatSpecifiesAKeywordToCheck;
            }

            return success;
        }

        #endregion Methods
    }

    /// <summary>
    /// Used as a dictionary key. As a struct it gets value equality over both fields, so two
    /// instances with the same column and keyword (compared ordinally and case-sensitively) find
    /// the same entry.
    /// </summary>
    struct ColumnKeyword
    {
        public string Column;
        public string Keyword;

        public ColumnKeyword(string column, string keyword)
        {
            Column = column;
            Keyword = keyword;
        }
    }
}
