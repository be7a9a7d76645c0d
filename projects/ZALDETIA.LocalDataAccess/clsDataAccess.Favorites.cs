using System;
using System.Collections.Generic;
using System.Data.Common;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The local copy of the user's favorites (the favorites window), kept under the IDs the server gave them.</summary>
    public partial class clsDataAccess
    {
        private const string cFavoritesTable = "CREATE TABLE IF NOT EXISTS Favorites (FavoriteID INT PRIMARY KEY, UserID GUID, ClientID GUID, BrandID INT, Name TEXT, Description TEXT, LastUpdated DATETIME, " +
            "UnitConfigHashCode TEXT, UnitConfigHashCheckDigit INT, UnitDrawingHashCode TEXT, UnitDrawingHashCheckDigit INT, LineItemMaster TEXT)";

        /// <summary>Writes the favorite under its ID, replacing the copy held before.</summary>
        public bool SaveFavorite(Favorite favorite)
        {
            lock (m_oLockObject)
            {
                Execute("INSERT OR REPLACE INTO Favorites (FavoriteID, UserID, ClientID, BrandID, Name, Description, LastUpdated, UnitConfigHashCode, UnitConfigHashCheckDigit, UnitDrawingHashCode, UnitDrawingHashCheckDigit, LineItemMaster) " +
                    "VALUES (@FavoriteID, @UserID, @ClientID, @BrandID, @Name, @Description, @LastUpdated, @UnitConfigHashCode, @UnitConfigHashCheckDigit, @UnitDrawingHashCode, @UnitDrawingHashCheckDigit, @LineItemMaster)",
                    "@FavoriteID", favorite.FavoriteID, "@UserID", favorite.UserID, "@ClientID", favorite.ClientID, "@BrandID", favorite.BrandID,
                    "@Name", favorite.Name, "@Description", favorite.Description, "@LastUpdated", favorite.LastUpdatedDate,
                    "@UnitConfigHashCode", favorite.UnitConfigHashCode, "@UnitConfigHashCheckDigit", favorite.UnitConfigHashCheckDigit,
                    "@UnitDrawingHashCode", favorite.UnitDrawingHashCode, "@UnitDrawingHashCheckDigit", favorite.UnitDrawingHashCheckDigit,
                    "@LineItemMaster", favorite.LineItemMaster == null ? null : favorite.LineItemMaster.GetSerialization());
            }
            return true;
        }

        /// <summary>The user's favorites by name, each with its line when loadUnitConfiguration is set (the drawing is kept with the line).</summary>
        public Favorites GetAllUserFavorites(Guid userID, bool loadUnitConfiguration, bool loadUnitDrawing)
        {
            return ReadFavorites("UserID = @UserID ORDER BY Name", "@UserID", userID, loadUnitConfiguration);
        }

        private Favorites ReadFavorites(string where, string name, object value, bool loadUnitConfiguration)
        {
            Favorites favorites = new Favorites();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT * FROM Favorites WHERE " + where, connection, new object[] { name, value }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        Favorite favorite = new Favorite
                        {
                            FavoriteID = Convert.ToInt32(reader["FavoriteID"]),
                            UserID = (Guid)reader["UserID"],
                            ClientID = (Guid)reader["ClientID"],
                            BrandID = Convert.ToInt32(reader["BrandID"]),
                            Name = reader["Name"] as string,
                            Description = reader["Description"] as string,
                            LastUpdatedDate = Convert.ToDateTime(reader["LastUpdated"]),
                            UnitConfigHashCode = reader["UnitConfigHashCode"] as string,
                            UnitConfigHashCheckDigit = Convert.ToInt32(reader["UnitConfigHashCheckDigit"]),
                            UnitDrawingHashCode = reader["UnitDrawingHashCode"] as string,
                            UnitDrawingHashCheckDigit = Convert.ToInt32(reader["UnitDrawingHashCheckDigit"])
                        };
                        if (loadUnitConfiguration && reader["LineItemMaster"] is string line)
                        {
                            favorite.LineItemMaster = new clsLineItemMaster();
                            favorite.LineItemMaster.LoadSerialization(line);
                        }
                        favorites.Add(favorite);
                    }
                }
            }
            return favorites;
        }

        public int GetUserFavoriteCount(Guid userID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT COUNT(*) FROM Favorites WHERE UserID = @UserID", connection, new object[] { "@UserID", userID }))
                {
                    return Convert.ToInt32(command.ExecuteScalar());
                }
            }
        }

        public bool DeleteFavorite(int favoriteID, Guid userID)
        {
            lock (m_oLockObject)
            {
                Execute("DELETE FROM Favorites WHERE FavoriteID = @FavoriteID AND UserID = @UserID", "@FavoriteID", favoriteID, "@UserID", userID);
            }
            return true;
        }

        /// <summary>
        /// The brands the user may configure: null (no restriction) without a brand filter or when the
        /// user has no UsersToBrands rows; else the user's brands. The local store holds no clients'
        /// brands or brand states, so the client and ActiveBrandsOnly are not read.
        /// </summary>
        public List<int> GetBrandsAllowed(BrandFilterType BrandFilter, Guid UserID, Guid? ClientID, bool ActiveBrandsOnly)
        {
            if (BrandFilter == BrandFilterType.NoFilter)
                return null;
            GetUserBrandAccess(UserID, out bool hasAllBrandAccess, out List<int> brandsAllowed);
            return hasAllBrandAccess ? null : brandsAllowed;
        }

        /// <summary>The form the favorites window and the PK test harness call; as with GetAllConfigurators, the local store's released versions are all there is (the flags are not read).</summary>
        public ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK, bool IncludeOtherVendors, bool flag3)
        {
            return GetAllConfigurators(IncludeTestPK);
        }
    }
}
