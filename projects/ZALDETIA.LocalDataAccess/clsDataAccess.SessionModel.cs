using System.Linq;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>The favorite the local store keeps under the ID (with its line when loadUnitConfiguration is set); a favorite with no ID, as the server gives for a missing one, when it keeps none.</summary>
        public Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration)
        {
            return ReadFavorites("FavoriteID = @FavoriteID", "@FavoriteID", favoriteID, loadUnitConfiguration).FirstOrDefault() ?? new Favorite();
        }
    }
}
