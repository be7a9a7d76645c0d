namespace TormeVex
{
    public class TranslationTables
    {
    }
}
