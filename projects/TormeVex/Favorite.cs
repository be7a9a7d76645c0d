/*
 * Holds a favorite's data: its ID, user and client GUIDs, brand, description, name, update date,
 * config and drawing hash codes with check digits, its line item and client name.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class Favorite
    {
        public TormeVex.FavoriteActions UserAction { get; set; }

        /// <summary>
        /// Copy sets this to 0 for a favorite that has not been saved yet.
        /// </summary>
        public int FavoriteID { get; set; }
        public Guid UserID { get; set; }
        public Guid ClientID { get; set; }
        public int BrandID { get; set; }
        public string Description { get; set; }
        public DateTime LastUpdatedDate { get; set; }
        public string Name { get; set; }
        public string UnitConfigHashCode { get; set; }
        public int UnitConfigHashCheckDigit { get; set; }
        public string UnitDrawingHashCode { get; set; }
        public int UnitDrawingHashCheckDigit { get; set; }
        /// <summary>
        /// May be null, and Clone, the serialization methods and UpdateFavorite each check for that
        /// before using it.
        /// </summary>
        public Quotation.clsLineItemMaster LineItemMaster { get; set; }
        public string ClientName { get; set; }

    }
}
