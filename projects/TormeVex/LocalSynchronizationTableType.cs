namespace TormeVex
{
    public enum LocalSynchronizationTableType
    {
    }
}
