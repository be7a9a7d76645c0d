using System.Text.RegularExpressions;

namespace PrineDex
{
    /// <summary>Text matching for the release search.</summary>
    public static class StringHelper
    {
        /// <summary>
        /// True when the whole text matches the pattern, ignoring case: '*' stands for any run of
        /// characters, '?' for one. A null text matches nothing.
        /// </summary>
        public static bool WildcardMatch(string text, string pattern)
        {
            if (text == null || pattern == null)
                return false;
            string regex = "^" + Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
            return Regex.IsMatch(text, regex, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }
    }
}
