namespace PrineDex
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Flags for when the logic is complete when a delayed release order is put on credit hold
    /// </summary>
    [Flags]
    public enum DelayedReleaseQuoteCompletedFlag
    {
        None = 0,
        DeferredScreen = 0x1,
        FieldInstall = 0x2,
        WasReleasedDuringDelayedInstallationRelease = 0x4,
        AddScreensWhenDelayedReleaseScheduled = 0x8,
        DRDoorsCompleted = 0x10,
        DRFinishedGoodsCompleted = 0x20,
    }

    /// <summary>
    /// Each value is a separate bit, so a quote can carry several types at once, for example Prepay
    /// | DelayedOrder = 5.
    /// </summary>
    [Flags]
    public enum WFQType
    {
        None = 0,
        Prepay = 0x1,
        SuperService = 0x2,
        DelayedOrder = 0x4
    }

    /// <summary>
    /// Only members marked with EnumMember are serialized under this data contract namespace.
    /// </summary>
    [DataContract(Namespace = "http://vendor.example/types")]
    public enum RecurrenceType
    {
        [EnumMember]
        Weekly = 0,
        [EnumMember]
        BiWeekly = 1
    }

    public enum AuditLogStatus
    {
        Add,
        Update,
        Delete
    }
}
