namespace TormeVex
{
    public enum OrderType
    {
    }
}
