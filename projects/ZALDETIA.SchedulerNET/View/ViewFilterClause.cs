using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace ZALDETIA.View
{
    /// <summary>
    /// Evaluates one filter clause of a view column against a row's value: an operator (=, &lt;&gt;,
    /// &lt;, &gt;, &lt;=, &gt;=, LIKE, NOT LIKE, IS NULL) and a literal, quoted or not ("= 'A'", "&gt;= 10",
    /// "LIKE 'AB%'"). Values compare as the column's type, a date by its day.
    /// </summary>
    public static class ViewFilterClause
    {
        private static readonly Regex Clause = new Regex(@"^\s*(NOT\s+LIKE|LIKE|IS|<>|!=|<=|>=|=|<|>)\s*(.*?)\s*$", RegexOptions.IgnoreCase);

        public static bool Matches(string clause, string value, Type columnType)
        {
            Match match = Clause.Match(clause ?? string.Empty);
            // a clause without an operator of its own is a LIKE, as SetAutomaticOperand writes it
            if (!match.Success)
                match = Clause.Match("LIKE " + clause);
            if (!match.Success)
                return true;
            string op = Regex.Replace(match.Groups[1].Value.ToUpperInvariant(), @"\s+", " ");
            string literal = match.Groups[2].Value;
            if (literal.Length >= 2 && literal[0] == '\'' && literal[literal.Length - 1] == '\'')
                literal = literal.Substring(1, literal.Length - 2).Replace("''", "'");
            value = value ?? string.Empty;
            // a date column compares by its day, as GenerateFilterClause converts it (style 101), where LIKE is the day's equality
            DateTime day;
            if (columnType == typeof(DateTime) && DateTime.TryParse(value, out day))
            {
                value = day.Date.ToString();
                op = op == "LIKE" ? "=" : op == "NOT LIKE" ? "<>" : op;
            }

            if (op == "LIKE" || op == "NOT LIKE")
            {
                string pattern = "^" + Regex.Escape(literal).Replace("%", ".*").Replace("_", ".") + "$";
                bool like = Regex.IsMatch(value, pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
                return op == "LIKE" ? like : !like;
            }

            if (op == "IS")
                return value.Length == 0;
            int result = SortByViewColumn.CompareValues(value, literal, columnType);
            switch (op)
            {
                case "=": return result == 0;
                case "<>":
                case "!=": return result != 0;
                case "<": return result < 0;
                case ">": return result > 0;
                case "<=": return result <= 0;
                default: return result >= 0;
            }
        }
    }
}
