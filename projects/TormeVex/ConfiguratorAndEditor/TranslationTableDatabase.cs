namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>The database a translation table is kept in.</summary>
    public enum TranslationTableDatabase
    {
        Main,
        Quoting
    }
}
