namespace TormeVex
{
    public static partial class SQLHelper
    {
        /// <summary>
        /// The text for a quoted literal of a data table's filter, LIKE pattern or IN list, with the
        /// user's wildcards kept as typed (* and % are both wildcards there): single quotes doubled.
        /// </summary>
        public static string MakeSQLSafeWithWildcards(string Text)
        {
            return MakeSQLStatementSafeQuotesAllowed(Text);
        }
    }
}
