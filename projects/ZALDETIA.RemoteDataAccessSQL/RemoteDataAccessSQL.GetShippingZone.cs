/*
 * Reads, deletes and saves shipping zones, shipping methods, shipping branches, sales people, pay
 * terms, sales territories, order types and business segments in a SQL Server database, and reads
 * postal codes and purchase order status codes. Most public methods open their own SqlConnection
 * from sDataBaseLocation, while the list methods take one from GetSqlConnection and pass it,
 * already open, to private overloads that do the reading. The delete and save methods, except
 * those for order types and business segments, call UpdateUsersLastServerUpdate on the same
 * connection after their writes. Every delete and save method then calls a matching Send...Update
 * or Send...Delete when AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP is set. Of
 * all these methods, only GetShippingZoneList holds m_oLockObject.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Security.Cryptography;
using TormeVex;
using ZALDETIA.IDataAccess;
using System.Data.SqlClient;
using TormeVex.Scheduling;
using TormeVex.Quotation;
using System.Net.Http;
using System.Data.Common;
using System.Text;
using TormeVex.Security;
using System.Windows;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns a freshly constructed ShippingZone, filled only when exactly one row matches;
        /// with zero or more than one match the caller gets the default object, not null.
        /// ShippingZoneID and Name are cast directly, so a NULL in either column throws
        /// InvalidCastException, while a NULL Notes just leaves the property at its default.
        /// </summary>
        public override ShippingZone GetShippingZone(Guid ID)
        {
            DataSet dsZones;
            ShippingZone oShipZone = new ShippingZone();
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                // Guid.ToString gives the hyphenated 32-digit form, which SQL Server converts when
                // comparing it with the ShippingZoneID column.
                using (SqlCommand cmd = new SqlCommand("SELECT ShippingZone.* FROM ShippingZone Where ShippingZoneID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    dsZones = new DataSet();
                    // The DataSet is new, so the table Fill creates is the only one and Tables[0]
                    // is the same table as Tables["ShippingZone"].
                    da.Fill(dsZones, "ShippingZone");
                    if (dsZones.Tables[0].Rows.Count == 1)
                    {
                        DataRow dr = dsZones.Tables[0].Rows[0];
                        oShipZone.ShippingZoneID = (Guid)dr["ShippingZoneID"];
                        oShipZone.Name = (string)dr["Name"];
                        if (dr["Notes"] != System.DBNull.Value)
                        {
                            oShipZone.Notes = (string)dr["Notes"];
                        }
                    }
                    pplusConn.Close();
                }
            }

            return oShipZone;
        }

        /// <summary>
        /// Reads with the caller's connection, which must already be open; this overload neither
        /// opens nor closes it. The ordinals 0, 1 and 2 follow the SELECT column order, so
        /// reordering that list means changing the indexes too.
        /// </summary>
        private ShippingZoneList GetShippingZoneList(SqlConnection pplusConn)
        {
            ShippingZoneList dsZones = new ShippingZoneList();

            //Get the Shipping Zones
            SqlCommand cmd = new SqlCommand("SELECT ShippingZoneID, Name, Notes FROM ShippingZone ORDER BY Name", pplusConn);
            using (SqlDataReader zReader = cmd.ExecuteReader())
            {
                while (zReader.Read())
                {
                    ShippingZone oZone = new ShippingZone();
                    // Every column is NULL-checked, so a row with a NULL value still produces a
                    // zone, with that property left at its default.
                    if (!zReader.IsDBNull(0))
                    {
                        oZone.ShippingZoneID = zReader.GetGuid(0);
                    }
                    if (!zReader.IsDBNull(1))
                    {
                        oZone.Name = zReader.GetString(1);
                    }
                    if (!zReader.IsDBNull(2))
                    {
                        oZone.Notes = zReader.GetString(2);
                    }
                    // Rows arrive sorted by Name as the server collates them, and the list keeps
                    // that order.
                    dsZones.Add(oZone);
                }
            }

            return dsZones;
        }

        /// <summary>
        /// Callers are serialised on m_oLockObject. The private overload runs a reader at once, so
        /// the connection from GetSqlConnection must come back open. The using block disposes the
        /// connection after the list is built, and only then is the lock released.
        /// </summary>
        public override ShippingZoneList GetShippingZoneList()
        {
            lock (m_oLockObject)
            {
                using (SqlConnection pplusConn = GetSqlConnection())
                {
                    return GetShippingZoneList(pplusConn);
                }
            }
        }

        /// <summary>
        /// Returns the raw rows with every ShippingZone column in a table named ShippingZone,
        /// sorted by Name; unlike GetShippingZoneList it takes no lock and opens its own
        /// connection.
        /// </summary>
        public override DataSet GetShippingZones()
        {
            DataSet dsZones;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ShippingZone.* FROM ShippingZone ORDER BY Name", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    dsZones = new DataSet();
                    da.Fill(dsZones, "ShippingZone");
                    pplusConn.Close();
                }
            }

            return dsZones;
        }

        /// <summary>
        /// Follows the same one-row rule as GetShippingZone, returning a default ShippingMethod on
        /// zero or duplicate matches. AlwaysVisible, Name, ShippingMethodID, TrackingNumberType,
        /// TruckingMethodType, UseCalender and VisibleToConsumer are read without NULL checks, so a
        /// NULL in any of them throws. The (int) unboxing also requires both type columns to be
        /// stored as int.
        /// </summary>
        public override ShippingMethod GetShippingMethod(Guid ID)
        {
            DataSet dsMethods;
            ShippingMethod oShipMethod = new ShippingMethod();
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ShippingMethods.* FROM ShippingMethods where ShippingMethodID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    dsMethods = new DataSet();
                    da.Fill(dsMethods, "ShippingMethods");
                    if (dsMethods.Tables[0].Rows.Count == 1)
                    {
                        DataRow dr = dsMethods.Tables[0].Rows[0];
                        oShipMethod.AlwaysVisible = Convert.ToBoolean(dr["AlwaysVisible"]);
                        oShipMethod.Name = (string)dr["Name"];
                        if (dr["Notes"] != System.DBNull.Value)
                        {
                            oShipMethod.Notes = (string)dr["Notes"];
                        }

                        // ExtraData1 feeds AccountingNote and ExtraData2 feeds FreightCode;
                        // GetShippingMethods uses the same mapping, so a change here belongs there
                        // too.
                        if (dr["ExtraData1"] != System.DBNull.Value)
                        {
                            oShipMethod.AccountingNote = (string)dr["ExtraData1"];
                        }
                        if (dr["ExtraData2"] != System.DBNull.Value)
                        {
                            oShipMethod.FreightCode = (string)dr["ExtraData2"];
                        }
                        oShipMethod.ShippingMethodID = (Guid)dr["ShippingMethodID"];
                        oShipMethod.TrackingNumberType = (ShippingInfoTypes)((int)dr["TrackingNumberType"]);
                        oShipMethod.TruckingMethodType = (ShippingInfoTypes)((int)dr["TruckingMethodType"]);
                        oShipMethod.UseCalender = Convert.ToBoolean(dr["UseCalender"]);
                        oShipMethod.VisibleToConsumer = Convert.ToBoolean(dr["VisibleToConsumer"]);
                        if (dr["NeedTrailer"] != System.DBNull.Value)
                        {
                            oShipMethod.NeedTrailer = Convert.ToBoolean(dr["NeedTrailer"]);
                        }
                        if (dr["DefaultFOB"] != System.DBNull.Value)
                        {
                            // The stored number goes through Convert.ToInt32 and is cast to FOB
                            // with no check that it names a defined member.
                            oShipMethod.DefaultFOB = (FOB)Convert.ToInt32(dr["DefaultFOB"]);
                        }
                    }
                    pplusConn.Close();
                }
            }
            return oShipMethod;
        }

        /// <summary>
        /// Builds the query from three cases of ClientShippingID. Null adds no join and no
        /// AlwaysVisible filter. Guid.Empty adds no join but keeps only AlwaysVisible methods. Any
        /// other value left-joins that address's rows in ClientShippingAddrToShipMethod and keeps
        /// methods that are AlwaysVisible or linked. For example, a non-empty ID with
        /// OnlyVisibleToConsumer true yields "... FROM ShippingMethods SM LEFT OUTER JOIN ... WHERE
        /// (SM.VisibleToConsumer = 1) AND (SM.AlwaysVisible = 1 OR CSASM.ShippingMethodID IS NOT
        /// NULL) ORDER BY SM.Name".
        /// </summary>
        private ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer, SqlConnection pplusConn)
        {
            ShippingMethodList dsMethods = new ShippingMethodList();
                string sSQL = "SELECT SM.ShippingMethodID,SM.Name,SM.Notes,SM.TrackingNumberType,SM.TruckingMethodType,SM.AlwaysVisible,SM.UseCalender,SM.DefaultFOB,SM.ExtraData1,SM.ExtraData2,SM.NeedTrailer";
                // VisibleToConsumer is selected only when it is not already fixed by the filter;
                // the reading loop depends on this at its OnlyVisibleToConsumer branch.
                if (!OnlyVisibleToConsumer)
                {
                    sSQL += ",SM.VisibleToConsumer";
                }

                // The RelateFOB column, the join and the RelateFOB read in the loop all share this
                // same condition; changing one without the others makes the SQL refer to an
                // unjoined alias or makes the reader ask for a missing column, which throws
                // IndexOutOfRangeException.
                if (ClientShippingID != null && ClientShippingID != Guid.Empty)
                {
                    sSQL += ",CSASM.DefaultFOB AS RelateFOB";
                }

                sSQL += " FROM ShippingMethods SM";
                
                if (ClientShippingID != null && ClientShippingID != Guid.Empty)
                {
                    sSQL += " LEFT OUTER JOIN ClientShippingAddrToShipMethod CSASM ON (CSASM.ShippingMethodID = SM.ShippingMethodID AND CSASM.ClientShipAddrID = @ClientShipAddrID)";
                }

                // Tracks whether WHERE has been written, so that a later filter is joined with AND
                // instead of a second WHERE.
                bool bWhereAdded = false;
                if (OnlyVisibleToConsumer)
                {
                    if (bWhereAdded)
                    {
                        sSQL += " AND ";
                    }
                    else
                    {
                        sSQL += " WHERE ";
                        bWhereAdded = true;
                    }
                    sSQL += "(SM.VisibleToConsumer = 1)";
                }

                // This test is only for null, so Guid.Empty still adds the AlwaysVisible filter;
                // the join-based OR below is skipped for it.
                if (ClientShippingID != null)
                {
                    if (bWhereAdded)
                    {
                        sSQL += " AND ";
                    }
                    else
                    {
                        sSQL += " WHERE ";
                        bWhereAdded = true;
                    }
                    sSQL += "(SM.AlwaysVisible = 1";
                    // The OR refers to the CSASM alias, which exists only when the join was added
                    // earlier, so this guard must stay in step with that one.
                    if (ClientShippingID != Guid.Empty)
                    {
                        sSQL += " OR CSASM.ShippingMethodID IS NOT NULL";
                    }
                    sSQL += ")";
                }

                sSQL += " ORDER BY SM.Name";

                SqlCommand cmd = new SqlCommand(sSQL, pplusConn);
                cmd.CommandType = CommandType.Text;
                cmd.CommandTimeout = CommandTimeOut;
                if (ClientShippingID != null && ClientShippingID != Guid.Empty)
                {
                    // The address ID goes in as a typed uniqueidentifier parameter matched by
                    // @ClientShipAddrID in the join clause.
                    SqlParameter param = new SqlParameter("@ClientShipAddrID", SqlDbType.UniqueIdentifier);
                    param.Value = ClientShippingID.Value;
                    cmd.Parameters.Add(param);
                }
                using (SqlDataReader zReader = cmd.ExecuteReader())
                {
                    while (zReader.Read())
                    {
                        ShippingMethod oShipMethod = new ShippingMethod();
                        // ShippingMethodID is cast without a NULL check, so every row must carry
                        // one.
                        oShipMethod.ShippingMethodID = (Guid)zReader["ShippingMethodID"];
                        object o = zReader["Name"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.Name = o.ToString();
                        }
                        o = zReader["Notes"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.Notes = o.ToString();
                        }
                        // Here the column was not selected, and the WHERE clause already ensures
                        // the value is 1, so the flag is set directly instead of being read.
                        if (OnlyVisibleToConsumer)
                        {
                            oShipMethod.VisibleToConsumer = true;
                        }
                        else
                        {
                            o = zReader["VisibleToConsumer"];
                            if (o != System.DBNull.Value)
                            {
                                // Flags are true only when the value converts to exactly 1, so a
                                // bit true becomes 1 and true, and a stored 2 would give false;
                                // NeedTrailer below uses Convert.ToBoolean, where any nonzero
                                // number is true.
                                oShipMethod.VisibleToConsumer = (Convert.ToInt32(o) == 1);
                            }
                        }
                        o = zReader["TrackingNumberType"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.TrackingNumberType = (ShippingInfoTypes)(Convert.ToInt32(o));
                        }
                        o = zReader["TruckingMethodType"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.TruckingMethodType = (ShippingInfoTypes)(Convert.ToInt32(o));
                        }
                        o = zReader["AlwaysVisible"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.AlwaysVisible = (Convert.ToInt32(o) == 1);
                        }
                        o = zReader["UseCalender"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.UseCalender = (Convert.ToInt32(o) == 1);
                        }
                        o = zReader["DefaultFOB"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.DefaultFOB = (FOB)Convert.ToInt32(o);
                        }
                        o = zReader["ExtraData1"];
                        if (o != System.DBNull.Value)
                        {
                            // Direct string casts require ExtraData1 and ExtraData2 to be text
                            // columns.
                            oShipMethod.AccountingNote = (string)o;
                        }
                        o = zReader["ExtraData2"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.FreightCode = (string)o;
                        }

                        o = zReader["NeedTrailer"];
                        if (o != System.DBNull.Value)
                        {
                            oShipMethod.NeedTrailer = Convert.ToBoolean(o);
                        }
                        if (ClientShippingID != null && ClientShippingID != Guid.Empty)
                        {
                            o = zReader["RelateFOB"];
                            if (o != System.DBNull.Value)
                            {
                                // Because of the left join, a method listed only for being
                                // AlwaysVisible has no link row, so RelateFOB is NULL and
                                // ShippingAddressDefaultFOB keeps its default.
                                oShipMethod.ShippingAddressDefaultFOB = (FOB)Convert.ToInt32(o);
                            }
                        }
                        dsMethods.Add(oShipMethod);
                    }
                }

                return dsMethods;
            }

        /// <summary>
        /// Opens a connection per call and, unlike GetShippingZoneList, takes no lock.
        /// </summary>
        public override ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                return GetShippingMethods(ClientShippingID, OnlyVisibleToConsumer, pplusConn);
            }
        }

        /// <summary>
        /// Deletes the branch row, then calls UpdateUsersLastServerUpdate on the same connection,
        /// and calls SendShippingBranchDelete only after the connection is disposed. An ID with no
        /// row deletes nothing but still runs both follow-up steps.
        /// </summary>
        public override void DeleteShippingBranch(Guid ID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("delete FROM ShippingBranch where ShippingBranchID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                    UpdateUsersLastServerUpdate(pplusConn);
                    pplusConn.Close();
                }
            }

            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendShippingBranchDelete(ID);
            }
        }
        
        /// <summary>
        /// Deletes the address-to-method link rows before the method row, so no
        /// ClientShippingAddrToShipMethod row is left naming a removed method. The two deletes are
        /// separate statements with no transaction, so if the second fails the links are already
        /// gone.
        /// </summary>
        public override void DeleteShippingMethod(Guid ID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("delete FROM ClientShippingAddrToShipMethod where ShippingMethodID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
  
                using (SqlCommand cmd = new SqlCommand("delete FROM ShippingMethods where ShippingMethodID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
               
                UpdateUsersLastServerUpdate(pplusConn);
                pplusConn.Close();
            }
           
            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendShippingMethodDelete(ID);
            }
        }

        /// <summary>
        /// Removes only the ShippingZone row; no related table is touched here, then the usual
        /// update stamp and optional sync follow.
        /// </summary>
        public override void DeleteShippingZone(Guid ID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("delete FROM ShippingZone where ShippingZoneID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
               
                UpdateUsersLastServerUpdate(pplusConn);
                pplusConn.Close();
            }
           
            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendShippingZoneDelete(ID);
            }
        }

        /// <summary>
        /// Clears the ClientsToSalesRep links before the SalesRep row, in two statements without a
        /// transaction.
        /// </summary>
        public override void DeleteSalesPerson(Guid ID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("delete FROM ClientsToSalesRep where SalesRepID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
                using (SqlCommand cmd = new SqlCommand("delete FROM SalesRep where SalesRepID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
                UpdateUsersLastServerUpdate(pplusConn);
                pplusConn.Close();
            }
            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendSalesRepDelete(ID);
            }
        }

        /// <summary>
        /// Clears the ClientsToPayTerms links before the PayTerms row, in two statements without a
        /// transaction.
        /// </summary>
        public override void DeletePayTerm(Guid ID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("delete FROM ClientsToPayTerms where PayTermsID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = new SqlCommand("delete FROM PayTerms where PayTermsID = '" + ID.ToString() + "'", pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
                UpdateUsersLastServerUpdate(pplusConn);
                pplusConn.Close();
            }
            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendPayTermsDelete(ID);
            }
        }

        #region ClientShippingAddrToShipMethod

        /// <summary>
        /// Removes every method link for one client shipping address on the caller's open
        /// connection. The command carries no transaction, and SqlCommand refuses to execute on a
        /// connection with a pending local SqlTransaction, so callers must not have one open.
        /// </summary>
        private void DeleteClientShipToShipMethods(SqlConnection pplusConn, Guid clientShipID)
        {
            using (SqlCommand cmd = new SqlCommand("DELETE FROM ClientShippingAddrToShipMethod WHERE ClientShipAddrID = @ClientShipID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@ClientShipID", clientShipID);
                cmd.ExecuteNonQuery();
            }
        }

        #endregion

        #region ClientsToSalesRep
        /// <summary>
        /// Removes all sales rep links for one client on the caller's open connection, with the
        /// same no-transaction rule as DeleteClientShipToShipMethods.
        /// </summary>
        private void DeleteClientToSalesRep(SqlConnection pplusConn, Guid clientID)
        {
            using (SqlCommand cmd = new SqlCommand("DELETE FROM ClientsToSalesRep WHERE ClientID = @ClientID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@ClientID", clientID);
                cmd.ExecuteNonQuery();
            }
        }
        #endregion

        #region ClientsToPayTerms
       
        /// <summary>
        /// Removes all pay term links for one client on the caller's open connection, with the same
        /// no-transaction rule as DeleteClientShipToShipMethods.
        /// </summary>
        private void DeleteClientToPayTerms(SqlConnection pplusConn, Guid clientID)
        {
            using (SqlCommand cmd = new SqlCommand("DELETE FROM ClientsToPayTerms WHERE ClientID = @ClientID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@ClientID", clientID);
                cmd.ExecuteNonQuery();
            }
        }
        #endregion

        /// <summary>
        /// Shorthand used by the delete and save methods here: externalOnly is false and no
        /// transaction is passed.
        /// </summary>
        private void UpdateUsersLastServerUpdate(SqlConnection pplusConn)
        {
            UpdateUsersLastServerUpdate(pplusConn, false, null);
        }

        /// <summary>
        /// Passes all three arguments unchanged to
        /// DiscountCodeDataAccess.UpdateUsersLastServerUpdate.
        /// </summary>
        private void UpdateUsersLastServerUpdate(SqlConnection conn, bool externalOnly, SqlTransaction trans)
        {
            DiscountCodeDataAccess.UpdateUsersLastServerUpdate(conn, externalOnly, trans);
        }


        #region PostalCodes

        /// <summary>
        /// A null postal code becomes an empty string, because a SqlParameter whose Value is null
        /// counts as not supplied and the query would fail. No CommandTimeout is set, so the
        /// default of 30 seconds applies here.
        /// </summary>
        public override DataSet GetPostalCodes(string PostalCode)
        {
            DataSet dsPostalCodes;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("select * from PostalCodeMaster where PostalCode = @PostalCode", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@PostalCode", PostalCode ?? string.Empty);
                    dsPostalCodes = new DataSet();
                    // Any exception from Fill is swallowed and an empty, column-less
                    // PostalCodeMaster table is added, so callers still find Tables[0] but must
                    // not expect its columns to exist.
                    try
                    {
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        da.Fill(dsPostalCodes, "PostalCodeMaster");
                    }
                    catch
                    {
                        dsPostalCodes.Tables.Add("PostalCodeMaster");
                    }
                    pplusConn.Close();
                }
            }

            return dsPostalCodes;
        }

        #endregion

        #region POLineItemStatusCode
        /// <summary>
        /// GetInt32 and GetString are used without NULL checks, so a NULL ID or Name throws
        /// SqlNullValueException. The query has no ORDER BY, so the list follows whatever order the
        /// server returns.
        /// </summary>
        public override POLineItemStatusCodeList GetPOLineItemStatusCodes()
        {
            POLineItemStatusCodeList POLineitemstatuscodelist = new POLineItemStatusCodeList();
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name FROM POLineItemStatusCodes", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            POLineItemStatusCode polineitemstatuscode = new POLineItemStatusCode();
                            polineitemstatuscode.ID = dr.GetInt32(0);
                            polineitemstatuscode.Name = dr.GetString(1);
                            POLineitemstatuscodelist.Add(polineitemstatuscode);
                        }
                        dr.Close();
                        pplusConn.Close();
                    }
                }
            }

            return POLineitemstatuscodelist;
        }
        #endregion

        #region POHeaderStatusCode
        /// <summary>
        /// Header codes come from POHeaderStatusCodes but are returned in the same list and item
        /// types as line-item codes, with the same column rules and no ordering.
        /// </summary>
        public override POLineItemStatusCodeList GetPOHeaderStatusCodes()
        {
            POLineItemStatusCodeList POHeaderstatuscodelist = new POLineItemStatusCodeList();
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name FROM POHeaderStatusCodes", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            POLineItemStatusCode poheaderstatuscode = new POLineItemStatusCode();
                            poheaderstatuscode.ID = dr.GetInt32(0);
                            poheaderstatuscode.Name = dr.GetString(1);
                            POHeaderstatuscodelist.Add(poheaderstatuscode);
                        }
                        dr.Close();
                        pplusConn.Close();
                    }
                }
            }

            return POHeaderstatuscodelist;
        }
        #endregion

        #region Pay Term

        /// <summary>
        /// Loads the row with this PayTermsID, or creates a new one, writes every field, and lets
        /// SqlCommandBuilder generate the matching INSERT or UPDATE when da.Update runs. If more
        /// than one row matched, only the first is edited.
        /// </summary>
        public override void SavePayTerm(PayTerms payTerm)
        {
            DataSet dsPayTerms;
            DataRow dr;
            bool bExisting = false;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT PayTerms.* FROM PayTerms where PayTermsID = '" + payTerm.PayTermsID.ToString() + "'", pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    // The builder needs the SELECT to return a primary key or unique column to
                    // produce UPDATE and DELETE commands, which is why key schema is loaded next.
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    // This must be set before Fill so that the table gets its key information.
                    da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    dsPayTerms = new DataSet();
                    da.Fill(dsPayTerms, "PayTerms");
                    if (dsPayTerms.Tables[0].Rows.Count > 0)
                    {
                        dr = dsPayTerms.Tables[0].Rows[0];
                        bExisting = true;
                    }
                    else
                    {
                        dr = dsPayTerms.Tables[0].NewRow();
                        bExisting = false;
                    }
                    dr["PayTermsID"] = payTerm.PayTermsID;
                    dr["PayTermsCode"] = payTerm.PayTermsCode;
                    // The bool is stored as 0 or 1.
                    dr["AlwaysVisible"] = Convert.ToInt32(payTerm.AlwaysVisible);
                    // Abbrev, Terms and Notes must not be null, or Trim throws
                    // NullReferenceException. Blank or whitespace-only text is stored as NULL, and
                    // other text is stored untrimmed: "  " becomes NULL, while " N30 " is saved as
                    // " N30 ".
                    if (payTerm.Abbrev.Trim().Length > 0)
                    {
                        dr["Abbrev"] = payTerm.Abbrev;
                    }
                    else
                    {
                        dr["Abbrev"] = System.DBNull.Value;
                    }
                    if (payTerm.Terms.Trim().Length > 0)
                    {
                        dr["Terms"] = payTerm.Terms;
                    }
                    else
                    {
                        dr["Terms"] = System.DBNull.Value;
                    }
                    if (payTerm.Notes.Trim().Length > 0)
                    {
                        dr["Notes"] = payTerm.Notes;
                    }
                    else
                    {
                        dr["Notes"] = System.DBNull.Value;
                    }
                    dr["DiscountPct"] = payTerm.DiscountPct;
                    dr["DiscountDay"] = payTerm.DiscountDay;
                    dr["InvoiceDay"] = payTerm.InvoiceDay;

                    // NewRow returns a detached row, and only Rows.Add attaches it so that Update
                    // inserts it; an existing row is already in the table and is marked modified
                    // by the assignments above.
                    if (!bExisting)
                    {
                        dsPayTerms.Tables[0].Rows.Add(dr);
                    }
                    da.Update(dsPayTerms, "PayTerms");
                    UpdateUsersLastServerUpdate(pplusConn);
                    pplusConn.Close();
                }
            }
            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendPayTermsUpdate(payTerm);
            }
        }

        #endregion

        #region Sales Territories

        public override void SaveSalesTerritory(SalesTerritory salesTerritory)
        {
            string query = @"  IF EXISTS (SELECT TOP 1 ID FROM SalesTerritories WHERE ID = @ID)
                                BEGIN
	                                UPDATE SalesTerritories SET Name = @Name WHERE ID = @ID
	                                SELECT @ID
                                END
                                ELSE
                                BEGIN
	                                INSERT INTO SalesTerritories (Name) VALUES (@Name)
	                                SELECT SCOPE_IDENTITY()
                                END";
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(query, pplusConn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.AddWithValue("ID", salesTerritory.ID);
                    cmd.Parameters.AddWithValue("Name", (salesTerritory.Name.Trim().Length > 0 ? salesTerritory.Name.Trim() : (object)DBNull.Value));
                    object result = cmd.ExecuteScalar();
                    // SCOPE_IDENTITY() comes back as a decimal, which Convert.ToInt32 turns into
                    // the int ID.
                    if (result != null)
                    {
                        salesTerritory.ID = Convert.ToInt32(result);
                    }
                    UpdateUsersLastServerUpdate(pplusConn);
                }
            }

            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendSalesTerritoryUpdate(salesTerritory);
            }
        }

        /// <summary>
        /// Deletes the territory and then sets SalesTerritoryID to NULL in Clients and SalesRep, so
        /// those rows remain but no longer reference it. The three statements run separately with
        /// no transaction.
        /// </summary>
        public override void DeleteSalesTerritory(int salesTerritoryID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("DELETE FROM SalesTerritories WHERE ID = " + salesTerritoryID.ToString(), pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
                using (SqlCommand cmd = new SqlCommand("UPDATE Clients SET SalesTerritoryID = NULL WHERE SalesTerritoryID = " + salesTerritoryID.ToString(), pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }
                using (SqlCommand cmd = new SqlCommand("UPDATE SalesRep SET SalesTerritoryID = NULL WHERE SalesTerritoryID = " + salesTerritoryID.ToString(), pplusConn))
                {
                    cmd.ExecuteNonQuery();
                }

                UpdateUsersLastServerUpdate(pplusConn);
                pplusConn.Close();
            }

            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendSalesTerritoryDelete(salesTerritoryID);
            }
        }

        #endregion

        #region OrderType

        public override void SaveOrderType(OrderType orderType)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("AddEditOrderTypes", pplusConn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", orderType.ID);
                    cmd.Parameters.AddWithValue("@Name", orderType.DisplayName.Trim());
                    cmd.Parameters.AddWithValue("@IsDefault", orderType.IsDefault);
                    cmd.Parameters.AddWithValue("@HardcodedType", orderType.HardcodedType);
                    cmd.Parameters.AddWithValue("@RequiresRetention", DBNull.Value);
                    cmd.Parameters.AddWithValue("@SecuritySetting", orderType.SecuritySetting);

                    object result = cmd.ExecuteScalar();
                    if (orderType.ID == -1 && result != DBNull.Value)
                    {
                        orderType.ID = Convert.ToInt32(result.ToString());
                    }
                }
            }

            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendOrderTypeUpdate(orderType);
            }
        }

        /// <summary>
        /// Here the sync call is made inside the using block, while the connection is still open,
        /// and only after DeleteOrderTypes succeeds; an exception from the procedure skips it.
        /// </summary>
        public override void DeleteOrderType(int orderTypeID)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("DeleteOrderTypes", pplusConn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", orderTypeID);
                    cmd.ExecuteNonQuery();
                    if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
                    {
                        SendOrderTypeDelete(orderTypeID);
                    }
                }
            }
        }

        #endregion

        #region BusinessSegment

        /// <summary>
        /// Uses the same -1 rule as SaveOrderType to take the ID returned by
        /// AddEditBusinessSegments. Name is trimmed but Code is sent as given, and no update stamp
        /// is written.
        /// </summary>
        public override void SaveBusinessSegment(BusinessSegment businessSegment)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("AddEditBusinessSegments", pplusConn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", businessSegment.ID);
                    cmd.Parameters.AddWithValue("@Name", businessSegment.Name.Trim());
                    cmd.Parameters.AddWithValue("@Code", businessSegment.Code);
                    cmd.Parameters.AddWithValue("@IsDefault", businessSegment.IsDefault);
                    cmd.Parameters.AddWithValue("@SecuritySetting", businessSegment.SecuritySetting);

                    object result = cmd.ExecuteScalar();
                    if (businessSegment.ID == -1 && result != DBNull.Value)
                    {
                        businessSegment.ID = Convert.ToInt32(result.ToString());
                    }
                }
            }

            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendBusinessSegmentUpdate(businessSegment);
            }
        }
        #endregion
    }
}
