namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>The name of the favorite this line was saved as (WeltaRia.FavoritesWindows's favorites window sets it).</summary>
        public string MyFavoriteName { get; set; }
    }
}
