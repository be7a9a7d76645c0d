namespace PrineDex
{
    /// <summary>Text matching for the release search.</summary>
    public static class StringHelper
    {
        /// <summary>TormeVex's <see cref="TormeVex.StringHelper.WildCardMatch"/>: the whole text against '*' and '?', ignoring case.</summary>
        public static bool WildcardMatch(string text, string pattern)
        {
            return TormeVex.StringHelper.WildCardMatch(text, pattern);
        }
    }
}
