namespace TormeVex
{
    public class ArchiveLogSearch
    {
    }
}
