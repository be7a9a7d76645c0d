/*
 * The kinds of entry a quote's history can record, held by HistoryEntry.HistoryAction. No member
 * is given a value, so each one's number is its position: General is 0, ADD is 1, and so on.
 */
namespace TormeVex.Quotation
{
    /// <summary>The kind of entry written to a quote's history.</summary>
    public enum HistoryAction
    {
        General,
        ADD,
        CHANGE,
        WorkflowStarted,
        TaskAdded,
        Copied,
        Deleted,
        Accepted,
        HeaderModified,
        Created,
        Modified,
        Added,
        LineItemQuantityChange,
        AllLinesCanceled,
        LineItemAdded,
        LineItemCanceled,
        LineItemCreated,
        UpdateMisc,
        LineItemMasterBOMRegenerated,
        LineItemMasterVerificationHoldCompleted,
        ChangeProductCode,
        StatusChanged,
        Update,
        Canceled,
        RestoreQuoteFromArchive,
        MarkedDelayedReleaseItemsReadyForRelease,
        HistCommentAction
    }
}
