namespace TormeVex
{
    public partial class Favorite
    {
        /// <summary>The favorite with a copy of its line (the favorites window edits a clone, so a cancelled edit leaves the listed favorite as it was).</summary>
        public Favorite Clone()
        {
            Favorite clone = (Favorite)MemberwiseClone();
            if (LineItemMaster != null)
            {
                clone.LineItemMaster = new Quotation.clsLineItemMaster();
                clone.LineItemMaster.LoadSerialization(LineItemMaster.GetSerialization());
            }
            return clone;
        }

        /// <summary>A new favorite made from this one (the favorites window's Copy: saved as a new favorite, so it has no ID yet).</summary>
        public Favorite Copy()
        {
            Favorite copy = Clone();
            copy.FavoriteID = 0;
            return copy;
        }

        /// <summary>Takes the brand and description of the favorite's line, once the line was configured or updated (in the favorites window).</summary>
        public void UpdateFavorite()
        {
            if (LineItemMaster == null)
                return;
            BrandID = LineItemMaster.BrandID;
            Description = LineItemMaster.Description;
        }
    }
}
