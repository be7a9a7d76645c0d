namespace TormeVex
{
    public enum RapidResponseType
    {
        ID,
        Name,

    }
}
