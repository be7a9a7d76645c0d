namespace ZALDETIA.User
{
    /// <summary>The member the scheduler's screens read: the parent branch they start on (0: all branches).</summary>
    public partial class clsUser
    {
        public int ParentBranchDefault { get; set; }
    }
}
