namespace TormeVex
{
    public enum VersionType
    {
    }
}
