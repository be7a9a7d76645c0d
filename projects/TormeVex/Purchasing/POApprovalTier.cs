namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's purchase order editor). An approval tier of a user: the largest
    /// order total the user may approve.</summary>
    public class POApprovalTier
    {
        public int POApprovalTierID { get; set; }
        public decimal ApprovalTierAmount { get; set; }
    }
}
