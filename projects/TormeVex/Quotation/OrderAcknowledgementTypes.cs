namespace TormeVex.Quotation
{
    public enum OrderAcknowledgementTypes
    {
        None,

    }
}
