namespace TormeVex.Scheduling
{
    /// <summary>The purchasing status of a line item's bought parts; the server stores it as its number.</summary>
    public enum PurchasedStatus
    {
        NotPurchased = 0,
        Ordered,
        PartiallyReceived,
        Received
    }
}
