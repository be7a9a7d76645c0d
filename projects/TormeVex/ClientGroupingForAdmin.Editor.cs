namespace TormeVex
{
    public partial class ClientGroupingForAdmin
    {
        /// <summary>The grouping's int ID in the PK database, which the editor's change control logs.</summary>
        public int PKClientGroupID { get; set; }
    }
}
