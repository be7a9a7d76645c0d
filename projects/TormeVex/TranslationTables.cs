namespace TormeVex
{
    /// <summary>The central database's tables whose text is translated (by name, as the translation rows name them).</summary>
    public enum TranslationTables
    {
        Stocks,
        Features
    }
}
