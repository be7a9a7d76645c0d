using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>Favorites are kept on the server; the local store holds none, so any ID gives a favorite with no ID, as the server gives for a missing one.</summary>
        public Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration)
        {
            return new Favorite();
        }
    }
}
