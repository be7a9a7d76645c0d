/*
 * Ten status names numbered 0 to 9 in order; CANCELLED and Canceled are separate values.
 */
namespace TormeVex.Purchasing
{
    public enum PurchaseOrderStatus
    {
        CANCELLED,
        Canceled,
        Closed,
        OPEN,
        OnApprovalHold,
        PARTIAL,
        PartiallyReceived,
        PostedReadOnly,
        Processed,
        RECEIVED
    }
}
