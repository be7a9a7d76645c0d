/*
 * Saves shipping zones, tax codes and sales reps to SQL Server, and reads sales-rep, user-link and
 * quote detail data back, within a partial data-access class. Each save method opens a connection
 * and writes one record as an insert or an update. It then calls UpdateUsersLastServerUpdate on
 * that same connection, and only after the connection is disposed does it hand the saved object to
 * an ERP sync sender, when a configuration flag is on. The read methods build parameterized
 * queries or stored-procedure calls, many of them filtered by the current gUserID. Several take
 * the shared m_oLockObject, so those calls on one instance run one at a time. The two private
 * loaders fill parts of a clsQuotation through a connection that the caller supplies and keeps
 * open.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
                #region "Public Methods"

                /// <summary>
                /// Upserts one shipping zone through a DataAdapter round trip: the SELECT fetches
                /// zero or one row by ShippingZoneID, the row is edited or created, and Update
                /// writes it back as an UPDATE or an INSERT. A database exception escapes to the
                /// caller after the connection is disposed, and the ERP sync step is then skipped
                /// because it sits after the try block.
                /// </summary>
                public override void SaveShippingZone(ShippingZone sz)
                {
                        DataSet oDS = new DataSet();
                        DataRow oDR;
                        // True once an existing row is found; below, it decides whether the row
                        // must still be added to the table so that Update issues an INSERT.
                        bool res = false;

                        SqlConnection oConn = new SqlConnection();

                        try
                        {
                                // sDataBaseLocation is used directly as the connection string
                                // here, while other methods in this class obtain their connection
                                // from GetSqlConnection.
                                oConn.ConnectionString = sDataBaseLocation;
                                oConn.Open();

                                // The SELECT doubles as the template for SqlCommandBuilder, so it
                                // must stay a single-table query that includes the primary key;
                                // otherwise the builder cannot generate the write commands.
                                using (SqlCommand oCmd0 = new SqlCommand("SELECT ShippingZone.* FROM ShippingZone where ShippingZoneID = @ShippingZoneID", oConn))
                                {
                                        oCmd0.CommandType = CommandType.Text;
                                        oCmd0.CommandTimeout = CommandTimeOut;
                                        oCmd0.Parameters.AddWithValue("@ShippingZoneID", sz.ShippingZoneID);

                                        SqlDataAdapter da = new SqlDataAdapter(oCmd0);
                                        // The variable is never read again, but constructing the
                                        // builder attaches it to the adapter. That lets da.Update
                                        // derive INSERT and UPDATE statements from the SELECT;
                                        // without the builder, Update has no commands to run.
                                        SqlCommandBuilder cb = new SqlCommandBuilder(da);

                                        // AddWithKey loads the primary-key schema during Fill,
                                        // which the command builder needs so that the generated
                                        // UPDATE targets the right database row.
                                        da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                                        oDS = new DataSet();
                                        // Only one table is filled, so Tables[0] below is this
                                        // ShippingZone table.
                                        da.Fill(oDS, "ShippingZone");

                                        // Example: an ID with no database row leaves Rows.Count at
                                        // 0, so a detached new row is created and res stays false;
                                        // an existing ID yields one row, which is edited in place.
                                        if (oDS.Tables[0].Rows.Count > 0)
                                        {
                                                oDR = oDS.Tables[0].Rows[0];
                                                res = true;
                                        }
                                        else
                                        {
                                                oDR = oDS.Tables[0].NewRow();
                                                res = false;
                                        }

                                        oDR["ShippingZoneID"] = sz.ShippingZoneID;
                                        oDR["Name"] = sz.Name;
                                        // Whitespace-only or empty notes are stored as NULL, while
                                        // a non-blank value is written untrimmed; Trim is called
                                        // directly, so a null Notes throws NullReferenceException
                                        // here.
                                        if (sz.Notes.Trim().Length > 0)
                                        {
                                                oDR["Notes"] = sz.Notes;
                                        }
                                        else
                                        {
                                                oDR["Notes"] = DBNull.Value;
                                        }

                                        // A NewRow stays detached until it is added; adding it
                                        // marks it Added, so Update emits an INSERT, while an
                                        // edited existing row is already Modified and gets an
                                        // UPDATE.
                                        if (!res)
                                                oDS.Tables[0].Rows.Add(oDR);

                                        // Writes the single pending change while the connection
                                        // opened above is still open, before the
                                        // last-server-update call reuses it.
                                        da.Update(oDS, "ShippingZone");
                                }

                                // 
                                // Update user's last server update
                                // 
                                UpdateUsersLastServerUpdate(oConn);

                                // Closing here and disposing in finally releases the connection on
                                // both the normal path and the exception path.
                                oConn.Close();
                        }
                        finally
                        {
                                if (oConn != null)
                                        oConn.Dispose();
                        }

                        // begin sync this shipping zone data to ERP
                        if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
                        {
                                // Runs after the connection is released and only if the database
                                // save did not throw; it is gated by the quote-header sync flag.
                                SendShippingZoneUpdate(sz);
                        }

                }

                /// <summary>
                /// Saves a tax code with one SQL batch that updates the row with a matching ID or
                /// inserts a new one. It then writes the resulting key back to taxCode.ID so the
                /// caller sees the stored identity. The connection comes from GetSqlConnection and
                /// is disposed by the using block before the optional ERP sync runs.
                /// </summary>
                public override void SaveClientTaxCode(ClientTaxCode taxCode)
                {
                        // The batch returns one scalar on both branches: the existing @ID after an
                        // UPDATE, or SCOPE_IDENTITY() after an INSERT, which is the identity
                        // generated by that INSERT in this scope. On the insert branch @ID plays
                        // no part, so a new record can be sent with any ID not already present,
                        // such as 0.
                        string cmdText = @"  IF EXISTS (SELECT TOP 1 ID FROM ClientsTaxCodes WHERE ID = @ID)
                                BEGIN
	                                UPDATE ClientsTaxCodes SET Name = @Name, City = @City, County = @County, State = @State, GroupOneName = @GroupOneName, 
                                        GroupTwoName = @GroupTwoName, GroupTwoMultiplicative = @GroupTwoMultiplicative, CityRate = @CityRate, 
                                        CountyRate = @CountyRate, StateRate = @StateRate, OtherRate = @OtherRate, TaxExemptType = @TaxExemptType, 
                                        CityGroup = @CityGroup, CountyGroup = @CountyGroup, StateGroup = @StateGroup, OtherGroup = @OtherGroup, 
                                        ShippingTaxableDefault = @ShippingTaxableDefault, HandlingTaxableDefault = @HandlingTaxableDefault,
                                        MiscTaxableDefault = @MiscTaxableDefault, SurTaxRate = @SurTaxRate, SurTaxLimit = @SurTaxLimit, VendorID = @VendorID 
                                    WHERE ID = @ID

	                                SELECT @ID
                                END
                                ELSE
                                BEGIN
	                                INSERT INTO ClientsTaxCodes (Name, City, County, State, GroupOneName, GroupTwoName, GroupTwoMultiplicative, CityRate, CountyRate, 
                                        StateRate, OtherRate, TaxExemptType, CityGroup, CountyGroup, StateGroup, OtherGroup, ShippingTaxableDefault, 
                                        HandlingTaxableDefault, MiscTaxableDefault, SurTaxRate, SurTaxLimit, VendorID)
                                     VALUES (@Name, @City, @County, @State, @GroupOneName, @GroupTwoName, @GroupTwoMultiplicative, @CityRate, @CountyRate, @StateRate,
                                        @OtherRate, @TaxExemptType, @CityGroup, @CountyGroup, @StateGroup, @OtherGroup, @ShippingTaxableDefault, 
                                        @HandlingTaxableDefault, @MiscTaxableDefault, @SurTaxRate, @SurTaxLimit, @VendorID)

	                                SELECT SCOPE_IDENTITY()
                                END";


                        using (SqlConnection connection = GetSqlConnection())
                        {
                                using (SqlCommand cmd = new SqlCommand(cmdText, connection))
                                {
                                        cmd.CommandTimeout = CommandTimeOut;

                                        // Bound for inserts too, because the IF EXISTS test reads
                                        // it.
                                        cmd.Parameters.AddWithValue("ID", taxCode.ID);
                                        // Name is trimmed but never turned into NULL, so an empty
                                        // name is stored as an empty string.
                                        cmd.Parameters.AddWithValue("Name", taxCode.Name.Trim());

                                        // City, County and State are trimmed and sent as NULL when
                                        // empty; they are dereferenced without a null test, so a
                                        // null value throws here.
                                        cmd.Parameters.AddWithValue("City", taxCode.City.Trim().Length > 0 ? (object)taxCode.City.Trim() : DBNull.Value);
                                        cmd.Parameters.AddWithValue("County", taxCode.County.Trim().Length > 0 ? (object)taxCode.County.Trim() : DBNull.Value);
                                        cmd.Parameters.AddWithValue("State", taxCode.State.Trim().Length > 0 ? (object)taxCode.State.Trim() : DBNull.Value);

                                        // Group names are null-checked but not trimmed, so a name
                                        // made of spaces is stored as given, unlike City or
                                        // VendorID.
                                        cmd.Parameters.AddWithValue("GroupOneName", taxCode.GroupOneName != null && taxCode.GroupOneName.Length > 0 ? (object)taxCode.GroupOneName : DBNull.Value);
                                        cmd.Parameters.AddWithValue("GroupTwoName", taxCode.GroupTwoName != null && taxCode.GroupTwoName.Length > 0 ? (object)taxCode.GroupTwoName : DBNull.Value);

                                        cmd.Parameters.AddWithValue("GroupTwoMultiplicative", taxCode.GroupTwoMultiplicative);
                                        cmd.Parameters.AddWithValue("CityRate", taxCode.CityRate);
                                        cmd.Parameters.AddWithValue("CountyRate", taxCode.CountyRate);
                                        cmd.Parameters.AddWithValue("StateRate", taxCode.StateRate);
                                        cmd.Parameters.AddWithValue("OtherRate", taxCode.OtherRate);
                                        cmd.Parameters.AddWithValue("TaxExemptType", taxCode.TaxExemptType);

                                        // The group and taxable-default values are bound through
                                        // Convert.ToInt32 whatever their property type, so these
                                        // columns receive integers; a value outside the Int32
                                        // range throws OverflowException.
                                        cmd.Parameters.AddWithValue("CityGroup", Convert.ToInt32(taxCode.CityGroup));
                                        cmd.Parameters.AddWithValue("CountyGroup", Convert.ToInt32(taxCode.CountyGroup));
                                        cmd.Parameters.AddWithValue("StateGroup", Convert.ToInt32(taxCode.StateGroup));
                                        cmd.Parameters.AddWithValue("OtherGroup", Convert.ToInt32(taxCode.OtherGroup));

                                        cmd.Parameters.AddWithValue("ShippingTaxableDefault", Convert.ToInt32(taxCode.ShippingTaxableDefault));
                                        cmd.Parameters.AddWithValue("HandlingTaxableDefault", Convert.ToInt32(taxCode.HandlingTaxableDefault));
                                        cmd.Parameters.AddWithValue("MiscTaxableDefault", Convert.ToInt32(taxCode.MiscTaxableDefault));

                                        cmd.Parameters.AddWithValue("SurTaxRate", taxCode.SurTaxRate);
                                        cmd.Parameters.AddWithValue("SurTaxLimit", taxCode.SurTaxLimit);
                                        // VendorID is the only string here that is both
                                        // null-checked and trimmed; null, empty and
                                        // whitespace-only values all become NULL.
                                        cmd.Parameters.AddWithValue("VendorID", taxCode.VendorID != null && taxCode.VendorID.Trim().Length > 0 ? (object)taxCode.VendorID.Trim() : DBNull.Value);

                                        // SCOPE_IDENTITY() comes back as a decimal, hence
                                        // Convert.ToInt32 rather than a cast. Example: a new code
                                        // sent with ID 0 and assigned identity 57 leaves
                                        // taxCode.ID at 57, while an update of ID 12 returns 12
                                        // and leaves it unchanged.
                                        var result = cmd.ExecuteScalar();
                                        if (result != null)
                                        {
                                                taxCode.ID = Convert.ToInt32(result);
                                        }

                                        // Called inside the using block so it reuses the same
                                        // connection before disposal; it is skipped if
                                        // ExecuteScalar throws.
                                        UpdateUsersLastServerUpdate(connection);
                                }
                        }

                        // begin sync this client tax code data to ERP
                        if (AppConfig.DataSyncConfiguration.SyncClientDataToERP)
                        {
                                // Gated by the client-data sync flag and run after the connection
                                // is disposed, with the new or existing ID already set on taxCode.
                                SendClientTaxCodeUpdate(taxCode);
                        }
                }

                /// <summary>
                /// Upserts one sales rep with the same adapter round trip as SaveShippingZone: fill
                /// by SalesRepID, edit or create the row, then Update. Before writing, optional
                /// fields are turned into NULL: blank strings, an empty Guid and a territory ID
                /// that is not positive.
                /// </summary>
                public override void SaveSalesPerson(SalesRep salesRep)
                {
                        DataSet oDS = new DataSet();
                        DataRow oDR;
                        // True when the SELECT found an existing row; false means the new row
                        // still has to be added before Update.
                        bool blnAddToServer = false;

                        SqlConnection oConn = new SqlConnection();

                        try
                        {
                                oConn.ConnectionString = sDataBaseLocation;
                                oConn.Open();

                                using (SqlCommand oCmd0 = new SqlCommand("SELECT SalesRep.* FROM SalesRep where SalesRepID = @SalesRepID", oConn))
                                {
                                        oCmd0.CommandType = CommandType.Text;
                                        oCmd0.CommandTimeout = CommandTimeOut;
                                        oCmd0.Parameters.AddWithValue("@SalesRepID", salesRep.SalesRepID);

                                        SqlDataAdapter da = new SqlDataAdapter(oCmd0);
                                        // Must be constructed so that da.Update has generated
                                        // INSERT and UPDATE commands, even though the variable is
                                        // not used again.
                                        SqlCommandBuilder cb = new SqlCommandBuilder(da);

                                        da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                                        oDS = new DataSet();
                                        da.Fill(oDS, "SalesRep");

                                        if (oDS.Tables[0].Rows.Count > 0)
                                        {
                                                oDR = oDS.Tables[0].Rows[0];
                                                blnAddToServer = true;
                                        }
                                        else
                                        {
                                                oDR = oDS.Tables[0].NewRow();
                                                blnAddToServer = false;
                                        }

                                        oDR["SalesRepID"] = salesRep.SalesRepID;
                                        // SalesRepCode is written as given, with none of the
                                        // blank-to-NULL conversion that the fields below get.
                                        oDR["SalesRepCode"] = salesRep.SalesRepCode;
                                        // RepName, Notes and Active follow one rule: a trimmed
                                        // length of zero stores NULL, while a non-blank value is
                                        // written untrimmed; each is dereferenced, so a null value
                                        // throws.
                                        if (salesRep.RepName.Trim().Length > 0)
                                        {
                                                oDR["RepName"] = salesRep.RepName;
                                        }
                                        else
                                        {
                                                oDR["RepName"] = DBNull.Value;
                                        }

                                        if (salesRep.Notes.Trim().Length > 0)
                                        {
                                                oDR["Notes"] = salesRep.Notes;
                                        }
                                        else
                                        {
                                                oDR["Notes"] = DBNull.Value;
                                        }

                                        // Guid.Empty means no linked user and is stored as NULL.
                                        if (salesRep.UserID != System.Guid.Empty)
                                        {
                                                oDR["UserID"] = salesRep.UserID;
                                        }
                                        else
                                        {
                                                oDR["UserID"] = DBNull.Value;
                                        }

                                        if (salesRep.Active.Trim().Length > 0)
                                        {
                                                oDR["Active"] = salesRep.Active;
                                        }
                                        else
                                        {
                                                oDR["Active"] = DBNull.Value;
                                        }

                                        // Example: a SalesTerritoryID of 0 or -1 is stored as
                                        // NULL, while 3 is stored as 3.
                                        if (salesRep.SalesTerritoryID > 0)
                                        {
                                                oDR["SalesTerritoryID"] = salesRep.SalesTerritoryID;
                                        }
                                        else
                                        {
                                                oDR["SalesTerritoryID"] = DBNull.Value;
                                        }

                                        // Only the new, detached row needs adding; an edited
                                        // existing row is already tracked as Modified.
                                        if (!blnAddToServer)
                                                oDS.Tables[0].Rows.Add(oDR);

                                        da.Update(oDS, "SalesRep");
                                }

                                //
                                // Update user's last server update
                                //
                                UpdateUsersLastServerUpdate(oConn);

                                // The connection is closed here only on success; the finally block
                                // disposes it either way.
                                oConn.Close();
                        }
                        finally
                        {
                                if (oConn != null)
                                        oConn.Dispose();
                        }

                        // begin sync this sales rep data to ERP
                        if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
                        {
                                // Uses the quote-header sync flag, the same one SaveShippingZone
                                // checks, and runs only after a successful save.
                                SendSalesRepUpdate(salesRep);
                        }
                }

                /// <summary>
                /// Returns the sales-rep codes linked to the current user (gUserID) through
                /// UsersToSalesRep, in the order the database returns them. The lock serialises
                /// this call with the other members that lock m_oLockObject.
                /// </summary>
                public override List<string> GetUsersToSalesRepCodes()
                {
                        lock (m_oLockObject)
                        {
                                List<string> results = new List<string>();

                                using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
                                {
                                        pplusConn.Open();
                                        // The inner join drops links whose SalesRepID has no
                                        // SalesRep row, and a rep linked twice to the user appears
                                        // twice.
                                        string sqlSelect = "SELECT SalesRepCode FROM UsersToSalesRep INNER JOIN SalesRep ON UsersToSalesRep.SalesRepID = SalesRep.SalesRepID WHERE UsersToSalesRep.UserID = @UserID";
                                        using (SqlCommand cmd = new SqlCommand(sqlSelect, pplusConn))
                                        {
                                                cmd.CommandType = CommandType.Text;
                                                cmd.Parameters.AddWithValue("@UserID", gUserID);
                                                using (SqlDataReader reader = cmd.ExecuteReader())
                                                {
                                                        while (reader.Read())
                                                        {
                                                                // NULL codes are skipped, so the list can be shorter
                                                                // than the number of links; a user with no links
                                                                // gets an empty list rather than null.
                                                                if (!reader.IsDBNull(0))
                                                                        results.Add(reader.GetString(0));
                                                        }
                                                        reader.Close();
                                                        pplusConn.Close();
                                                }
                                        }
                                }

                                return results;
                        }
                }

                /// <summary>
                /// Projects the IDs from GetUsersToSalesRepIDsAndNames, keeping its order and any
                /// duplicates; the lock is held around that call, which takes no lock itself.
                /// </summary>
                public override List<Guid> GetUsersToSalesRepIDs()
                {
                        lock (m_oLockObject)
                        {
                                List<Guid> results = new List<Guid>();

                                foreach (NameGUID salesReps in GetUsersToSalesRepIDsAndNames())
                                {
                                        results.Add(salesReps.ID);
                                }

                                return results;
                        }
                }

                /// <summary>
                /// Calls the GetUsersToSalesReps stored procedure for the current user and maps
                /// each returned row to a NameGUID; no lock is taken here.
                /// </summary>
                public override NameGUIDList GetUsersToSalesRepIDsAndNames()
                {
                        NameGUIDList results = new NameGUIDList();
                        using (SqlConnection conn = GetSqlConnection())
                        {
                                using (SqlCommand cmd = new SqlCommand())
                                {
                                        string cmdText = "[dbo].GetUsersToSalesReps";
                                        cmd.CommandText = cmdText;
                                        cmd.Connection = conn;
                                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                                        cmd.Parameters.AddWithValue("@UserID", this.gUserID);
                                        using (SqlDataReader reader = cmd.ExecuteReader())
                                        {
                                                while (reader.Read())
                                                {
                                                        NameGUID salesRep = new NameGUID();
                                                        // Columns are read by ordinal, so the procedure must
                                                        // return the rep ID first and its name second;
                                                        // GetGuid and GetString throw if either column is
                                                        // NULL.
                                                        salesRep.ID = reader.GetGuid(0);
                                                        salesRep.Name = reader.GetString(1);
                                                        results.Add(salesRep);
                                                }
                                        }
                                }
                        }
                        return results;
                }

                /// <summary>
                /// Maps sales-rep IDs to the user IDs stored on those reps with a single query. An
                /// empty list returns an empty result without opening a connection. Reps with a
                /// NULL UserID and unknown IDs add nothing, and the result follows database order,
                /// not input order.
                /// </summary>
                public override List<Guid> GetUserIDsForSalesPeople(List<Guid> SalesRepIDs)
                {
                        lock (m_oLockObject)
                        {
                                List<Guid> results = new List<Guid>();
                                if (SalesRepIDs.Count > 0)
                                {
                                        SqlConnection pplusConn = new SqlConnection();
                                        try
                                        {
                                                pplusConn.ConnectionString = sDataBaseLocation;
                                                pplusConn.Open();

                                                // Builds one OR clause per ID, each with a numbered
                                                // parameter. Example: three IDs give WHERE
                                                // SalesRepID = @SalesRepID0 OR SalesRepID =
                                                // @SalesRepID1 OR SalesRepID = @SalesRepID2. A
                                                // repeated input ID still matches its row only once.
                                                string sqlSelect = "SELECT UserID FROM SalesRep WHERE SalesRepID = @SalesRepID0";
                                                for (int i = 1; i < SalesRepIDs.Count; i++)
                                                {
                                                        sqlSelect += " OR SalesRepID = @SalesRepID" + i;
                                                }
                                                using (SqlCommand cmd = new SqlCommand(sqlSelect, pplusConn))
                                                {
                                                        cmd.CommandType = CommandType.Text;
                                                        // The parameter names must use the same indexes as
                                                        // the clauses built above, or the query refers to a
                                                        // parameter that was never bound.
                                                        for (int i = 0; i < SalesRepIDs.Count; i++)
                                                        {
                                                                cmd.Parameters.AddWithValue("@SalesRepID" + i, SalesRepIDs[i]);
                                                        }
                                                        using (SqlDataReader reader = cmd.ExecuteReader())
                                                        {
                                                                while (reader.Read())
                                                                {
                                                                        // Two reps linked to the same user each return that
                                                                        // user's ID, so the result can hold duplicates.
                                                                        if (!reader.IsDBNull(0))
                                                                                results.Add(reader.GetGuid(0));
                                                                }
                                                                reader.Close();
                                                                pplusConn.Close();
                                                        }
                                                }
                                        }
                                        finally
                                        {
                                                if (pplusConn != null)
                                                        pplusConn.Dispose();
                                        }
                                }
                                return results;
                        }
                }

                /// <summary>
                /// Gets a connection from GetSqlConnection, delegates to the private overload, and
                /// disposes the connection once the list is returned.
                /// </summary>
                public override SalesRepList GetSalesPeople(Guid? ClientID)
                {
                        using (SqlConnection conn = GetSqlConnection())
                        {
                                return GetSalesPeople(ClientID, conn);
                        }
                }

                /// <summary>
                /// Reads sales reps sorted by RepName. With a null ClientID it returns every rep;
                /// with a value it returns only the reps joined to that client in ClientsToSalesRep
                /// and also fills AssociatedClientExtraField1 from the link row. The caller owns
                /// the connection, which must already be open for ExecuteReader.
                /// </summary>
                private SalesRepList GetSalesPeople(Guid? ClientID, SqlConnection pplusConn)
                {
                        SalesRepList results = new SalesRepList();

                        // This one flag drives the extra column, the join, the parameter and the
                        // extra read below; all four must stay in step, since reading ExtraField1
                        // without selecting it throws.
                        bool isForClient = ClientID != null;

                        // The base columns are always selected; ExtraField1 is appended only for a
                        // client query because it comes from the link table.
                        string sqlSelect = "SELECT SR.SalesRepID,SR.SalesRepCode,SR.RepName,SR.Notes,SR.UserID,SR.Active,SR.SalesTerritoryID";
                        if (isForClient)
                                sqlSelect += ",CTSR.ExtraField1";
                        // NOLOCK lets the read run without taking shared locks, so it can see
                        // uncommitted changes from other transactions.
                        sqlSelect += " FROM SalesRep SR WITH (NOLOCK)";
                        if (isForClient)
                                sqlSelect += " INNER JOIN ClientsToSalesRep CTSR WITH (NOLOCK) ON (CTSR.SalesRepID = SR.SalesRepID AND CTSR.ClientID = @ClientID)";
                        sqlSelect += " ORDER BY SR.RepName";

                        SqlCommand cmd = new SqlCommand(sqlSelect, pplusConn);
                        cmd.CommandType = CommandType.Text;

                        if (isForClient)
                        {
                                // Typed explicitly as UniqueIdentifier and added only when the
                                // join that uses it is present.
                                SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                                param.Value = ClientID.Value;
                                cmd.Parameters.Add(param);
                        }

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                                while (reader.Read())
                                {
                                        SalesRep newRep = new SalesRep();

                                        // SalesRepID is cast directly, so it is expected never to
                                        // be NULL; each other column leaves the SalesRep default
                                        // in place when it is NULL.
                                        newRep.SalesRepID = (Guid)reader["SalesRepID"];
                                        {
                                                object val = reader["SalesRepCode"];
                                                if (val != System.DBNull.Value)
                                                        newRep.SalesRepCode = val.ToString();
                                        }
                                        {
                                                object val = reader["RepName"];
                                                if (val != System.DBNull.Value)
                                                        newRep.RepName = val.ToString();
                                        }
                                        {
                                                object val = reader["Notes"];
                                                if (val != System.DBNull.Value)
                                                        newRep.Notes = val.ToString();
                                        }
                                        {
                                                object val = reader["UserID"];
                                                if (val != System.DBNull.Value)
                                                        newRep.UserID = (Guid)val;
                                        }
                                        {
                                                object val = reader["Active"];
                                                if (val != System.DBNull.Value)
                                                        newRep.Active = val.ToString();
                                        }
                                        {
                                                object val = reader["SalesTerritoryID"];
                                                // Convert.ToInt32 accepts whatever integer type the
                                                // column uses.
                                                if (val != System.DBNull.Value)
                                                        newRep.SalesTerritoryID = Convert.ToInt32(val);
                                        }
                                        if (isForClient)
                                        {
                                                object val = reader["ExtraField1"];
                                                if (val != System.DBNull.Value)
                                                        newRep.AssociatedClientExtraField1 = val.ToString();
                                        }
                                        results.Add(newRep);
                                }
                        }
                        return results;
                }


                #region Forms Support

                /// <summary>
                /// Loads the Custom Order Verification fields
                /// </summary>
                private void LoadCustomVerificationFields(clsQuotation quote, SqlConnection oConn)
                {
                        // Fills quote.OrderVerificationFields from the LoadCustomOrderVerification
                        // procedure. With no row the fields keep their previous values. With a
                        // row, every field is set, and NULL becomes DateTime.MinValue, an empty
                        // string or 0.
                        using (SqlCommand oCmd = new SqlCommand("LoadCustomOrderVerification", oConn))
                        {
                                oCmd.CommandType = CommandType.StoredProcedure;
                                oCmd.CommandTimeout = CommandTimeOut;

                                oCmd.Parameters.AddWithValue("@quoteID", quote.QuotationID);


                                using (SqlDataReader oRead = oCmd.ExecuteReader())
                                {
                                        // Only the first row is read; any further rows returned by
                                        // the procedure are ignored.
                                        if (oRead.Read())
                                        {
                                                // verification fields
                                                if (oRead["verificationCompleteDate"] != DBNull.Value)
                                                {
                                                        // Formatting to text and parsing back cuts the value
                                                        // to whole seconds and gives it an Unspecified Kind;
                                                        // for example, 14:05:30.750 becomes 14:05:30.
                                                        quote.OrderVerificationFields.VerificationCompleteDate = DateTime.ParseExact(((DateTime)oRead["verificationCompleteDate"]).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.VerificationCompleteDate = System.DateTime.MinValue;
                                                }

                                                if (oRead["verificationCompleteEmailDate"] != DBNull.Value)
                                                {
                                                        // The date-only pattern drops the time of day, so
                                                        // the loaded value is always at midnight.
                                                        quote.OrderVerificationFields.VerificationCompleteEmailDate = DateTime.ParseExact(((DateTime)oRead["verificationCompleteEmailDate"]).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.VerificationCompleteEmailDate = System.DateTime.MinValue;
                                                }

                                                if (oRead["verificationDate"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.VerificationDate = DateTime.ParseExact(((DateTime)oRead["verificationDate"]).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.VerificationDate = System.DateTime.MinValue;
                                                }

                                                if (oRead["verifierName"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.VerifierName = oRead["verifierName"].ToString();
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.VerifierName = string.Empty;
                                                }

                                                if (oRead["incidentID"] != DBNull.Value)
                                                {
                                                        // The value is converted through its string form, so
                                                        // any column type whose text is a whole number
                                                        // works; a number outside the int range throws.
                                                        quote.OrderVerificationFields.IncidentID = int.Parse(oRead["incidentID"].ToString());
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.IncidentID = 0;
                                                }

                                                if (oRead["incidentNumber"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.IncidentNumber = oRead["incidentNumber"].ToString();
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.IncidentNumber = string.Empty;
                                                }

                                                if (oRead["VerificationStatus"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.VerificationStatus = oRead["VerificationStatus"].ToString();
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.VerificationStatus = string.Empty;
                                                }

                                                // installation fields
                                                if (oRead["InstallationStartDate"] != DBNull.Value)
                                                {
                                                        // The NULL test uses InstallationStartDate and the
                                                        // read uses installationStartDate; SqlDataReader's
                                                        // name lookup falls back to a case-insensitive
                                                        // match, so both resolve to the same column. The
                                                        // date-only round trip drops the time of day.
                                                        quote.OrderVerificationFields.InstallationStartDate = DateTime.ParseExact(((DateTime)oRead["installationStartDate"]).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.InstallationStartDate = System.DateTime.MinValue;
                                                }

                                                if (oRead["InstallationEndDate"] != DBNull.Value)
                                                {
                                                        // Same case-insensitive lookup and date-only
                                                        // conversion as the start date above.
                                                        quote.OrderVerificationFields.InstallationEndDate = DateTime.ParseExact(((DateTime)oRead["installationEndDate"]).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.InstallationEndDate = System.DateTime.MinValue;
                                                }

                                                if (oRead["InstallationStatus"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.InstallationStatus = oRead["InstallationStatus"].ToString();
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.InstallationStatus = string.Empty;
                                                }

                                                if (oRead["InstallDuration"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.InstallDuration = oRead["InstallDuration"].ToString();
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.InstallDuration = string.Empty;
                                                }

                                                if (oRead["InstallCrew"] != DBNull.Value)
                                                {
                                                        quote.OrderVerificationFields.InstallCrew = oRead["InstallCrew"].ToString();
                                                }
                                                else
                                                {
                                                        quote.OrderVerificationFields.InstallCrew = string.Empty;
                                                }
                                        }
                                }
                        }
                }
                #endregion

                #region Quotation Header
                /// <summary>
                /// Loads the Quotes2 Fields
                /// </summary>
                private void LoadQuotes2Fields(clsQuotation quote, SqlConnection oConn)
                {
                        // Loads the extra per-quote columns from Quotes2 by ordinal. When no row
                        // exists, only HashCodeTypeVersion is set, to Initial. The other four
                        // properties keep whatever the quote already held, as they also do when
                        // their column is NULL.
                        SqlCommand oCmd;
                        SqlDataReader oRead = null;

                        // The order of this column list is relied on below, where each value is
                        // read by a running ordinal; inserting or reordering columns here shifts
                        // every later read.
                        using (oCmd = new SqlCommand("SELECT HashCodeTypeVersion,MyBuildTokenId,PriceLockExpiration,PriceLockReference,WebCustomerID FROM Quotes2 WHERE QuoteID = @QuoteID", oConn))
                        {
                                oCmd.CommandTimeout = CommandTimeOut;
                                oCmd.Parameters.AddWithValue("@QuoteID", quote.QuotationID);

                                using (oRead = oCmd.ExecuteReader())
                                {
                                        if (oRead.Read())
                                        {
                                                int ord = 0;
                                                // ord++ yields the current index and then advances,
                                                // so the five reads take columns 0 to 4 in SELECT
                                                // order.
                                                object val = oRead[ord++];
                                                // A NULL version is treated like a missing row, as
                                                // Initial; otherwise the stored integer is cast to
                                                // the enum, so any number is accepted, including one
                                                // with no named member.
                                                if (val == DBNull.Value)
                                                        quote.HashCodeTypeVersion = ParadigmPlus.WebCommon.QuoteHashCodeTypeVersion.Initial;
                                                else
                                                        quote.HashCodeTypeVersion = (ParadigmPlus.WebCommon.QuoteHashCodeTypeVersion)Convert.ToInt32(val);

                                                val = oRead[ord++];
                                                if (val != DBNull.Value) quote.MyBuildTokenId = (Guid)val;

                                                val = oRead[ord++];
                                                if (val != DBNull.Value) quote.PriceLockExpiration = Convert.ToDateTime(val);

                                                val = oRead[ord++];
                                                if (val != DBNull.Value) quote.PriceLockReference = Convert.ToDateTime(val);

                                                val = oRead[ord++];
                                                if (val != DBNull.Value) quote.WebCustomerID = Convert.ToInt32(val);
                                        }
                                        else
                                        {
                                                // A quote with no Quotes2 row still gets a defined
                                                // hash-code version, matching the NULL case above.
                                                quote.HashCodeTypeVersion = ParadigmPlus.WebCommon.QuoteHashCodeTypeVersion.Initial;
                                        }
                                }
                        }
                }
                #endregion


                #endregion
    }
}
