namespace TormeVex.Quotation
{
    /// <summary>The kind of entry written to a quote's history.</summary>
    public enum HistoryAction
    {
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
        HistCommentAction,

        General,
        ADD,
        CHANGE,
        WorkflowStarted,
        TaskAdded
    }
}
