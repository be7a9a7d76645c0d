namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's purchase order editor). A branch a purchase order ships to.</summary>
    public class POBranch
    {
        public int BranchID { get; set; }
        public int ParentBranchID { get; set; }
        public string Name { get; set; } = string.Empty;

        public override string ToString()
        {
            return Name;
        }
    }
}
