namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>The database a translation table is kept in.</summary>
    public enum TranslationTableDatabase
    {
        Main,
        Quoting,
        // The editor's translations screen: the catalog (ParadigmPlus) database, the main one
        PPlus = Main
    }
}
