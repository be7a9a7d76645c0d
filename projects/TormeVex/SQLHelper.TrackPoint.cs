namespace TormeVex
{
    public static partial class SQLHelper
    {
        /// <summary>
        /// The text for a quoted LIKE pattern with the user's wildcards kept: single quotes doubled,
        /// * turned into %.
        /// </summary>
        public static string MakeSQLSafeWithWildcards(string Text)
        {
            return MakeSQLStatementForWCSearchWithSQLWCSupport(Text);
        }
    }
}
