namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>The database a translation table is kept in.</summary>
    public enum TranslationTableDatabase
    {
        Main,
        Quoting,
        // 239's translations screen: the catalog (ParadigmPlus) database, the main one
        PPlus = Main
    }
}
