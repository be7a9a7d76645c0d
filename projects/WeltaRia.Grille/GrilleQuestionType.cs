namespace WeltaRia
{
    /// <summary>What a grille question asks: the grille application or the grille pattern (the values the PK libraries name).</summary>
    public enum GrilleQuestionType
    {
        GrilleApp,
        GrillePattern
    }
}
