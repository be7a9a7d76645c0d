namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (the discount and landed cost controls and purchase order editor). The purchasing screens' message texts.</summary>
    internal static class Strings
    {
        internal const string PurchaseOrder = "Purchase Order";
        internal const string PleaseCheckTheOverrideCheckBoxToApplyFilters = "Please check the Override check box to apply filters.";
        // The purchase order editor's approval texts ({0}: the order's number).
        internal const string POApprovalTooltip = "Purchase order approved by ";
        internal const string POApprovalWarningMessage = "The purchase order total is above your approval amount. It stays pending until a user with a higher approval amount approves it.";
        internal const string POApprovalEmailSubject = "Purchase order {0} needs approval";
        internal const string POApprovalEmailMessage = "Purchase order {0} is above the approval amount of the user who entered it and needs your approval.";
        internal const string POApprovedOrUnApprovedEmailSubject = "Purchase order {0} approval changed";
        internal const string POApprovedOrUnApprovedEmailMessage = "The approval of purchase order {0} has been changed.";
    }
}
