namespace TormeVex
{
    public enum RapidResponseType
    {
    }
}
