using System;
using System.Collections.Generic;
using System.Linq;

namespace TormeVex
{
    /// <summary>SQL text and connection string helpers.</summary>
    public static partial class SQLHelper
    {
        /// <summary>The text without single quotes, to stand inside a SQL string literal.</summary>
        public static string MakeSQLStatementSafeNoQuotes(string Text)
        {
            return Text == null ? string.Empty : Text.Replace("'", string.Empty);
        }

        /// <summary>
        /// The search text for a LIKE or = comparison: the user's * becomes SQL's %, SQL's own
        /// wildcards (%, _) are kept, and single quotes are doubled.
        /// </summary>
        public static string MakeSQLStatementForWCSearchWithSQLWCSupport(string SearchText)
        {
            return MakeSQLStatementForWildCardSearch(MakeSQLStatementSafeQuotesAllowed(SearchText));
        }

        /// <summary>
        /// The value of a field of a connection string ("database" in "Server=a;Database=b" gives
        /// "b"), matched without regard to case; an empty string when the field is absent.
        /// </summary>
        public static string GetConnectionStringField(string ConnectionString, string FieldName)
        {
            foreach (string part in ConnectionString.Split(';'))
            {
                int equals = part.IndexOf('=');
                if (equals > 0 && string.Equals(part.Substring(0, equals).Trim(), FieldName, StringComparison.OrdinalIgnoreCase))
                {
                    return part.Substring(equals + 1).Trim();
                }
            }
            return string.Empty;
        }

        /// <summary>A SQL Server expression that is 1 when the column exists in the table, else 0.</summary>
        public static string GetDoesColumnExistAsBitQueryText(string Schema, string Table, string Column)
        {
            return "CASE WHEN COL_LENGTH('" + Schema + "." + Table + "', '" + Column + "') IS NULL THEN 0 ELSE 1 END";
        }

        /// <summary>The text with each single quote doubled, to stand inside a SQL string literal.</summary>
        public static string MakeSQLStatementSafeQuotesAllowed(string Text)
        {
            return Text == null ? string.Empty : Text.Replace("'", "''");
        }

        /// <summary>Whether the search text holds a wildcard (* or %), so it needs LIKE rather than =.</summary>
        public static bool NeedsLikeClause(string SearchText)
        {
            return SearchText != null && SearchText.IndexOfAny(new[] { '*', '%' }) >= 0;
        }

        /// <summary>The search text with the user's * wildcard turned into SQL's %.</summary>
        public static string MakeSQLStatementForWildCardSearch(string SearchText)
        {
            return SearchText == null ? string.Empty : SearchText.Replace('*', '%');
        }

        /// <summary>
        /// A full-text CONTAINS condition on the column that every word of the search text starts a
        /// word of ("red door" gives CONTAINS(col, '"red*" AND "door*"')).
        /// </summary>
        public static string MakeSQLStatementForFullTextWildCardSearch(string SearchText, string Column)
        {
            List<string> words = new List<string>();
            foreach (string word in (SearchText ?? string.Empty).Split((char[])null, StringSplitOptions.RemoveEmptyEntries))
            {
                string term = MakeSQLStatementSafeQuotesAllowed(word.Replace("\"", string.Empty).Replace("*", string.Empty));
                if (term.Length > 0)
                {
                    words.Add("\"" + term + "*\"");
                }
            }
            return "CONTAINS(" + Column + ", '" + string.Join(" AND ", words) + "')";
        }

        /// <summary>An IN clause of the numbers ("IN (1,2)"); an empty list gives "IN (NULL)", which matches nothing.</summary>
        public static string BuildInStatement(IEnumerable<int> Values)
        {
            return BuildInStatement(Values.Select(nValue => nValue.ToString()));
        }

        /// <summary>An IN clause of the GUIDs as quoted literals; an empty list matches nothing.</summary>
        public static string BuildInStatement(IEnumerable<Guid> Values)
        {
            return BuildInStatement(Values.Select(guidValue => "'" + guidValue.ToString() + "'"));
        }

        private static string BuildInStatement(IEnumerable<string> Literals)
        {
            string sList = string.Join(",", Literals);
            return "IN (" + (sList.Length > 0 ? sList : "NULL") + ")";
        }

        /// <summary>The earliest date a SQL Server smalldatetime holds (1 January 1900); a date not
        /// after it stands for no date.</summary>
        public static DateTime GetMinSmallDateTime()
        {
            return new DateTime(1900, 1, 1);
        }
    }
}
