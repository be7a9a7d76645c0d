using TormeVex;

namespace ZALDETIA.IDataAccess
{
    public partial interface IDataAccess
    {
        /// <summary>The user's favorite with that ID, its line loaded when asked; a favorite with no ID when there is none.</summary>
        Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration);
    }
}
