namespace ZALDETIA.User
{
    /// <summary>The member the scheduler's screens read: the parent branch they start on (0: all branches).</summary>
    public partial class clsUser
    {
        public int ParentBranchDefault { get; set; }
        /// <summary>The parent branch IDs the user may work on (the purchase order editor offers only these for stock orders).</summary>
        public System.Collections.Generic.List<int> ParentBranchList { get; set; } = new System.Collections.Generic.List<int>();
    }
}
