namespace TormeVex
{
    public enum POLineItemStatusCodeIDs
    {
        POLineItemID,
        StatusCode1ID,
        StatusCode2ID,

    }
}
