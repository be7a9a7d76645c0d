namespace TormeVex
{
    public class ArchiveDMOAutomationError
    {
    }
}
