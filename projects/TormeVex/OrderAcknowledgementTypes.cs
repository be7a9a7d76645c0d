namespace TormeVex
{
    public enum OrderAcknowledgementTypes
    {
    }
}
