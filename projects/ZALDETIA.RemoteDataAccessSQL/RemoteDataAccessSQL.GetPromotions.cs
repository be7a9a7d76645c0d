/*
 * Reads and writes promotion records and their links to clients, discounts and per-client discount
 * overrides in a SQL Server database, mapping result rows onto the TormeVex list types. Each
 * method takes its own connection from GetSqlConnection, or builds one in the case of client name
 * lookups, and disposes it before returning. Reads go through the shared GetPromotions query
 * builder or through separate link-table queries. Each link-table save deletes every existing row
 * for the promotion and then inserts the supplied list through a command-builder adapter.
 * Promotion saves and deletes can also push a JSON copy of the promotion through SendUpdateMessage
 * when ERP sync is switched on.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using TormeVex;
using WeltaRia.WebCommon;
using Newtonsoft.Json;
using TormeVex.SeparationMode;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL
	{
		/// <summary>
		/// Builds one SELECT whose shape depends on AllPromotions. When it is true the ID column is
		/// read from each row and includeDeleted decides whether a Deleted = 0 filter is added.
		/// When it is false the query filters on PromotionID, ignores includeDeleted, and takes
		/// each row's ID from the parameter instead. For example, GetPromotion(7) runs "SELECT
		/// Name, ... FROM Promotions WHERE ID = '7'", while GetAllPromotions() runs "SELECT
		/// ID,Name, ... FROM Promotions WHERE Deleted = 0".
		/// </summary>
		private PromotionList GetPromotions (bool AllPromotions, int PromotionID, bool includeDeleted)
		{
			PromotionList promotions = new PromotionList();
			using(SqlConnection conn = GetSqlConnection())
			{
				string query = "SELECT ";
				if (AllPromotions)
					query += "ID,";
				query += "Name, StartDate, StopDate, Description, LastUpdated, BackendName, SelectedOnQuoteHeader, Deleted FROM Promotions";
				// The else-if ties the Deleted filter to the all-promotions branch, so a lookup by
				// ID returns the row whether or not it is flagged deleted.
				if (!AllPromotions)
					query += " WHERE ID = '" + PromotionID.ToString() + "'";
                else if (!includeDeleted)
                    query += " WHERE Deleted = 0";

				using(SqlCommand comm = new SqlCommand(query, conn))
				{
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					SqlDataAdapter da = new SqlDataAdapter(comm);
					DataSet ds = new DataSet();
					da.Fill(ds, "Promotions");

					if(ds.Tables[0].Rows.Count > 0)
					{
                        foreach (DataRow dr in ds.Tables[0].Rows)
						{
							TormeVex.Promotion promotion = new Promotion();
							// ID is only in the column list when AllPromotions is true, so reading
							// dr["ID"] in the other branch would fail.
							if (AllPromotions)
								promotion.ID = Convert.ToInt32(dr["ID"]);
							else
								promotion.ID = PromotionID;
							promotion.Name = dr["Name"].ToString();
							// Description, BackendName, SelectedOnQuoteHeader and Deleted are
							// null-checked and left at the object's defaults when null. The three
							// date columns are cast directly, so a null date throws
							// InvalidCastException.
							if(dr["Description"] != DBNull.Value)
								promotion.Description = dr["Description"].ToString();
							promotion.LastUpdated = (DateTime)dr["LastUpdated"];
							promotion.StartDate = (DateTime)dr["StartDate"];
							promotion.StopDate = (DateTime)dr["StopDate"];
                            if (dr["BackendName"] != DBNull.Value)
                                promotion.BackendName = (string)dr["BackendName"];
                            if (dr["SelectedOnQuoteHeader"] != DBNull.Value)
                                promotion.SelectedOnQuoteHeader = Convert.ToBoolean(dr["SelectedOnQuoteHeader"]);
                            if (dr["Deleted"] != DBNull.Value)
                                promotion.Deleted = Convert.ToBoolean(dr["Deleted"]);

							promotions.Add(promotion);
						}
					}
				}
			}

			return promotions;
		}

		/// <summary>
		/// Returns only promotions whose Deleted flag is 0.
		/// </summary>
		public override PromotionList GetAllPromotions()
		{
			return GetPromotions(true, -1, false);
		}

        public PromotionList GetAllPromotions(bool includeDeleted)
        {
            return GetPromotions(true, -1, includeDeleted);
        }

		/// <summary>
		/// Returns the first matching row, or null when no promotion has that ID.
		/// </summary>
		public override Promotion GetPromotion(int PromotionID)
		{
			PromotionList promotions = GetPromotions(false, PromotionID, true);
			Promotion promotion = null;
			if(promotions.Count > 0)
				promotion = promotions[0];

			return promotion;
		}

		/// <summary>
		/// Fills each row from the stored procedure's ClientID, IntegrationID and ClientName
		/// columns. A null IntegrationID or ClientName is stored as the text "None" rather than
		/// left null. ExecuteReader is called with no explicit Open, so the connection from
		/// GetSqlConnection has to come back already open.
		/// </summary>
		public override ClientDataLimitedList GetPromotionClientList(int PromotionID)
		{
			ClientDataLimitedList clients = new ClientDataLimitedList();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("GetLimitedClientInfoForPromotion", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.CommandTimeout = CommandTimeOut;
                    comm.Parameters.AddWithValue("@PromotionID", PromotionID);

                    using (SqlDataReader r = comm.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            ClientDataLimited client = new ClientDataLimited();

                            client.ClientID = (Guid)(r["ClientID"]);
                            if (r["IntegrationID"] != DBNull.Value)
                                client.IntegrationID = (r["IntegrationID"].ToString());
                            else
                                client.IntegrationID = "None";
                            if (r["ClientName"] != DBNull.Value)
                                client.ClientName = (r["ClientName"].ToString());
                            else
                                client.ClientName = "None";

                            clients.Add(client);
                        }
                    }
                }
            }

			return clients;
		}

		/// <summary>
		/// Reads only ClientID from the link table and sets PromotionID on every result from the
		/// argument. An unknown ID gives an empty list, not null.
		/// </summary>
		public override PromotionClientList GetPromotionClients(int PromotionID)
		{
			PromotionClientList clients = new PromotionClientList();

			using (SqlConnection conn = GetSqlConnection())
			{
				string query = "SELECT ClientID FROM PromotionsToClients WHERE PromotionID = '" + PromotionID.ToString() + "'";

				using (SqlCommand comm = new SqlCommand(query, conn))
				{
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					SqlDataAdapter da = new SqlDataAdapter(comm);
					DataSet ds = new DataSet();
					da.Fill(ds, "PromotionsToClients");

					if (ds.Tables[0].Rows.Count > 0)
					{
						foreach (DataRow dr in ds.Tables[0].Rows)
						{
							PromotionClient client = new PromotionClient();
							client.PromotionID = PromotionID;
							client.ClientID = (Guid)dr["ClientID"];
							
							clients.Add(client);
						}
					}
				}
			}

			return clients;
		}

		/// <summary>
		/// Returns one entry per discount row linked to the promotion. PromotionID comes from the
		/// argument.
		/// </summary>
		public override PromotionDiscountList GetPromotionDiscounts(int PromotionID)
		{
			PromotionDiscountList discounts = new PromotionDiscountList();

			using (SqlConnection conn = GetSqlConnection())
			{
				string query = "SELECT DiscountID, DiscountPercentage FROM PromotionsToDiscounts WHERE PromotionID = '" + PromotionID.ToString() + "'";

				using (SqlCommand comm = new SqlCommand(query, conn))
				{
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					SqlDataAdapter da = new SqlDataAdapter(comm);
					DataSet ds = new DataSet();
					da.Fill(ds, "PromotionsToDiscounts");

					if (ds.Tables[0].Rows.Count > 0)
					{
						foreach (DataRow dr in ds.Tables[0].Rows)
						{
							PromotionDiscount discount = new PromotionDiscount();
							discount.PromotionID = PromotionID;
							discount.DiscountID = (Guid)dr["DiscountID"];
							// Convert.ToSingle narrows whatever numeric type the column holds to
							// float, so values with more precision than float are rounded.
							discount.DiscountPercentage = Convert.ToSingle(dr["DiscountPercentage"]);

							discounts.Add(discount);
						}
					}
				}
			}

			return discounts;
		}

		/// <summary>
		/// Each override pairs a client with a discount and its own percentage for this promotion.
		/// Rows are mapped the same way as in GetPromotionDiscounts, with ClientID added.
		/// </summary>
		public override PromotionClientDiscountOverrideList GetPromotionDiscountOverrides(int PromotionID)
		{
			PromotionClientDiscountOverrideList promotionClientDiscountOverrides = new PromotionClientDiscountOverrideList();

			using (SqlConnection conn = GetSqlConnection())
			{
				string query = "SELECT ClientID, DiscountID, DiscountPercentage FROM PromotionClientDiscountOverrides WHERE PromotionID = '" + PromotionID.ToString() + "'";

				using (SqlCommand comm = new SqlCommand(query, conn))
				{
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					SqlDataAdapter da = new SqlDataAdapter(comm);
					DataSet ds = new DataSet();
					da.Fill(ds, "PromotionClientDiscountOverrides");

					if (ds.Tables[0].Rows.Count > 0)
					{
						foreach (DataRow dr in ds.Tables[0].Rows)
						{
							PromotionClientDiscountOverride promotionClientDiscountOverride = new PromotionClientDiscountOverride();
							promotionClientDiscountOverride.PromotionID = PromotionID;
							promotionClientDiscountOverride.ClientID = (Guid)dr["ClientID"];
							promotionClientDiscountOverride.DiscountID = (Guid)dr["DiscountID"];
							promotionClientDiscountOverride.DiscountPercentage = Convert.ToSingle(dr["DiscountPercentage"]);

							promotionClientDiscountOverrides.Add(promotionClientDiscountOverride);
						}
					}
				}
			}

			return promotionClientDiscountOverrides;
		}

		/// <summary>
		/// Sends the promotion to the SavePromotion procedure and treats the first column of the
		/// first row it returns as the promotion ID. The promotion's Deleted flag is not sent to
		/// the procedure.
		/// </summary>
		public override bool SavePromotion (Promotion promotion, int copyPromotionID)
		{
			int newPromotionID = -1;

			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand("SavePromotion", conn))
				{
					comm.CommandType = CommandType.StoredProcedure;
					comm.CommandTimeout = CommandTimeOut;

					comm.Parameters.Add(new SqlParameter("@ID", promotion.ID));
					comm.Parameters.Add(new SqlParameter("@Name", promotion.Name));
					comm.Parameters.Add(new SqlParameter("@StartDate", promotion.StartDate));
					comm.Parameters.Add(new SqlParameter("@StopDate", promotion.StopDate));
					comm.Parameters.Add(new SqlParameter("@Description", promotion.Description));
					comm.Parameters.Add(new SqlParameter("@LastUpdated", promotion.LastUpdated));
					// copyPromotionID goes to the procedure unchanged. How it is used there is
					// decided in the database.
					comm.Parameters.Add(new SqlParameter("@CopyPromotionID", copyPromotionID));
                    comm.Parameters.Add(new SqlParameter("@BackendName", promotion.BackendName));
                    comm.Parameters.Add(new SqlParameter("@SelectedOnQuoteHeader", promotion.SelectedOnQuoteHeader));

					// ExecuteScalar returns null when the procedure yields no rows, and
					// Convert.ToInt32(null) gives 0. That case therefore lands on the false return
					// below.
					newPromotionID = Convert.ToInt32(comm.ExecuteScalar());
				}

				// On a non-positive ID the method returns before UpdateUsersLastServerUpdate and
				// before any sync message is sent.
				if (newPromotionID <= 0)
					return false;
				
				// This writes the returned ID back into the caller's object, so after a save that
				// inserts a row the caller holds the new ID.
				promotion.ID = newPromotionID; //For sending message below.
				UpdateUsersLastServerUpdate(conn);
			}

            // The null check on AppConfig comes first, so a missing configuration skips sync
            // instead of throwing.
            if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
            {
                // An anonymous object fixes the JSON fields sent, including Deleted, which the SQL
                // save above does not write.
                string data = JsonConvert.SerializeObject(new
                {
                    promotion.ID,
                    promotion.Name,
                    promotion.StartDate,
                    promotion.StopDate,
                    promotion.Description,
                    promotion.LastUpdated,
                    promotion.BackendName,
                    promotion.SelectedOnQuoteHeader,
                    promotion.Deleted
                }, new JsonSerializerSettings { Formatting = Formatting.Indented });

                // The promotion ID is passed as the message key, and the serialized promotion goes
                // to the fixed path with POST.
                SendUpdateMessage(ApiMessageKeyType.Promotion, promotion.ID.ToString(), path: "fenmero/v1/promotion", data: data, method: "POST");
            }
			return true;
		}

		/// <summary>
		/// Replaces the promotion's whole client set: every existing link row is deleted, then one
		/// row per entry is inserted. An empty list therefore leaves the promotion with no clients.
		/// The method always returns true, and database errors surface as exceptions.
		/// </summary>
		public override bool SavePromotionClients(int PromotionID, PromotionClientList PromotionClients)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				//First delete all clients associated to PromotionID
				string deleteQuery = "DELETE FROM PromotionsToClients WHERE PromotionID = '" + PromotionID.ToString() + "'";
				using (SqlCommand comm = new SqlCommand(deleteQuery, conn))
				{
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					comm.ExecuteNonQuery();
				}

				//Add new select statement
				using (SqlCommand comm = new SqlCommand())
				{
					comm.Connection = conn;
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					// The 1 = 0 condition returns no rows but still gives the adapter the table's
					// column schema, so new rows can be built without loading existing data.
					comm.CommandText = "SELECT * FROM PromotionsToClients where 1 = 0";
					SqlDataAdapter da = new SqlDataAdapter(comm);
					// The builder is never referenced again, but creating it attaches it to the
					// adapter. That lets da.Update generate INSERT commands from the SELECT.
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					// AddWithKey also loads the table's key information into the DataTable along
					// with the columns.
					da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					DataSet ds = new DataSet();
					da.Fill(ds, "PromotionsToClients");

					DataTable ta = ds.Tables[0];

					foreach (PromotionClient client in PromotionClients)
					{
						DataRow dr = ta.NewRow();
						dr["PromotionID"] = PromotionID;
						dr["ClientID"] = client.ClientID;

						ta.Rows.Add(dr);
					}

					// Every row added above has state Added, so Update sends one INSERT per
					// client.
					da.Update(ds, "PromotionsToClients");
				}
				// This runs on the same connection once the writes have finished.
				UpdateUsersLastServerUpdate(conn);
			}

			return true;
		}

		/// <summary>
		/// Follows the same delete-then-insert pattern as SavePromotionClients, but reuses a single
		/// command. It changes CommandText from the DELETE to the empty-schema SELECT before the
		/// adapter uses it.
		/// </summary>
		public override bool SavePromotionDiscounts(int PromotionID, PromotionDiscountList PromotionDiscounts)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand())
				{
					comm.Connection = conn;
					comm.CommandTimeout = CommandTimeOut;

					//First delete all products associated to PromotionID
					comm.CommandText = "DELETE FROM PromotionsToDiscounts WHERE PromotionID = '" + PromotionID.ToString() + "'";
					comm.CommandType = CommandType.Text;
					comm.ExecuteNonQuery();


					//Add new select statement
					comm.CommandText = "SELECT * FROM PromotionsToDiscounts where 1 = 0";
					comm.CommandType = CommandType.Text;

					SqlDataAdapter da = new SqlDataAdapter(comm);
					// Constructing the builder is what supplies the INSERT command to da.Update,
					// even though cb is never used directly.
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					DataSet ds = new DataSet();
					da.Fill(ds, "PromotionsToDiscounts");

					DataTable ta = ds.Tables[0];

					foreach (PromotionDiscount discount in PromotionDiscounts)
					{
						DataRow dr = ta.NewRow();
						dr["PromotionID"] = PromotionID;
						dr["DiscountID"] = discount.DiscountID;
						dr["DiscountPercentage"] = discount.DiscountPercentage;
						
						ta.Rows.Add(dr);
					}

					// Inserts one row per discount. An empty list leaves only the delete's effect.
					da.Update(ds, "PromotionsToDiscounts");
				}

				UpdateUsersLastServerUpdate(conn);
			}

			return true;
		}

		/// <summary>
		/// Replaces all client-specific discount overrides for the promotion, reusing the DELETE
		/// command object for the schema SELECT. CommandType stays Text from the earlier
		/// assignment.
		/// </summary>
		public override bool SavePromotionOverrideDiscounts(int PromotionID, PromotionClientDiscountOverrideList PromotionClientDiscountOverrides)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				//First delete all discount overrides associated to PromotionID
				string deleteQuery = "DELETE FROM PromotionClientDiscountOverrides WHERE PromotionID = '" + PromotionID.ToString() + "'";
				using (SqlCommand comm = new SqlCommand(deleteQuery, conn))
				{
					comm.CommandType = CommandType.Text;
					comm.CommandTimeout = CommandTimeOut;

					comm.ExecuteNonQuery();

					//Add new select statement
					comm.CommandText = "SELECT * FROM PromotionClientDiscountOverrides where 1 = 0";
					SqlDataAdapter da = new SqlDataAdapter(comm);
					// The builder must exist before Update so it can generate the INSERT for each
					// added override row.
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					DataSet ds = new DataSet();
					da.Fill(ds, "PromotionClientDiscountOverrides");

					DataTable ta = ds.Tables[0];

					foreach (PromotionClientDiscountOverride discount in PromotionClientDiscountOverrides)
					{
						DataRow dr = ta.NewRow();
						dr["PromotionID"] = PromotionID;
						dr["DiscountID"] = discount.DiscountID;
						dr["DiscountPercentage"] = discount.DiscountPercentage;
						dr["ClientID"] = discount.ClientID;

						ta.Rows.Add(dr);
					}
					// Sends one INSERT for each override added to the table above.
					da.Update(ds, "PromotionClientDiscountOverrides");
				}

				UpdateUsersLastServerUpdate(conn);
			}

			return true;
		}

		/// <summary>
		/// Runs the DeletePromotion procedure, records the server update, and then, when sync is
		/// enabled, reloads the promotion by ID to send its current state.
		/// </summary>
		public override bool DeletePromotion(int promotionID)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand("DeletePromotion", conn))
				{
					comm.CommandType = CommandType.StoredProcedure;
					comm.CommandTimeout = CommandTimeOut;
					comm.Parameters.Add(new SqlParameter("@PromotionID", promotionID));
					comm.ExecuteNonQuery();
				}
				UpdateUsersLastServerUpdate(conn);
			}

            if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
            {
                // This lookup runs after the procedure. Because GetPromotion filters only by ID, a
                // row still flagged deleted is found, and GetPromotion returns null only when no
                // row with that ID exists.
                Promotion promotion = GetPromotion(promotionID);
                string data = JsonConvert.SerializeObject(new
                {
                    promotion.ID,
                    promotion.Name,
                    promotion.StartDate,
                    promotion.StopDate,
                    promotion.Description,
                    promotion.LastUpdated,
                    promotion.BackendName,
                    promotion.SelectedOnQuoteHeader,
                    promotion.Deleted
                }, new JsonSerializerSettings { Formatting = Formatting.Indented });
                SendUpdateMessage(ApiMessageKeyType.Promotion, promotion.ID.ToString(), path: "fenmero/v1/promotion", data: data, method: "POST");
            }
            return true;
		}
        /// <summary>
        /// Lists clients ordered by ClientName, with null IDs and names replaced by "None" as in
        /// GetPromotionClientList. WhereClause is added verbatim as SQL text after WHERE. A null or
        /// empty value returns every client.
        /// </summary>
        public override ClientDataLimitedList GetClientsNamesAndIntegrationIDs(string WhereClause)
        {
            ClientDataLimitedList clients = new ClientDataLimitedList();

            // This method builds its connection from sDataBaseLocation and opens it itself,
            // instead of calling GetSqlConnection.
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = this.sDataBaseLocation;
                conn.Open();

                string strSelect = "SELECT Clients.ClientID, Clients.ClientName, Clients.IntegrationID FROM Clients";
				if (!string.IsNullOrEmpty(WhereClause))
					strSelect += " WHERE " + WhereClause;
                // ORDER BY is added after the optional WHERE so the clause order stays valid in
                // both cases.
                strSelect += " ORDER BY ClientName";

                using (SqlCommand comm = new SqlCommand(strSelect, conn))
                {
                    comm.CommandType = CommandType.Text;
                    comm.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader r = comm.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            ClientDataLimited client = new ClientDataLimited();

                            client.ClientID = (Guid)(r["ClientID"]);
                            if (r["IntegrationID"] != DBNull.Value)
                                client.IntegrationID = (r["IntegrationID"].ToString());
                            else
                                client.IntegrationID = "None";
                            if (r["ClientName"] != DBNull.Value)
                                client.ClientName = (r["ClientName"].ToString());
                            else
                                client.ClientName = "None";
                            clients.Add(client);
                        }
                    }
                }
            }

            return clients;
        }
    }
}
