using System.Collections.Generic;
using System;
using System.Text.RegularExpressions;
namespace TormeVex
{
    public class StringHelper
    {
        /// <summary>The text with each + (a space as a URL's query encodes it) made a space again.</summary>
        public static string ReplacePlusWithSpace(string text)
        {
            return text == null ? null : text.Replace('+', ' ');
        }

        /// <summary>
        /// True when the whole text matches the pattern, ignoring case: '*' stands for any run of
        /// characters, '?' for one (the rule builder's Like wildcards). A null text matches nothing.
        /// </summary>
        public static bool WildCardMatch(string text, string pattern)
        {
            if (text == null || pattern == null)
                return false;
            string regex = "^" + Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
            return Regex.IsMatch(text, regex, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }

    }
}
