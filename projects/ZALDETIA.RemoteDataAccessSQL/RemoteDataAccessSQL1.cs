/*
 * Reads and writes SQL Server data for the remote data access class: login synchronization
 * categories, vendor database names, groups, accessory management entries, discount codes and
 * customer price items. Each public method gets a connection from GetSqlConnection inside a using
 * block, so the connection is disposed when the method returns. The private helpers take the
 * caller's connection, which lets a price item's clients, discount codes and translated
 * descriptions load on the same connection as the item. Saving a price item runs a stored
 * procedure first and then brings the client and discount code link rows in line with the item,
 * because those rows key on the ID the procedure returns.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using ParadigmPlus = WeltaRia;
    using TormeVex.NameValue;

    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Runs the GetLoginSynchronizationCategories procedure with three bit flags and reads its
        /// BigInt output parameter back as a LoginSynchronizationCategories value.
        /// </summary>
        public override ParadigmPlus.WebCommon.LoginSynchronizationCategories GetLoginSynchronizationCategories(bool IsExternalUser, bool IsClientSync, bool IsOnlyClientSync, int PKVendorID)
        {
            var itemList = default(ParadigmPlus.WebCommon.LoginSynchronizationCategories);

            using (var connection = this.GetSqlConnection())
            {
                using (var command = new SqlCommand("GetLoginSynchronizationCategories", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    var parameterIsExternal = new SqlParameter("@IsExternalUser", SqlDbType.Bit);
                    parameterIsExternal.Value = IsExternalUser;
                    command.Parameters.Add(parameterIsExternal);

                    // The same variable is reused for each parameter, so after the last assignment
                    // it refers to the output parameter, which is the one read after execution.
                    parameterIsExternal = new SqlParameter("@IsClientSync", SqlDbType.Bit);
                    parameterIsExternal.Value = IsClientSync;
                    command.Parameters.Add(parameterIsExternal);

                    parameterIsExternal = new SqlParameter("@IsOnlyClientSync", SqlDbType.Bit);
                    parameterIsExternal.Value = IsOnlyClientSync;
                    command.Parameters.Add(parameterIsExternal);      

                    parameterIsExternal = new SqlParameter("@CategoriesToSynchronize", SqlDbType.BigInt);
                    // The output parameter gets no input value; ADO.NET fills its Value only once
                    // ExecuteNonQuery has run, so the read below must come after execution.
                    parameterIsExternal.Direction = ParameterDirection.Output;
                    command.Parameters.Add(parameterIsExternal);                    

                    command.ExecuteNonQuery();

                    // The BigInt output comes back boxed, and this cast turns it directly into the
                    // category value returned to the caller.
                    itemList = (ParadigmPlus.WebCommon.LoginSynchronizationCategories)parameterIsExternal.Value;
                    return itemList;
                }
            }
        }

        /// <summary>
        /// Looks up a vendor's client database name on a connection the caller supplies. A vendorID
        /// of 0 returns null without touching the database. Otherwise the result is the
        /// DatabaseName of the first row, or null when there is no row or the column is DBNull.
        /// </summary>
        private string GetPKVendorClientDatabaseName(int vendorID, SqlConnection brabeRenConn)
        {
            if (vendorID == 0)
            {
                return null;
            }
            else
            {
                var com = new SqlCommand("GetPKVendorClientDatabaseName", brabeRenConn)
                {
                    CommandType = CommandType.StoredProcedure
                };

                com.Parameters.AddWithValue("@VendorID", vendorID);
                using (SqlDataReader reader = com.ExecuteReader())
                {
                    // Only the first row is read; any further rows from the procedure are ignored.
                    if (reader.Read() && reader["DatabaseName"] != DBNull.Value)
                    {
                        return reader["DatabaseName"].ToString();
                    }
                    else { return null; }
                }
            }
        }

        /// <summary>
        /// Loads every row of the groups table into a GroupList, mapping each column by name.
        /// </summary>
        public override GroupList GetAllGroups()
        {
            GroupList myGroupList = new GroupList();

            using (var conn = GetSqlConnection())
            {
                try
                {
                    using (var com = new SqlCommand("Select * from groups", conn))
                    {
                        com.CommandType = CommandType.Text;
                        Group myGroup;

                        using (var sqlRead = com.ExecuteReader())
                        {
                            if (sqlRead.HasRows)
                            {
                                while (sqlRead.Read())
                                {
                                    myGroup = new Group();
                                    // These direct casts expect non-null columns of exactly these
                                    // types; a DBNull or a different column type raises
                                    // InvalidCastException, which the catch below rewraps.
                                    myGroup.CanEditXML = (int)sqlRead["groupCanEditXML"];
                                    myGroup.Description = (string)sqlRead["groupDescription"];
                                    myGroup.GroupID = (System.Guid)sqlRead["groupId"];
                                    myGroup.Name = (string)sqlRead["groupName"];
                                    myGroup.SecurityLevel = (int)sqlRead["groupSecurityLevel"];
                                    myGroup.SecurityXML = (string)sqlRead["groupSecurityXML"];
                                    myGroupList.Add(myGroup);
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Callers receive a plain Exception whose message joins the original message,
                    // source and stack trace, so the original exception type is not preserved.
                    throw new Exception(ex.Message + ex.Source + ex.StackTrace);
                }
            }
            return myGroupList;
        }

        /// <summary>
        /// Calls the dbo.GetAccessoryManagement procedure and maps each row to an
        /// AccessoryManagementInformation, in the order the procedure returns them.
        /// </summary>
        public override List<AccessoryManagementInformation> GetAccessoryManagement()
        {
            List<AccessoryManagementInformation> accessoryManagementList = new List<AccessoryManagementInformation>();
            using (SqlConnection connection = this.GetSqlConnection())
            {
                var command = new SqlCommand("dbo." + "GetAccessoryManagement", connection);
                command.CommandType = CommandType.StoredProcedure;

                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        AccessoryManagementInformation accessoryManagement = new AccessoryManagementInformation();
                        accessoryManagement.AccessoryManagementID = Convert.ToInt32(reader["AccessoryManagementID"]);
                        accessoryManagement.Code = reader["Code"].ToString();                        
                        accessoryManagement.Description = reader["Description"].ToString();
                        accessoryManagement.OrderBy = Convert.ToInt32(reader["OrderBy"]);                        
                        // Security is the only column checked for DBNull; when it is null the
                        // property keeps whatever default the object has.
                        if (reader["Security"] != DBNull.Value) { accessoryManagement.Security = reader["Security"].ToString(); }
                        accessoryManagement.LastUpdated = Convert.ToDateTime(reader["LastUpdated"]);
                        accessoryManagement.Deleted = Convert.ToInt32(reader["Deleted"]);
                        accessoryManagementList.Add(accessoryManagement);

                    }
                }
            }
            return accessoryManagementList;
        }

        /// <summary>
        /// Delegates to DiscountCodeDataAccess with a fresh connection, which is disposed as soon
        /// as the delegated call returns.
        /// </summary>
        public override DiscountCodeList GetDiscountCodes()
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                return DiscountCodeDataAccess.GetDiscountCodes(conn);
            }
        }

        public override DiscountCodeList GetDiscountCodes(int brandID, DiscountCode.AutoGeneratedTypes autoGeneratedType)
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                return DiscountCodeDataAccess.GetDiscountCodes(conn, brandID, autoGeneratedType);
            }
        }

        /// <summary>
        /// Same delegation for the brand-only lookup.
        /// </summary>
        public override DiscountCodeList GetDiscountCodesForBrand(int brandID)
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                return DiscountCodeDataAccess.GetDiscountCodesForBrand(conn, brandID);
            }
        }
        
        /// <summary>
        /// Uses today's date and no brand filter, so the result holds every item for the client
        /// that is in effect today.
        /// </summary>
        public override CustomerPriceItemList GetQuoteCustomerPriceItems(Guid clientID, Guid quoteID)
        {
            return GetQuoteCustomerPriceItems(clientID, quoteID, DateTime.Today, null);
        }

        /// <summary>
        /// Opens a connection for the private overload and disposes it after the full list,
        /// including child collections, has been built.
        /// </summary>
        public CustomerPriceItemList GetQuoteCustomerPriceItems(Guid clientID, Guid quoteID, DateTime effectiveDate, int? brandID)
        {
            using (SqlConnection connection = this.GetSqlConnection())
            {
                return GetQuoteCustomerPriceItems(clientID, quoteID, connection, effectiveDate, brandID);
            }
        }

        /// <summary>
        /// Builds the price items that apply to a client on a given day, optionally limited to one
        /// brand, then marks those manually applied to the quote and loads each item's clients,
        /// discount codes and translations. An empty clientID returns an empty list without
        /// querying, and in that case the quote is not consulted either.
        /// </summary>
        private CustomerPriceItemList GetQuoteCustomerPriceItems(Guid clientID, Guid quoteID, SqlConnection connection, DateTime effectiveDate, int? brandID)
        {
            // Dropping the time of day makes the range test compare against midnight. An item
            // whose StartDate is later than midnight on the effective day is therefore excluded,
            // while an EndDate on that day with any time is included.
            effectiveDate = effectiveDate.Date;
            var priceItemList = new CustomerPriceItemList();

            if (clientID != Guid.Empty)
            {
                CustomerPriceItem item;
                using (SqlCommand command = new SqlCommand("GetCustomerPriceItemsForClient", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ClientID", clientID);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            item = new CustomerPriceItem();
                            item.StartDate = Convert.ToDateTime(reader["StartDate"]);
                            item.EndDate = Convert.ToDateTime(reader["EndDate"]);

                            // Only the two dates are read before this test, so rows outside the
                            // range are skipped without mapping their other columns. Both ends are
                            // inclusive.
                            if (effectiveDate >= item.StartDate &&
                                effectiveDate <= item.EndDate)
                            {
                                item.ID = Convert.ToInt32(reader["ID"]);
                                item.Description = reader["Description"].ToString();
                                item.Promotional = Convert.ToBoolean(reader["Promotional"]);
                                item.Exclusive = Convert.ToBoolean(reader["Exclusive"]);

                                if (reader["TieredThresholdValue"] != DBNull.Value)
                                {
                                    item.TieredThresholdValue = Convert.ToDouble(reader["TieredThresholdValue"]);
                                }

                                if (reader["TieredThresholdType"] != DBNull.Value)
                                {
                                    item.TieredThresholdType = (CustomerPriceItem.TieredThresholdTypes)reader["TieredThresholdType"];
                                }

                                if (reader["TieredDiscountValue"] != DBNull.Value)
                                {
                                    item.TieredDiscountValue = Convert.ToDouble(reader["TieredDiscountValue"]);
                                }

                                if (reader["TieredDiscountType"] != DBNull.Value)
                                {
                                    item.TieredDiscountType = (CustomerPriceItem.TieredDiscountTypes)reader["TieredDiscountType"];
                                }

                                if (reader["AutoApply"] != DBNull.Value)
                                {
                                    item.AutoApply = Convert.ToBoolean(reader["AutoApply"]);
                                }

                                if (reader["BrandID"] != DBNull.Value)
                                {
                                    item.BrandID = Convert.ToInt32(reader["BrandID"]);
                                }

                                // The brand filter runs after the row is mapped and discards it
                                // when a brand was requested and the item's BrandID differs. A
                                // null brandID keeps items of every brand.
                                if (brandID != null && item.BrandID != brandID)
                                {
                                    continue;
                                }

                                if (reader["Type"] != DBNull.Value)
                                {
                                    //Database only holds Short read the number type it holds and convert it to an enum
                                    item.Type = (CustomerPriceItem.Types)System.Enum.Parse(typeof(CustomerPriceItem.Types), Convert.ToInt16(reader["Type"]).ToString());
                                }

                                priceItemList.Add(item);
                            }                            
                        }
                    }
                }

                // get manually applied customer price items for the quote
                if (quoteID != Guid.Empty)
                {
                    using (SqlConnection conn = this.GetSqlConnection())
                    {
                        var sqlText = new StringBuilder();
                        sqlText.Append("SELECT * FROM QuoteManualCustomerPriceItems where QuoteID = @QuoteID");

                        using (SqlCommand command = new SqlCommand(sqlText.ToString(), conn))
                        {
                            command.CommandType = CommandType.Text;
                            command.Parameters.AddWithValue("@QuoteID", quoteID);

                            using (SqlDataReader reader = command.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    var itemID = Convert.ToInt32(reader["CustomerPriceItemID"]);
                                    // SingleOrDefault throws InvalidOperationException if two
                                    // loaded items share the same ID.
                                    var selectedItem = priceItemList.SingleOrDefault(i => i.ID == itemID);

                                    if (selectedItem != null)
                                    {
                                        selectedItem.ManuallyApplied = true;
                                    }
                                }
                            }
                        }
                    }
                }

                // Child collections load only after both readers are closed, because each helper
                // runs its own reader on the first connection.
                foreach (CustomerPriceItem thisItem in priceItemList)
                {
                    thisItem.Clients = GetClientsForCustomerPriceItem(thisItem, connection);
                    thisItem.DiscountCodes = GetDiscountCodesForCustomerPriceItem(thisItem, connection);
                    thisItem.TranslatedDescriptions = this.GetTranslationDescriptions(thisItem, connection);
                }
            }

            return priceItemList;
        }

        /// <summary>
        /// Loads every price item whose Status is null or 0, which leaves out items soft-deleted by
        /// DeleteCustomerPriceItem. No date or brand filtering is applied here.
        /// </summary>
        public override CustomerPriceItemList GetAllCustomerPriceItems()
        {
            CustomerPriceItemList myCustomerPriceItemList = new CustomerPriceItemList();
            CustomerPriceItem oCustomerPriceItem;

            using (var conn = this.GetSqlConnection())
            {
                using (var com = new SqlCommand("SELECT * FROM CustomerPriceItems " +
                                                "WHERE Status is NULL OR Status = 0", conn))
                {
                    com.CommandType = CommandType.Text;

                    using (var dr = com.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            oCustomerPriceItem = GetCustomerPriceItemFromReader(dr);
                            myCustomerPriceItemList.Add(oCustomerPriceItem);
                        }
                    }

                    // This loop runs after the reader's using block ends, so the connection has no
                    // open reader when each helper runs its own query.
                    foreach (CustomerPriceItem thisItem in myCustomerPriceItemList)
                    {
                        thisItem.Clients = this.GetClientsForCustomerPriceItem(thisItem, conn);
                        thisItem.DiscountCodes = this.GetDiscountCodesForCustomerPriceItem(thisItem, conn);
                        thisItem.TranslatedDescriptions = this.GetTranslationDescriptions(thisItem, conn);
                    }
                }
            }

            return myCustomerPriceItemList;
        }

        /// <summary>
        /// Loads one price item by ID with its child collections. The query does not check Status,
        /// so a soft-deleted item is still returned.
        /// </summary>
        public override CustomerPriceItem GetCustomerPriceItem(int itemID)
        {
            // If no row matches, this freshly constructed item is returned. Its child collections
            // are then queried with that object's ID.
            var oCustomerPriceItem = new CustomerPriceItem();

            using (var conn = this.GetSqlConnection())
            {
                var sqlText = new StringBuilder();
                sqlText.Append("SELECT * FROM CustomerPriceItems WHERE ID = @ItemID");

                using (var com = new SqlCommand(sqlText.ToString(), conn))
                {

                    com.CommandType = CommandType.Text;
                    com.Parameters.AddWithValue("@ItemID", itemID);

                    using (var dr = com.ExecuteReader())
                    {
                        // If several rows matched, the last one read would win; the loop simply
                        // overwrites the item.
                        while (dr.Read())
                        {
                            oCustomerPriceItem = GetCustomerPriceItemFromReader(dr);
                        }
                    }
                }

                oCustomerPriceItem.Clients = this.GetClientsForCustomerPriceItem(oCustomerPriceItem, conn);
                oCustomerPriceItem.DiscountCodes = this.GetDiscountCodesForCustomerPriceItem(oCustomerPriceItem, conn);
                oCustomerPriceItem.TranslatedDescriptions = this.GetTranslationDescriptions(oCustomerPriceItem, conn);
            }

            return oCustomerPriceItem;
        }

        /// <summary>
        /// Writes the item through AddEditCustomerPriceItem, stores the ID the procedure returns
        /// back on the item, then brings its client and discount code links in line with the item.
        /// It returns true whenever no exception escapes.
        /// </summary>
        public override bool SaveCustomerPriceItem(CustomerPriceItem item)
        {
            bool blnSaved = false;
            SqlCommand oAddEditCommand;

            using (var conn = this.GetSqlConnection())
            {
                oAddEditCommand = new SqlCommand("AddEditCustomerPriceItem", conn);
                oAddEditCommand.CommandType = CommandType.StoredProcedure;
                oAddEditCommand.Parameters.AddWithValue("@ID", item.ID);
                oAddEditCommand.Parameters.AddWithValue("@Desc", item.Description);
                oAddEditCommand.Parameters.AddWithValue("@StartDate", item.StartDate);
                oAddEditCommand.Parameters.AddWithValue("@EndDate", item.EndDate);
                oAddEditCommand.Parameters.AddWithValue("@Type", item.Type);
                oAddEditCommand.Parameters.AddWithValue("@Promotional", item.Promotional);
                oAddEditCommand.Parameters.AddWithValue("@Exclusive", item.Exclusive);
                oAddEditCommand.Parameters.AddWithValue("@AutoApply", item.AutoApply);
                oAddEditCommand.Parameters.AddWithValue("@BrandID", item.BrandID);
                oAddEditCommand.Parameters.AddWithValue("@TieredThresholdValue", item.TieredThresholdValue);
                oAddEditCommand.Parameters.AddWithValue("@TieredThresholdType", item.TieredThresholdType);
                oAddEditCommand.Parameters.AddWithValue("@TieredDiscountValue", item.TieredDiscountValue);
                oAddEditCommand.Parameters.AddWithValue("@TieredDiscountType", item.TieredDiscountType);
                // ExecuteScalar returns the first column of the first row, which is cast to int
                // and stored as the item's ID. The link-saving steps below key on item.ID, so they
                // must run after this assignment for a new item to get its links.
                item.ID = (int)oAddEditCommand.ExecuteScalar();

                this.SaveClientsForCustomerPriceItem(item, conn);
                // Translated descriptions are not written here; only clients and discount codes
                // are synchronized.
                this.SaveDiscountCodesForCustomerPriceItem(item, conn);
                blnSaved = true;
            }

            return blnSaved;
        }

        /// <summary>
        /// Sends one text batch that soft-deletes the item and removes its client, discount code,
        /// quote selection and translation rows.
        /// </summary>
        public override void DeleteCustomerPriceItem(int itemToDelete)
        {
            using (var conn = this.GetSqlConnection())
            {
                // Setting Status to 1 keeps the item row but excludes it from
                // GetAllCustomerPriceItems, whose filter accepts only null or 0. The batch ends by
                // running dbo.UpdateAllUsersLastUpdated.
                var commandText = "UPDATE CustomerPriceItems " +
                    "SET Status = 1 WHERE ID = @ItemID " +
                    "DELETE CustomerPriceItemClients WHERE CustomerPriceItemID = @ItemID " +
                    "DELETE CustomerPriceItemDiscountCodes WHERE CustomerPriceItemID = @ItemID " +
                    "DELETE QuoteManualCustomerPriceItems WHERE CustomerPriceItemID = @ItemID " +
                    "DELETE CustomerPriceItemsTranslations WHERE ID = @ItemID " +
                    "EXEC dbo.UpdateAllUsersLastUpdated";

                SqlCommand oCommand = new SqlCommand(commandText, conn);
                oCommand.CommandType = CommandType.Text;
                oCommand.Parameters.AddWithValue("@ItemID", itemToDelete);
                oCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Maps the current reader row to a new CustomerPriceItem. The reader must already be
        /// positioned on a row. Nullable columns are assigned only when not DBNull, leaving the
        /// object's defaults otherwise.
        /// </summary>
        private CustomerPriceItem GetCustomerPriceItemFromReader(SqlDataReader oReader)
        {
            CustomerPriceItem oNewItem = new CustomerPriceItem();
            oNewItem.ID = Convert.ToInt32(oReader["ID"]);
            oNewItem.Description = oReader["Description"].ToString();
            oNewItem.StartDate = Convert.ToDateTime(oReader["StartDate"]);
            oNewItem.EndDate = Convert.ToDateTime(oReader["EndDate"]);
            oNewItem.Promotional = Convert.ToBoolean(oReader["Promotional"]);
            oNewItem.Exclusive = Convert.ToBoolean(oReader["Exclusive"]);

            if (oReader["TieredThresholdValue"] != DBNull.Value)
            {
                oNewItem.TieredThresholdValue = Convert.ToDouble(oReader["TieredThresholdValue"]);
            }

            if (oReader["TieredThresholdType"] != DBNull.Value)
            {
                // This unboxing cast needs the column's stored type to match the enum's underlying
                // type; a mismatch raises InvalidCastException.
                oNewItem.TieredThresholdType = (CustomerPriceItem.TieredThresholdTypes)oReader["TieredThresholdType"];
            }

            if (oReader["TieredDiscountValue"] != DBNull.Value)
            {
                oNewItem.TieredDiscountValue = Convert.ToDouble(oReader["TieredDiscountValue"]);
            }

            if (oReader["TieredDiscountType"] != DBNull.Value)
            {
                oNewItem.TieredDiscountType = (CustomerPriceItem.TieredDiscountTypes)oReader["TieredDiscountType"];
            }

            if (oReader["AutoApply"] != DBNull.Value)
            {
                oNewItem.AutoApply = Convert.ToBoolean(oReader["AutoApply"]);
            }

            if (oReader["BrandID"] != DBNull.Value)
            {
                oNewItem.BrandID = Convert.ToInt32(oReader["BrandID"]);
            }

            if (oReader["Type"] != DBNull.Value)
            {
                //Database only holds Short read the number type it holds and convert it to an enum
                oNewItem.Type = (CustomerPriceItem.Types)System.Enum.Parse(typeof(CustomerPriceItem.Types), Convert.ToInt16(oReader["Type"]).ToString());
            }

            return oNewItem;
        }

        /// <summary>
        /// this private method gets the clients assigned to a customer price item
        /// </summary>
        /// <param name="item"></param>
        /// <param name="conn"></param>
        /// <returns></returns>
        private ClientsList GetClientsForCustomerPriceItem(CustomerPriceItem item, SqlConnection conn)
        {
            ClientsList myClientsList = new ClientsList();

            Clients oClient;
            // The inner join keeps only link rows whose ClientID exists in dbo.Clients, and NOLOCK
            // reads that table without waiting on its locks.
            var commandText = "SELECT ItemClients.*, AllClients.ClientName, AllClients.IntegrationID FROM CustomerPriceItemClients ItemClients " +
                    "INNER JOIN dbo.Clients AllClients WITH (NOLOCK) ON AllClients.ClientID = ItemClients.ClientID " +
                    "WHERE ItemClients.CustomerPriceItemID = @PromoID ";

            using (var com = new SqlCommand(commandText, conn))
            {

                com.CommandType = CommandType.Text;
                com.Parameters.AddWithValue("@PromoID", item.ID);

                using (var dr = com.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oClient = new Clients();
                        // ClientID is unboxed straight to Guid, so the column must be a non-null
                        // uniqueidentifier.
                        oClient.ClientID = (System.Guid)(dr["ClientID"]);
                        oClient.ClientName = dr["ClientName"].ToString();
                        oClient.IntegrationID = dr["IntegrationID"].ToString();
                        myClientsList.Add(oClient);
                    }
                    dr.Close();
                }
            }

            return myClientsList;
        }

        /// <summary>
        /// Loads the discount codes linked to a price item, sorted by code name, taking names and
        /// descriptions from DiscountCodes and the percentage from the link row's Value column.
        /// </summary>
        private DiscountCodeList GetDiscountCodesForCustomerPriceItem(CustomerPriceItem item, SqlConnection conn)
        {
            var discountCodeList = new DiscountCodeList();
            var commandText = "SELECT ItemCodes.DiscountCodeID, ItemCodes.Value, Disc.Name, Disc.Description, Disc.AutoGenerated FROM CustomerPriceItemDiscountCodes ItemCodes " +
                "JOIN dbo.DiscountCodes Disc WITH (NOLOCK) ON Disc.DiscountCodeID = ItemCodes.DiscountCodeID " +
                "WHERE ItemCodes.CustomerPriceItemID = @ItemID " +
                "ORDER BY Disc.Name";

            using (var com = new SqlCommand(commandText, conn))
            {
                com.CommandType = CommandType.Text;
                com.Parameters.AddWithValue("@ItemID", item.ID);

                using (var dr = com.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        DiscountCode discountCode = new DiscountCode();

                        if (dr["DiscountCodeID"] != DBNull.Value)
                        {
                            discountCode.ID = (System.Guid)dr["DiscountCodeID"];
                        }
                        else
                        {
                            discountCode.ID = System.Guid.Empty;
                        }

                        discountCode.Name = dr["Name"].ToString();
                        discountCode.Description = dr["Description"].ToString();
                        // Percent comes from the link table, so the same discount code can carry a
                        // different percentage on each price item.
                        discountCode.Percent = Convert.ToDouble(dr["Value"]);

                        if (dr["AutoGenerated"] != DBNull.Value)
                        {
                            // The stored value is turned into text and parsed, so either a member
                            // name or its number is accepted.
                            discountCode.AutoGenerated = (DiscountCode.AutoGeneratedTypes)System.Enum.Parse(typeof(DiscountCode.AutoGeneratedTypes), dr["AutoGenerated"].ToString());
                        }

                        discountCodeList.Add(discountCode);
                    }
                }
            }

            return discountCodeList;
        }

        /// <summary>
        /// Returns the item's translated descriptions keyed by LCID, read in LCID order.
        /// </summary>
        private Dictionary<int, string> GetTranslationDescriptions(CustomerPriceItem item, SqlConnection conn)
        {
            var translatedDescriptions = new Dictionary<int, string>();
            var commandText = "select CPT.* from dbo.CustomerPriceItemsTranslations CPT WHERE CPT.ID = @ItemID ORDER BY LCID";

            using (var cmd = new SqlCommand(commandText, conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@ItemID", item.ID);
                var dr = cmd.ExecuteReader();

                while (dr.Read())
                {
                    var lcid = -1;
                    lcid = Convert.ToInt32(dr["LCID"]);
                    var description = dr["Description"].ToString();
                    // Dictionary.Add throws ArgumentException if the table holds two rows with the
                    // same LCID for this item.
                    translatedDescriptions.Add(lcid, description);
                }

                dr.Close();
                return translatedDescriptions;
            }
        }

        /// <summary>
        /// Brings the CustomerPriceItemClients rows into line with item.Clients. Existing rows
        /// whose client is still wanted are kept, rows whose client is gone are deleted, and wanted
        /// clients with no row are inserted. For example, stored clients A and B with wanted
        /// clients B and C delete A, keep B and insert C.
        /// </summary>
        private void SaveClientsForCustomerPriceItem(CustomerPriceItem item, SqlConnection conn)
        {
            ClientsList iClientsList = new ClientsList();
            SqlCommand oCommand;
            var commandText = "SELECT * FROM CustomerPriceItemClients WHERE CustomerPriceItemID = @ItemID";

            oCommand = new SqlCommand(commandText, conn);
            oCommand.CommandType = CommandType.Text;
            oCommand.Parameters.AddWithValue("@ItemID", item.ID);

            SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand);
            // The command builder generates the insert and delete commands used by Update from the
            // select; it needs the key information that AddWithKey loads into the table schema.
            SqlCommandBuilder oCommandBuilder = new SqlCommandBuilder(oAdapter);
            DataSet ds = new DataSet();
            oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            oAdapter.Fill(ds, "CustomerPriceItemClients");

            //add in the current item to the list of clients that we need to add
            //  then go through and process
            iClientsList.AddRange(item.Clients);

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                Clients myItemFoundInList = null;
                foreach (Clients iClient in iClientsList)
                {
                    // Only the first match is removed, so if item.Clients lists B twice and one B
                    // row exists, the second B is still inserted as a new row.
                    if (iClient.ClientID == (System.Guid)dr["ClientID"])
                    {
                        myItemFoundInList = iClient;
                        break;
                    }
                }

                if (myItemFoundInList != null)
                {
                    iClientsList.Remove(myItemFoundInList);
                    dr["CustomerPriceItemID"] = item.ID;
                    dr["ClientID"] = myItemFoundInList.ClientID;
                }
                else
                {
                    // Delete only marks rows that came from Fill, so this loop does not change the
                    // collection it is enumerating; the actual DELETE is sent by Update.
                    dr.Delete();
                }
            }

            //then see if there are any more clients to add (needed for new items) and add them
            foreach (Clients iClient in iClientsList)
            {
                DataRow dr = ds.Tables[0].NewRow();
                dr["CustomerPriceItemID"] = item.ID;
                dr["ClientID"] = iClient.ClientID;
                ds.Tables[0].Rows.Add(dr);
            }

            // All pending inserts and deletes go to the database in this one call, on the
            // connection passed in.
            oAdapter.Update(ds, "CustomerPriceItemClients");
        }

        /// <summary>
        /// Brings the CustomerPriceItemDiscountCodes rows into line with item.DiscountCodes in the
        /// same way as the client links. Kept rows also have Value rewritten with the code's
        /// current Percent, so changing only a percentage on a kept code is written back.
        /// </summary>
        private void SaveDiscountCodesForCustomerPriceItem(CustomerPriceItem item, SqlConnection conn)
        {
            DiscountCodeList oDiscountCodesList = new DiscountCodeList();
            var commandText = "SELECT * FROM CustomerPriceItemDiscountCodes WHERE CustomerPriceItemID = @PromoID";
            SqlCommand oCommand;

            oCommand = new SqlCommand(commandText, conn);
            oCommand.CommandType = CommandType.Text;
            oCommand.Parameters.AddWithValue("@PromoID", item.ID);

            SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand);
            SqlCommandBuilder oCommandBuilder = new SqlCommandBuilder(oAdapter);
            DataSet ds = new DataSet();
            oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            oAdapter.Fill(ds, "CustomerPriceItemDiscountCodes");

            //add in the current item to the list of discountCodes that we need to add
            //  then go through and process
            oDiscountCodesList.AddRange(item.DiscountCodes);

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                DiscountCode oItemFoundInList = null;
                foreach (DiscountCode i in oDiscountCodesList)
                {
                    if (i.ID == (System.Guid)dr["DiscountCodeID"])
                    {
                        oItemFoundInList = i;
                        break;
                    }
                }

                if (oItemFoundInList != null)
                {
                    oDiscountCodesList.Remove(oItemFoundInList);
                    dr["CustomerPriceItemID"] = item.ID;
                    dr["DiscountCodeID"] = oItemFoundInList.ID;
                    // This is the only column in a kept row that can differ from what is stored,
                    // since the row was matched on the same item ID and DiscountCodeID.
                    dr["Value"] = oItemFoundInList.Percent;
                }
                else
                {
                    dr.Delete();
                }
            }

            //then see if there are any more discountCodes to add (needed for new items) and add them
            foreach (DiscountCode discountCode in oDiscountCodesList)
            {
                // New rows take the item's ID, which SaveCustomerPriceItem sets from the procedure
                // result before calling this method.
                DataRow dr = ds.Tables[0].NewRow();
                dr["CustomerPriceItemID"] = item.ID;
                dr["DiscountCodeID"] = discountCode.ID;
                dr["Value"] = discountCode.Percent;
                ds.Tables[0].Rows.Add(dr);
            }

            // Sends the pending inserts, updates and deletes through the commands generated by the
            // command builder.
            oAdapter.Update(ds, "CustomerPriceItemDiscountCodes");
        }
    }
}
