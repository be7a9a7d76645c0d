namespace TormeVex
{
    public class ArchiveApplicationError
    {
    }
}
