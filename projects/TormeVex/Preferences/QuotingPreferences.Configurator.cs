namespace TormeVex.Preferences
{
    public partial class QuotingPreferences
    {
        /// <summary>The name of the grille type (or, not asked for the type, the grille pattern) preference; the model holds no translation of it, so the name itself.</summary>
        public static string TryGetTranslatedGrilleTypeOrPatternName(bool grilleType)
        {
            return grilleType ? "Grille Type" : "Grille Pattern";
        }
    }
}
