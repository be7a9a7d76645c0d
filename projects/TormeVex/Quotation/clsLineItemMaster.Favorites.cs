namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>The name of the favorite this line was saved as (163's favorites window sets it).</summary>
        public string MyFavoriteName { get; set; }
    }
}
