namespace TormeVex.Scheduling
{
    public partial class Truck
    {
        /// <summary>The branch the trailer belongs to (BranchName is its name), as the trailer editor picks it.</summary>
        public int BranchID { get; set; }
    }
}
