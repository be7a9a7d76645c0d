namespace TormeVex
{
    public enum StatusTypes
    {
    }
}
