namespace TormeVex.Preferences
{
    /// <summary>Quoting preference settings shared by the program: whether preference names are also matched untranslated.</summary>
    public static class QuotingPreferences
    {
        public static bool CheckForTranslation { get; set; }
    }
}
