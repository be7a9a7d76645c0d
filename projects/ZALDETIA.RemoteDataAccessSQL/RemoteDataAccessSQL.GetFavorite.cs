/*
 * Reads, counts, deletes and synchronizes a user's saved favorites in SQL Server, opening a new
 * connection for each call with the class's connection string and command timeout. GetFavorite
 * turns one reader row into a Favorite and can load its unit configuration. GetAllUserFavorites
 * and GetNewUpdateFavorites feed it rows, then attach drawing data over the same connection once
 * the reader is closed. GetUserSyncFavorites compares a client's local list with the server and
 * returns a single list of favorites, each marked Delete, Update or Add.
 * BuildWhereForGetFavoritesByID writes the dynamic WHERE clause for that comparison and registers
 * its numbered parameters on the command that will run it.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;



using ZALDETIA.IDataAccess;
using TormeVex;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		/// <summary>
		/// Maps the current reader row to a Favorite. FavoriteID, UserID, ClientID, BrandID and
		/// LastUpdated are parsed from their string form with no DBNull check, so a null in any of
		/// them makes the parse throw. Nullable text columns become string.Empty and nullable check
		/// digits become 0. Callers must select every column named here, because the reader indexer
		/// throws for a name that is not in the result.
		/// </summary>
		private Favorite GetFavorite(SqlDataReader oReader, Boolean loadUnitConfiguration)
		{
			Favorite favorite = new Favorite();
			favorite.ClientName = (oReader["ClientName"] != DBNull.Value) ? oReader["ClientName"].ToString() : string.Empty;
			favorite.FavoriteID = Convert.ToInt32(oReader["FavoriteID"].ToString());
			favorite.UserID = new Guid(oReader["UserID"].ToString());
			favorite.ClientID = new Guid(oReader["ClientID"].ToString());
			favorite.BrandID = int.Parse(oReader["BrandID"].ToString());
			favorite.Name = oReader["Name"].ToString();
			favorite.Description = (oReader["Description"] != DBNull.Value) ? oReader["Description"].ToString() : string.Empty;
			favorite.LastUpdatedDate = Convert.ToDateTime(oReader["LastUpdated"].ToString());
			favorite.UnitConfigHashCode = (oReader["UnitConfigHashCode"] != DBNull.Value) ? oReader["UnitConfigHashCode"].ToString() : string.Empty;
			favorite.UnitConfigHashCheckDigit = (oReader["UnitConfigHashCheckDigit"] != DBNull.Value) ? Convert.ToInt32(oReader["UnitConfigHashCheckDigit"]) : 0;
			favorite.UnitDrawingHashCode = (oReader["UnitDrawingHashCode"] != DBNull.Value) ? oReader["UnitDrawingHashCode"].ToString() : string.Empty;
			favorite.UnitDrawingHashCheckDigit = (oReader["UnitDrawingHashCheckDigit"] != DBNull.Value) ? Convert.ToInt32(oReader["UnitDrawingHashCheckDigit"]) : 0;
			// A master is created here only when the Favorite holds none; this default takes the
			// favorite's brand and a quantity of one, and it gives the configuration and drawing
			// loads an object to fill.
			if (favorite.LineItemMaster == null)
			{
				favorite.LineItemMaster = new TormeVex.Quotation.clsLineItemMaster();
				favorite.LineItemMaster.BrandID = favorite.BrandID;
				favorite.LineItemMaster.Quantity = 1.0f;
			}
			// A DBNull check digit was mapped to 0, which passes the > -1 test, so in practice a
			// non-empty hash code and the caller's flag decide whether the configuration is
			// loaded.
			if (loadUnitConfiguration && !string.IsNullOrEmpty(favorite.UnitConfigHashCode) && favorite.UnitConfigHashCheckDigit > -1)
			{
				favorite.LineItemMaster.UnitConfigurationNative = LoadUnitConfigHash(favorite.UnitConfigHashCode, favorite.UnitConfigHashCheckDigit);
			}
			return favorite;
		}

		/// <summary>
		/// Loads every favorite for the user through the GetAllUserFavorites procedure. The two
		/// flags are independent: unit configuration is loaded per row inside GetFavorite, and
		/// drawings are loaded afterwards in a second pass.
		/// </summary>
		public override Favorites GetAllUserFavorites(Guid userID, Boolean loadUnitConfiguration, Boolean LoadUnitDrawing)
		{
			Favorites oFavorites = new Favorites();
			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("GetAllUserFavorites", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@UserID", userID);

					using (IDataReader oReader = cmd.ExecuteReader())
					{
						while (oReader.Read())
						{
							// SqlCommand.ExecuteReader returns a SqlDataReader, so this cast
							// always holds for readers created here.
							Favorite oFavorite = GetFavorite((SqlDataReader)oReader, loadUnitConfiguration);
							oFavorites.Add(oFavorite);
						}
					}
				}
				// Drawings are loaded only after the reader's using block has closed it. The loop
				// reuses conn, and a SqlConnection without multiple active result sets rejects a
				// second command while a reader is still open on it.
				if (LoadUnitDrawing == true)
				{
					foreach (Favorite oFavorite in oFavorites)
					{
						if (!string.IsNullOrEmpty(oFavorite.UnitDrawingHashCode) && oFavorite.UnitDrawingHashCheckDigit > -1)
						{
							oFavorite.LineItemMaster.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(oFavorite.UnitDrawingHashCode, oFavorite.UnitDrawingHashCheckDigit, conn, CommandTimeOut);
						}
					}
				}
			}
			return oFavorites;
		}

		/// <summary>
		/// Returns the first column of the first row only; the break stops after one row. With no
		/// rows the result stays 0. The (int) cast throws if that value is NULL or is not a SQL
		/// int.
		/// </summary>
		public override int GetUserFavoriteCount(Guid userID)
		{
			int recordCount = 0;
			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("GetUserFavoriteCount", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@UserID", userID);
					using (IDataReader oReader = cmd.ExecuteReader())
					{
						while (oReader.Read())
						{
							recordCount = (int)oReader[0];
							break;
						}
					}
				}
			}
			return recordCount;
		}

		/// <summary>
		/// The delete is keyed by favoriteID alone. userID is used only to touch the user's
		/// last-updated mark, after the delete's connection has been disposed. The method returns
		/// true whenever no exception is thrown.
		/// </summary>
		public override Boolean DeleteFavorite(int favoriteID, Guid userID)
		{
			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("DeleteFavorite", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@FavoriteID", favoriteID);
					cmd.ExecuteNonQuery();
				}
			}
			UpdateUserLastUpdated(userID);
			return true;
		}

		/// <summary>
		/// The name counts as unique when the procedure's scalar count is zero or less. The (int)
		/// cast throws if the procedure returns no row or NULL.
		/// </summary>
		public override Boolean IsFavoriteNameUnique(Guid userID, string favroiteName)
		{
			bool isUnique = false;
			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("IsFavoriteNameUnique", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@FavoriteName", favroiteName);
					cmd.Parameters.AddWithValue("@UserID", userID);
					int iCount = (int)cmd.ExecuteScalar();
					if (iCount <= 0)
					{
						isUnique = true;
					}
				}
			}
			return isUnique;
		}

		/// <summary>
		/// Builds the sync list for a client. With an empty local list no query runs and an empty
		/// list is returned, so no Add entries are produced in that case. Otherwise the result
		/// holds deletions first, then updates, then new favorites.
		/// </summary>
		public override Favorites GetUserSyncFavorites(Favorites localFavorites, Guid userID)
		{
			Favorites deleteFavorites = new Favorites();
			Favorites updateFavorites = new Favorites();
			if (localFavorites.Count > 0)
			{
				foreach (Favorite local in localFavorites)
				{
					// IsFavoriteExist opens its own connection, so this costs one round trip per
					// local favorite.
					if (!IsFavoriteExist(local.FavoriteID))
					{
						// Sets UserAction on the caller's own object and adds that same object to
						// the result.
						local.UserAction = FavoriteActions.Delete;
						deleteFavorites.Add(local);
					}
				}
				// The update query is skipped when every local favorite was deleted, since none of
				// them could match. Deleted IDs stay in the list passed on, but they find no rows.
				if (deleteFavorites.Count != localFavorites.Count)
				{
					updateFavorites = GetNewUpdateFavorites(localFavorites, false, userID);
					if (updateFavorites.Count > 0)
					{
						deleteFavorites.AddRange(updateFavorites);
					}
				}
				// The new-favorites query runs whenever the local list is non-empty, even if every
				// local entry was deleted. Its NOT IN list then still excludes those IDs.
				updateFavorites = GetNewUpdateFavorites(localFavorites, true, userID);
				if (updateFavorites.Count > 0)
				{
					deleteFavorites.AddRange(updateFavorites);
				}
			}
			return deleteFavorites;
		}

		//Loads the favorites that are not in the local list, or those in it that were updated since the local copy.
		private Favorites GetNewUpdateFavorites(Favorites localFavorites, Boolean LoadNewFavorite, Guid userID)
		{
			// Each row read here is marked Add or Update according to LoadNewFavorite, so one call
			// returns only one kind of change.
			Favorites newUpdateFavorites = new Favorites();
			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				using (SqlCommand cmd = new SqlCommand())
				{
					// The WHERE text must be built before CommandText is set, because building it
					// also adds its parameters to this same cmd.
					string strWhere = BuildWhereForGetFavoritesByID(localFavorites, LoadNewFavorite, userID, cmd);
					StringBuilder sb = new StringBuilder();
					// These column names must match the ones GetFavorite reads. The LEFT JOIN
					// keeps favorites that have no Clients row; their NULL ClientName becomes an
					// empty string.
					sb.AppendLine("SELECT C.ClientName, F.FavoriteID, F.UserID, F.ClientID, F.BrandID, F.Name, F.Description, F.LastUpdated," +
						" F.UnitConfigHashCode, F.UnitConfigHashCheckDigit, F.UnitDrawingHashCode, F.UnitDrawingHashCheckDigit FROM Favorites F ");
					sb.AppendLine("LEFT JOIN Clients C ON F.ClientID = C.ClientID WHERE ");
					sb.AppendLine(strWhere);
					cmd.CommandText = sb.ToString();
					cmd.Connection = conn;
					using (IDataReader oReader = cmd.ExecuteReader())
					{
						while (oReader.Read())
						{
							// Unit configuration is always requested here, unlike
							// GetAllUserFavorites, where the caller chooses.
							Favorite oFavorite = GetFavorite((SqlDataReader)oReader, true);
							if (LoadNewFavorite)
							{
								oFavorite.UserAction = FavoriteActions.Add;
							}
							else
							{
								oFavorite.UserAction = FavoriteActions.Update;
							}
							newUpdateFavorites.Add(oFavorite);
						}
					}
				}
				// As in GetAllUserFavorites, drawings load only after the reader is closed,
				// because conn is reused. Here they load without any flag.
				foreach (Favorite oFavorite in newUpdateFavorites)
				{
					if (!string.IsNullOrEmpty(oFavorite.UnitDrawingHashCode) && oFavorite.UnitDrawingHashCheckDigit > -1)
					{
						oFavorite.LineItemMaster.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(oFavorite.UnitDrawingHashCode, oFavorite.UnitDrawingHashCheckDigit, conn, CommandTimeOut);
					}
				}
			}
			return newUpdateFavorites;
		}

		/// <summary>
		/// A favorite exists when the IsFavoriteExist procedure returns a count above zero. The
		/// (int) cast throws on a NULL or missing result.
		/// </summary>
		private Boolean IsFavoriteExist(int FavortieID)
		{
			Boolean exists = false;
			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("IsFavoriteExist", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@FavoriteID", FavortieID);
					int iCount = (int)cmd.ExecuteScalar();
					if (iCount > 0)
					{
						exists = true;
					}
				}
			}
			return exists;
		}

		private String BuildWhereForGetFavoritesByID(Favorites localFavorites, Boolean loadNewFavorite, Guid userID, SqlCommand cmd)
		{
			StringBuilder whereClause = new StringBuilder();
			int Count = 0;
			if (loadNewFavorite)
			{
				whereClause.Append("F.FavoriteID NOT IN (");
			}
			foreach (Favorite oFavorite in localFavorites)
			{
				Count++;
				string favoriteIDParameter = "@FavoriteID" + Count.ToString();
				cmd.Parameters.AddWithValue(favoriteIDParameter, oFavorite.FavoriteID);
				if (!loadNewFavorite)
				{
					string lastUpdatedParameter = "@LastUpdated" + Count.ToString();
					cmd.Parameters.AddWithValue(lastUpdatedParameter, oFavorite.LastUpdatedDate);
					string strFavoritePredicate = " (FavoriteID = " + favoriteIDParameter + " AND " +
						" F.LastUpdated > " + lastUpdatedParameter + ") ";
					whereClause.AppendLine(strFavoritePredicate);
					// Comparing the running Count with the list size puts a separator between
					// entries but not after the last, so the clause never ends with a dangling OR.
					if (Count != localFavorites.Count)
					{
						whereClause.AppendLine(" OR ");
					}
				}
				else
				{
					whereClause.Append(favoriteIDParameter);
					// The same last-entry test keeps a trailing comma out of the NOT IN list.
					if (Count != localFavorites.Count)
					{
						whereClause.Append(",");
					}
				}
			}
			if (loadNewFavorite)
			{
				cmd.Parameters.AddWithValue("@UserID", userID);
				whereClause.Append(") AND F.UserID = @UserID");
			}
			return whereClause.ToString();
		}

	}
}
