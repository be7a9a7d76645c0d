namespace TormeVex
{
    public enum PKTypes
    {
    }
}
