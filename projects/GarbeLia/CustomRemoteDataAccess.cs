/*
 * Reads and updates quote, line-item, part, client, shipping-branch and delivery-zone rows in a
 * SQL Server database through parameterised ADO.NET commands. Most methods open their own
 * SqlConnection from a connection string, run one query and map a scalar or the first row into a
 * Guid, string, bool or small object. When nothing comes back, they fall back to Guid.Empty, an
 * empty string, false or an unfilled object. GetAllBuyoutQuotes combines a loaded quote's child
 * relationships, GetLineItemMastersFromQuoteID and the application object's loaders to pick
 * completed buyout child quotes. The delivery-zone methods share a connection the caller opened:
 * GetDeliveryZones takes the zones named on a ship address, or else the zones linked to a client,
 * and that client path flags zones through SetUserAlert.
 */
using PrineDex;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;
using System.Linq;

namespace GarbeLia
{
    public partial class CustomRemoteDataAccess
    {
        /// <summary>
        /// Returns the line item master's own PKVersion and the PKVersion of the Versions row its
        /// BOMVersion points to. The LEFT OUTER JOIN keeps the master row when BOMVersion is null
        /// or matches no version, so BomPKVersion simply stays unset. When no master matches the
        /// ID, the new LineBom comes back with neither property set.
        /// </summary>
        public LineBom GetBomPkVersionData(string sqlServerConnectionString, Guid lineItemMasterID)
        {
            string sConnectionString = sqlServerConnectionString;
            PrineDex.LineBom lineBom = new PrineDex.LineBom();
            using (var con = new SqlConnection(sConnectionString))
            {
                if (con.State != System.Data.ConnectionState.Open)
                    con.Open();

                using (var cmd = new SqlCommand("SELECT LIM.PKVersion,V.PKVersion AS BOMPKVersion FROM dbo.LineItemMaster LIM LEFT OUTER JOIN Versions V WITH(NOLOCK) ON V.VersionID = LIM.BOMVersion WHERE LIM.LineItemMasterID = @LineItemMasterID", con))
                {
                    cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                    using (SqlDataReader sqlReader = cmd.ExecuteReader())
                    {
                        if (sqlReader.Read())
                        {
                            // Each column is checked for DBNull separately, so a null in one does
                            // not stop the other from being copied.
                            if (sqlReader["PKVersion"] != DBNull.Value)
                            {
                                lineBom.PKVersion = sqlReader["PKVersion"].ToString();
                            }
                            if (sqlReader["BOMPKVersion"] != DBNull.Value)
                            {
                                lineBom.BomPKVersion = sqlReader["BOMPKVersion"].ToString();
                            }
                        }
                    }
                }
            }

            return lineBom;
        }
        /// <summary>
        /// Looks up a non-deleted item master by Code and copies its description, Field1 (as
        /// ItemNumber), cost and unit of measure into a new PartBom. A code that matches nothing
        /// gives a PartBom with none of these set.
        /// </summary>
        public PartBom GetItemMasterInfoByCode(string sqlServerConnectionString, string partCode)
        {
            string sConnectionString = sqlServerConnectionString;
            PrineDex.PartBom partBom = new PrineDex.PartBom();
            using (var con = new SqlConnection(sConnectionString))
            {
                if (con.State != System.Data.ConnectionState.Open)
                    con.Open();

                // A NULL IsDeleted counts as not deleted, so rows without the flag are still
                // found.
                using (var cmd = new SqlCommand("SELECT [Description],Field1, Cost,Uom  FROM ItemMasters WITH (NOLOCK) WHERE (IsDeleted = 0 OR IsDeleted IS NULL) AND Code = @Code", con))
                {
                    // A null partCode is sent as an empty string rather than as a null parameter
                    // value, which SqlClient would treat as not supplied.
                    cmd.Parameters.AddWithValue("@Code", partCode ?? string.Empty);
                    using (SqlDataReader sqlReader = cmd.ExecuteReader())
                    {
                        if (sqlReader.Read())
                        {
                            if (sqlReader["Description"] != DBNull.Value)
                            {
                                partBom.ItemDescription = sqlReader["Description"].ToString();
                            }
                            if (sqlReader["Field1"] != DBNull.Value)
                            {
                                partBom.ItemNumber = sqlReader["Field1"].ToString();
                            }
                            if (sqlReader["Cost"] != DBNull.Value)
                            {
                                // Cost goes through its string form and float.Parse, so the
                                // conversion follows the current culture's number format and
                                // narrows the value to single precision.
                                partBom.ItemCost = float.Parse(sqlReader["Cost"].ToString());
                            }
                            if (sqlReader["Uom"] != DBNull.Value)
                            {
                                partBom.UoM = sqlReader["Uom"].ToString();
                            }
                        }
                    }
                }
            }

            return partBom;
        }

        /// <summary>
        /// Returns the ID of one line item master belonging to the quote, or Guid.Empty when the
        /// quote has none. With TOP(1) and no ORDER BY, the server decides which master comes back
        /// for a quote with several.
        /// </summary>
        public static Guid GetFirstLineItemMasterID(Guid QuoteID, string sqlConnectionString)
        {
            Guid lineItemMasterID = Guid.Empty;

            string sSql = @"SELECT Top(1) LineItemMasterID FROM LineItemMaster WITH(NOLOCK) WHERE QuoteID = @QuoteID";
            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    object lineItemMasterIDObj = cmd.ExecuteScalar();
                    if (lineItemMasterIDObj != null && lineItemMasterIDObj != DBNull.Value)
                    {
                        // If parsing fails, TryParse sets the result to Guid.Empty, so the method
                        // still returns the empty GUID.
                        Guid.TryParse(lineItemMasterIDObj.ToString(), out lineItemMasterID);
                    }
                }
                conn.Close();
            }
            return lineItemMasterID;
        }

        /// <summary>
        /// Reports whether Field12 of a line item under the quote holds text. The query takes
        /// TOP(1) with no ORDER BY, so only one line item's Field12 is examined. A quote with no
        /// line items, or whose returned row has a NULL or empty Field12, gives false.
        /// </summary>
        public static bool CheckIfQuoteHasBuyoutLine(Guid QuoteID, string sConnectionString)
        {
            bool isBuyoutLine = false;

            string sSql = @"SELECT TOP(1) LI.Field12 FROM LineItems LI
                                INNER JOIN LineItemMaster LIM WITH(NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID
                                INNER JOIN Quotes Q WITH(NOLOCK) ON Q.QuoteID = LIM.QuoteID
                                WHERE Q.QuoteID = @QuoteID";
            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    object checkBuyoutObj = cmd.ExecuteScalar();
                    if (checkBuyoutObj != null && checkBuyoutObj != DBNull.Value)
                    {
                        isBuyoutLine = !string.IsNullOrEmpty(checkBuyoutObj.ToString());
                    }
                }
                conn.Close();
            }
            return isBuyoutLine;
        }

        /// <summary>
        /// Lists the quote numbers of quotes whose IntegrationID equals the given parent quote
        /// number and that have a line item with ManufacturingStatus 1 and a Field12 value. Because
        /// the query has no DISTINCT, a quote with two such line items appears twice. No match
        /// gives an empty list.
        /// </summary>
        public static List<string> GetBuyoutQuotesBeingManufactured(string ParentQuoteNumber, string sqlConnectionString)
        {
            List<string> buyoutOrdersBeingProducedQuoteNumber = new List<string>();
            // The Field12 != '' test also drops rows where Field12 is NULL, since a comparison
            // with NULL is never true in SQL.
            string sQueryGetBuyoutOrders = @"SELECT Q.QuoteNumber FROM Quotes Q
                            INNER JOIN LineItemMaster LIM WITH(NOLOCK) ON LIM.QuoteID = Q.QuoteID
                            INNER JOIN LineItems LI WITH(NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID
                            WHERE Q.IntegrationID = @QuoteNumber AND LI.ManufacturingStatus = 1 AND LI.Field12 != ''";
            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sQueryGetBuyoutOrders, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteNumber", ParentQuoteNumber);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            buyoutOrdersBeingProducedQuoteNumber.Add(reader["QuoteNumber"].ToString());
                        }
                    }
                }
                conn.Close();
            }
            return buyoutOrdersBeingProducedQuoteNumber;
        }
        /// <summary>
        /// Sets ManufacturingStatus on every line item under the master in one statement. A master
        /// with no line items updates nothing and raises no error.
        /// </summary>
        public static void SetManufacturingStatus(Guid LineItemMasterID, int iManufacturingStatus, string sqlConnectionString)
        {
            string sSqlQuery = @"UPDATE LineItems SET ManufacturingStatus = @Status WHERE LineItemMasterID = @LineItemMasterID ";

            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@Status", iManufacturingStatus);
                    cmd.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Returns the Parts IntegrationID for the numeric ID, or an empty string when no part
        /// matches, because ExecuteScalar then returns null.
        /// </summary>
        public static string GetPartIntegrationID(int PartNumber, string sqlConnectionString)
        {
            string IntegrationID = string.Empty;

            string sSqlQuery = @"Select IntegrationID FROM Parts WHERE ID = @ID";

            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@ID", PartNumber);
                    object integrationID = cmd.ExecuteScalar();
                    // Only null is tested here. A NULL column comes back as DBNull, whose ToString
                    // is an empty string, so both cases end up empty.
                    if (integrationID != null)
                    {
                        IntegrationID = integrationID.ToString();
                    }
                }
            }

            return IntegrationID;
        }

        /// <summary>
        /// Checks whether any line item copied from the parent line has ManufacturingStatus 1, the
        /// same value GetBuyoutQuotesBeingManufactured filters on. A copied line belongs to a
        /// master whose SourceLineItemMaster is the parent, on a quote whose SourceQuoteID is the
        /// given quote.
        /// </summary>
        public static bool CheckIfChildLineItemIsInProduction(Guid ParentLineItemMasterID, Guid QuoteID, string sConnectionString)
        {
            bool bChildManufacturingStatus = false;

            string sSql = @"Select LI.ManufacturingStatus FROM Quotes Q
                            INNER JOIN LineItemMaster LIM WITH(NOLOCK) on lim.QuoteID = Q.QuoteID
                            INNER JOIN LineItems LI WITH(NOLOCK) ON li.LineItemMasterID = lim.lineitemmasterid
                            WHERE Q.SourceQuoteID = @QuoteID AND LIM.SourceLineItemMaster = @ParentLineItemMasterID";

            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.Parameters.AddWithValue("@ParentLineItemMasterID", ParentLineItemMasterID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // The loop reads every row even after a match, and a single row with
                        // status 1 is enough for true. Convert.ToInt32 throws on a NULL status, so
                        // a child line with no status ends the check with an exception.
                        while (reader.Read())
                        {
                            if (Convert.ToInt32(reader["ManufacturingStatus"]) == 1)
                            {
                                bChildManufacturingStatus = true;
                            }
                        }
                    }
                }
                conn.Close();
            }

            return bChildManufacturingStatus;
        }

        /// <summary>
        /// Returns the SourceLineItemMaster recorded on the master, or Guid.Empty when the master
        /// is missing or its source is NULL.
        /// </summary>
        public static Guid GetSourceLineItemMasterID(Guid lineItemMasterID, string sqlConnectionString)
        {
            Guid sourceLineItemMasterID = Guid.Empty;

            string sSqlQuery = @"SELECT TOP(1) SourceLineItemMaster FROM LineItemMaster WITH(NOLOCK) WHERE LineItemMasterID = @LineItemMasterID";
            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                    object lineItemIDObj = cmd.ExecuteScalar();
                    if (lineItemIDObj != null && lineItemIDObj != DBNull.Value)
                    {
                        Guid.TryParse(lineItemIDObj.ToString(), out sourceLineItemMasterID);
                    }
                }
                conn.Close();
            }

            return sourceLineItemMasterID;
        }

        /// <summary>
        /// Maps a shipping branch name to its ID by exact match on Name, returning Guid.Empty when
        /// no branch has that name. If names repeat, TOP(1) without ORDER BY returns one of them.
        /// </summary>
        public static Guid GetShippingBranchIDFromName(string sBranchName, string sqlConnectionString)
        {
            Guid shippingBranchId = Guid.Empty;

            string sSql = @"SELECT TOP(1) ShippingBranchID FROM ShippingBranch WHERE Name = @BranchName";
            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@BranchName", sBranchName);
                    object shippingBranchObj = cmd.ExecuteScalar();
                    if (shippingBranchObj != null && shippingBranchObj != DBNull.Value)
                    {
                        Guid.TryParse(shippingBranchObj.ToString(), out shippingBranchId);
                    }
                }
                conn.Close();
            }
            return shippingBranchId;
        }

        /// <summary>
        /// A quote counts as a reorder when NumberOfTimesOrdered is above zero: a count of 2 gives
        /// true and 0 gives false. A missing quote, a NULL count or a value that does not parse as
        /// an integer all leave the count at 0 and give false.
        /// </summary>
        public static bool CheckIfQuoteIsReorder(Guid quoteID, string sqlConnectionString)
        {
            string sSql = "SELECT NumberOfTimesOrdered FROM Quotes WHERE QuoteID = @QuoteID";
            bool bQuoteIsReorder = false;
            int iNumTimesOrdered = 0;

            using (SqlConnection conn = new SqlConnection(sqlConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    object numTimesOrderedObj = cmd.ExecuteScalar();
                    if (numTimesOrderedObj != null && numTimesOrderedObj != DBNull.Value)
                    {
                        Int32.TryParse(numTimesOrderedObj.ToString(), out iNumTimesOrdered);
                    }
                }
                if (iNumTimesOrdered > 0)
                {
                    bQuoteIsReorder = true;
                }
                conn.Close();
            }
            return bQuoteIsReorder;
        }

        /// <summary>
        /// Builds the list of finished buyout child quotes of quote. It takes each child
        /// relationship whose Comment is "buyout" in any letter case and loads that child through
        /// the application object. A child is kept only when it is of type Child, is neither
        /// Cancelled nor Parked, and the first line item of every one of its line item masters has
        /// a value in ExtraFields[11].
        /// </summary>
        public static List<clsQuotation> GetAllBuyoutQuotes(clsQuotation quote, clsApplicationObject appObject)
        {
            List<clsQuotation> listOfBuyoutQuotes = new List<clsQuotation>();
            foreach (QuoteRelationShip childrelationship in quote.ChildQuotes)
            {
                if (!string.IsNullOrEmpty(childrelationship.Comment) && childrelationship.Comment.ToLower() == "buyout")
                {
                    //Load Child Quote
                    clsQuotation childQuote = new clsQuotation();
                    // Starts true, so a child quote with no line item masters passes the check and
                    // is added.
                    bool isCompletedBuyout = true;
                    childQuote.QuotationID = childrelationship.ChildID;
                    childQuote.QuoteNumber = childrelationship.ChildQuoteNumber;
                    // Only QuotationID and QuoteNumber are set before the load. The checks that
                    // follow read ChildType, Status and QuotationID from whatever this ref call
                    // leaves in childQuote.
                    appObject.RemoteDataAccessSQL.LoadQuote(ref childQuote, QuoteRowSchemaVersions.clsLiveBuildVersion);

                    //Check if quote is a child, not cancelled and not parked.
                    if (childQuote.ChildType == ChildQuoteTypes.Child && childQuote.Status != QuoteStatus.Cancelled && childQuote.Status != QuoteStatus.Parked)
                    {
                        List<clsLineItemMaster> childlineItemMasters = GetLineItemMastersFromQuoteID(childQuote.QuotationID, appObject);
                        foreach (clsLineItemMaster lineItemMaster in childlineItemMasters)
                        {
                            // Only the first line item of each master is examined, and the index
                            // assumes each master has at least one line item.
                            clsLineItem lineItem = (clsLineItem)lineItemMaster.LineItems[0];
                            // The first master with a missing or empty ExtraFields[11] ends the
                            // scan and marks the whole child quote as not complete, so it is left
                            // out. Masters added before that point stay on the discarded quote
                            // object.
                            if (lineItem.ExtraFields[11] == null || string.IsNullOrEmpty(lineItem.ExtraFields[11].ToString()))
                            {
                                isCompletedBuyout = false;
                                break;
                            }
                            // Masters are attached to the child quote only as they pass the check,
                            // so every quote that is returned carries all of its masters.
                            childQuote.AddLineItemMaster(lineItemMaster);
                        }
                        if (isCompletedBuyout)
                        {
                            listOfBuyoutQuotes.Add(childQuote);
                        }
                    }
                }
            }
            return listOfBuyoutQuotes;
        }

        /// <summary>
        /// Finds the integration ID of the intercompany client for a shipping branch and buyout
        /// value, limited to rows for the given client groups or rows with no client group. Each
        /// usable grouping gets its own numbered parameter, so only placeholders enter the SQL
        /// text, never the values themselves.
        /// </summary>
        public static string GetIntercompanyClientIntegrationID(string sBuyoutLocation, string sShippingBranch, List<string> lClientGroupings, string ConnectionString)
        {
            string sIntegrationID = string.Empty;
            string sClientGroup = string.Empty;
            List<string> clientGroupValues = new List<string>();

            foreach (string sGroup in lClientGroupings)
            {
                // Blank and whitespace-only groupings get no placeholder. The numbering uses
                // clientGroupValues.Count, so indexes stay contiguous. For example, ["A", " ",
                // "B"] builds "@ClientGroup0,@ClientGroup1," with values A and B.
                if (!string.IsNullOrEmpty(sGroup) && !string.IsNullOrWhiteSpace(sGroup))
                {
                    sClientGroup += "@ClientGroup" + clientGroupValues.Count + ",";
                    clientGroupValues.Add(sGroup);
                }
            }

            // With no usable grouping the IN list would be empty, which is invalid SQL, so the
            // list becomes the single literal ''. Then only rows whose ClientGroupID is NULL or
            // equal to the empty string can match.
            if (string.IsNullOrEmpty(sClientGroup))
            {
                sClientGroup = "''";
            }

            // Removes the comma left after the last placeholder. On the '' literal it changes
            // nothing.
            sClientGroup = sClientGroup.TrimEnd(',');

            // ORDER BY ClientGroupID DESC puts NULLs last in SQL Server, so a row for one of the
            // given groups is chosen over a row with no group.
            string sSql = @"SELECT Top(1) IntegrationID FROM CNR.IntercompanyClients 
                                     WHERE ShippingBranch = @ShippingBranch AND BuyoutValue = @BuyoutValue 
                                     AND(ClientGroupID is null or ClientGroupID IN (" + sClientGroup + @")) 
                                     ORDER BY ClientGroupID DESC";
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@ShippingBranch", sShippingBranch);
                    cmd.Parameters.AddWithValue("@BuyoutValue", sBuyoutLocation);
                    // The parameters are added with the same indexes used when the placeholder
                    // text was built, so every placeholder has a value.
                    for (int i = 0; i < clientGroupValues.Count; i++)
                    {
                        cmd.Parameters.AddWithValue("@ClientGroup" + i, clientGroupValues[i]);
                    }

                    object clientIntegrationObj = cmd.ExecuteScalar();
                    if (clientIntegrationObj != null && clientIntegrationObj != DBNull.Value)
                    {
                        sIntegrationID = clientIntegrationObj.ToString();
                    }
                }
                conn.Close();
            }
            return sIntegrationID;
        }

        /// <summary>
        /// Resolves a client integration ID to the ClientID in Clients, returning Guid.Empty when
        /// there is no match or the stored value is NULL.
        /// </summary>
        public static Guid GetClientIDFromIntegrationID(string sIntegrationID, string ConnectionString)
        {
            Guid clientID = System.Guid.Empty;
            string sSql = "SELECT TOP(1) ClientID FROM Clients WHERE IntegrationID = @IntegrationID";
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@IntegrationID", sIntegrationID);
                    object clientIdObj = cmd.ExecuteScalar();
                    if (clientIdObj != null && clientIdObj != DBNull.Value)
                    {
                        Guid.TryParse(clientIdObj.ToString(), out clientID);
                    }
                }
                conn.Close();
            }
            return clientID;
        }

        /// <summary>
        /// Writes LockID into the quote's Locked column whatever its current value. The number of
        /// rows changed is not read, so an unknown QuoteID passes without error.
        /// </summary>
        public static void LockQuote(Guid QuoteID, Guid LockID, string sConnectionString)
        {
            string sSqlQuery = @"UPDATE Quotes Set Locked = @LockID WHERE QuoteID = @QuoteID";

            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@LockID", LockID);
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// A quote counts as alternate only when IsAlternateQuote converts to 1. A bit column that
        /// is true converts to 1, while NULL, a missing quote or 0 give false.
        /// </summary>
        public static bool CheckIfQuoteIsAlternate(Guid QuoteID, string sConnectionString)
        {
            bool bIsAlternateQuote = false;

            string sSql = @"SELECT IsAlternateQuote FROM Quotes WITH(NOLOCK) WHERE QuoteID = @QuoteID";
            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSql, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    object isAlternateObj = cmd.ExecuteScalar();
                    if (isAlternateObj != null && isAlternateObj != DBNull.Value && Convert.ToInt32(isAlternateObj) == 1)
                    {
                        bIsAlternateQuote = true;
                    }
                }
                conn.Close();
            }
            return bIsAlternateQuote;
        }

        /// <summary>
        /// Overwrites LastChangedBy for the quote on a connection of its own, without reading how
        /// many rows were affected.
        /// </summary>
        public static void SetLastChangedBy(Guid QuoteID, Guid LastChangedBy, string sConnectionString)
        {
            string sSqlQuery = @"UPDATE Quotes SET LastChangedBy = @LastChangedBy WHERE QuoteID = @QuoteID";

            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@LastChangedBy", LastChangedBy);
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Sets the quote's UserID column. An unknown QuoteID updates no row and raises nothing.
        /// </summary>
        public static void SetUserID(Guid QuoteID, Guid UserID, string sConnectionString)
        {
            string sSqlQuery = @"UPDATE Quotes SET UserID = @UserID WHERE QuoteID = @QuoteID";

            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@UserID", UserID);
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Sets the quote's OrderBy column to orderBy. As with the other setters, an unknown
        /// QuoteID changes nothing.
        /// </summary>
        public static void SetQuoteOrderBy(Guid QuoteID, Guid orderBy, string sConnectionString)
        {
            string sSqlQuery = @"UPDATE Quotes SET OrderBy = @OrderBy WHERE QuoteID = @QuoteID";

            using (SqlConnection conn = new SqlConnection(sConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@OrderBy", orderBy);
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Reads the IDs of all masters on the quote, using the connection string from the
        /// application configuration rather than a parameter. For each ID, the application object's
        /// loader fills a new clsLineItemMaster while this reader is still open. The list keeps
        /// query order, and a quote with no masters gives an empty list.
        /// </summary>
        private static List<clsLineItemMaster> GetLineItemMastersFromQuoteID(Guid quoteID, clsApplicationObject appObject)
        {
            List<clsLineItemMaster> lineItemMasters = new List<clsLineItemMaster>();

            string sSqlQuery = @"SELECT LineItemMasterID from LineItemMaster where QuoteID = @QuoteID";

            using (SqlConnection conn = new SqlConnection(appObject.AppConfig.SQLServerConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sSqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    using (SqlDataReader sqlReader = cmd.ExecuteReader())
                    {
                        while (sqlReader.Read())
                        {
                            // Guid.Parse throws FormatException if the column's text is not a
                            // GUID, including the empty text that a NULL produces.
                            Guid lineitemmasterID = Guid.Parse(sqlReader["LineItemMasterID"].ToString());
                            clsLineItemMaster lineitemmaster = new clsLineItemMaster();
                            lineitemmaster.LineItemMasterID = lineitemmasterID;
                            appObject.RemoteDataAccessSQL.LoadLineItemMaster(ref lineitemmaster);
                            lineItemMasters.Add(lineitemmaster);
                        }
                    }
                }
                conn.Close();
            }
            return lineItemMasters;
        }

        /// <summary>
        /// Returns the name of the client with that integration ID, or an empty string when there
        /// is none. The loop overwrites the name on each row, so with duplicate IDs the last row
        /// read wins.
        /// </summary>
        public static string GetClientNameByIntegrationID(string integrationID, string sqlConnectionString)
        {
            string clientName = String.Empty;
            using (SqlConnection con = new SqlConnection(sqlConnectionString))
            {
                con.Open();
                using (SqlCommand cmd = new SqlCommand("Select C.ClientName from Clients C where C.IntegrationID = @IntegrationID", con))
                {
                    cmd.Parameters.AddWithValue("@IntegrationID", integrationID);
                    using (SqlDataReader sqlReader = cmd.ExecuteReader())
                    {
                        while (sqlReader.Read())
                        {
                            clientName = sqlReader["ClientName"].ToString();
                        }
                    }
                }
            }

            return clientName;
        }

        /// <summary>
        /// Chooses delivery zones on a connection that the caller has already opened and still
        /// owns. Zone names in the ship address's ExtraField2 take precedence. The method falls
        /// back to the zones linked to clientIntegrationId only when there is no ship ID, no such
        /// address row, or an empty ExtraField2; an empty integration ID then gives an empty list.
        /// </summary>
        public static List<ClientDeliveryZone> GetDeliveryZones(Guid shipID, ref string clientIntegrationId, Guid userId, SqlConnection oConn)
        {
            List<ClientDeliveryZone> deliveryZones = new List<ClientDeliveryZone>();

            bool useClientIntegrationID = true;
            string clientIntegrationID = clientIntegrationId;

            if (shipID != Guid.Empty)
            {
                string deliveryZoneNames = string.Empty;

                // The reader is disposed before the next query runs on the same connection, which
                // a SqlConnection needs unless multiple active result sets are enabled.
                using (SqlCommand cmd = new SqlCommand(@"Select ExtraField2 from ClientsShipAddresses where ID=@ShipID", oConn))
                {
                    cmd.Parameters.AddWithValue("@ShipID", shipID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read() && reader["ExtraField2"] != DBNull.Value)
                        {
                            deliveryZoneNames = reader["ExtraField2"].ToString();
                        }
                    }
                }

                if (!string.IsNullOrEmpty(deliveryZoneNames))
                {
                    useClientIntegrationID = false;
                    // The client integration ID is passed along so that client's cutoff time can
                    // be applied to the named zones.
                    deliveryZones = GetDeliveryZonesByZoneNames(deliveryZoneNames, clientIntegrationID, oConn);
                }
            }

            if (useClientIntegrationID && !string.IsNullOrEmpty(clientIntegrationID))
            {
                deliveryZones = GetDeliveryZonesForClientIntegrationID(clientIntegrationID, userId, oConn);
            }

            clientIntegrationId = clientIntegrationID;

            return deliveryZones;
        }

        /// <summary>
        /// Overload that opens a connection for the call and disposes it on return. The list is
        /// fully filled before the method returns.
        /// </summary>
        public static List<ClientDeliveryZone> GetDeliveryZones(Guid shipID, ref string clientIntegrationId, Guid userId, string sqlConnectionString)
        {
            using (SqlConnection oConn = new SqlConnection(sqlConnectionString))
            {
                oConn.Open();
                return GetDeliveryZones(shipID, ref clientIntegrationId, userId, oConn);
            }
        }

        public static List<ClientDeliveryZone> GetDeliveryZonesByZoneNames(string zoneNames, string clientIntegrationId, SqlConnection openSQLConnection)
        {
            List<ClientDeliveryZone> deliveryZones = new List<ClientDeliveryZone>();

            // Split does not trim, so "North, South" looks for " South" with a leading space. An
            // empty entry from ",," becomes a parameter holding an empty string.
            string[] zoneNameList = zoneNames.Split(',');
            string zoneParameters = string.Empty;
            for (int i = 0; i < zoneNameList.Length; i++)
            {
                zoneParameters += (i > 0 ? "," : string.Empty) + "@Zone" + i;
            }

            using (SqlCommand cmd = new SqlCommand(@"SELECT DZ.ZoneID
		                            ,DZ.Zone
		                            ,DZ.Monday
		                            ,DZ.Tuesday
		                            ,DZ.Wednesday
		                            ,DZ.Thursday
		                            ,DZ.Friday
	                            FROM CNR.DeliveryZones DZ 
	                            WHERE DZ.Zone in (" + zoneParameters + ")", openSQLConnection))
            {
                for (int i = 0; i < zoneNameList.Length; i++)
                {
                    cmd.Parameters.AddWithValue("@Zone" + i, zoneNameList[i]);
                }

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        ClientDeliveryZone deliveryZone = new ClientDeliveryZone();
                        // ZoneID and the weekday flags are cast directly, so a NULL in any of them
                        // throws InvalidCastException.
                        deliveryZone.ZoneID = (Guid)reader["ZoneId"];
                        deliveryZone.Name = reader["Zone"].ToString();
                        deliveryZone.Monday = (bool)reader["Monday"];
                        deliveryZone.Tuesday = (bool)reader["Tuesday"];
                        deliveryZone.Wednesday = (bool)reader["Wednesday"];
                        deliveryZone.Thursday = (bool)reader["Thursday"];
                        deliveryZone.Friday = (bool)reader["Friday"];
                        // Zones found by name never raise an alert, because only the client path
                        // runs SetUserAlert.
                        deliveryZone.AlertUser = false;
                        deliveryZones.Add(deliveryZone);
                    }
                }

                // The second query runs only when at least one zone matched, and it reuses the
                // same command. The @Zone parameters stay attached but the new text does not refer
                // to them.
                if (deliveryZones.Count > 0)
                {
                    // TOP 1 with no ORDER BY takes a single cutoff for the client even if it has
                    // several zone links. That one value is applied to every named zone.
                    cmd.CommandText = "SELECT TOP 1 CutoffTime FROM CNR.ClientsToDeliveryZones WHERE ClientIntegrationID = @ClientIntegrationID";
                    cmd.Parameters.AddWithValue("@ClientIntegrationID", clientIntegrationId);

                    object obj = cmd.ExecuteScalar();

                    if (obj != null && obj != DBNull.Value)
                    {
                        // The value is parsed from its string form, so a time column such as
                        // 16:30:00 becomes a TimeSpan of 16.5 hours. When no row matches, the
                        // zones keep their default CutoffTime.
                        TimeSpan cutoffTime = TimeSpan.Parse(obj.ToString());

                        foreach (ClientDeliveryZone deliveryZone in deliveryZones)
                        {
                            deliveryZone.CutoffTime = cutoffTime;
                        }
                    }
                }
            }

            return deliveryZones;
        }

        /// <summary>
        /// Returns every zone's name and ID from CNR.DeliveryZones on a connection of its own, with
        /// no filtering or ordering.
        /// </summary>
        public static List<DeliveryZone> GetAllDeliveryZones(string sqlConnectionString)
        {
            List<DeliveryZone> deliveryZones = new List<DeliveryZone>();

            string query = @"SELECT DZ.Zone, DZ.ZoneID FROM CNR.DeliveryZones DZ";

            using (SqlConnection oConn = new SqlConnection(sqlConnectionString))
            {
                oConn.Open();
                using (SqlCommand cmd = new SqlCommand(query, oConn))
                {

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DeliveryZone deliveryZone = new DeliveryZone();
                            deliveryZone.ZoneID = (Guid)reader["ZoneID"];
                            deliveryZone.Name = reader["Zone"].ToString();
                            deliveryZones.Add(deliveryZone);
                        }
                    }
                }
            }

            return deliveryZones;
        }

        /// <summary>
        /// Flags a zone for an alert when the 30-day window before its EffectiveStartDate has
        /// opened and the user's last check came before that window opened. For a start 20 days
        /// ahead, the window opened 10 days ago, so a last check 15 days ago alerts and one 5 days
        /// ago does not. For a start 40 days ahead, the window has not opened yet.
        /// </summary>
        private static void SetUserAlert(DateTime lastUpdateCheck, ClientDeliveryZone clientDeliveryZone)
        {
            //Alert if last checked before the alert window start period and alert window has not ended (use 30 day alert window)
            if (clientDeliveryZone.EffectiveStartDate > DateTime.MinValue.AddDays(30))
            {
                // The guard above keeps AddDays(-30) from going below DateTime.MinValue, which
                // would throw ArgumentOutOfRangeException, so a start date left at MinValue never
                // alerts.
                DateTime alertStartTime = clientDeliveryZone.EffectiveStartDate.AddDays(-30);
                // A user who has never checked is passed DateTime.MinValue, so any window that has
                // already opened alerts them.
                if (alertStartTime < DateTime.Now && alertStartTime > lastUpdateCheck)
                {
                    clientDeliveryZone.AlertUser = true;
                }
            }
        }

        /// <summary>
        /// Reads every zone link for the client together with its zone. The LEFT OUTER JOIN also
        /// brings in the given user's last check time, so a user without a CNR.LastUpdateCheck row
        /// still gets the zones. Any failure, including a conversion error on one row, is rethrown
        /// as a new Exception carrying the integration ID, with the original as inner exception,
        /// and no partial list is returned.
        /// </summary>
        public static List<ClientDeliveryZone> GetDeliveryZonesForClientIntegrationID(string clientIntegrationID, Guid userID, SqlConnection openSQLConnection)
        {
            List<ClientDeliveryZone> deliveryZones = new List<ClientDeliveryZone>();
            try
            {
                using (SqlCommand cmd = new SqlCommand(@"SELECT CDZ.ClientIntegrationID
		                                ,CDZ.ZoneID
		                                ,CDZ.EffectiveStartDate
		                                ,CDZ.EffectiveEndDate
		                                ,CDZ.Recurrence
		                                ,CDZ.CutoffTime
                                        ,LUC.LastUpdateCheck
		                                ,DZ.Zone
		                                ,DZ.Monday
		                                ,DZ.Tuesday
		                                ,DZ.Wednesday
		                                ,DZ.Thursday
		                                ,DZ.Friday
	                                FROM CNR.ClientsToDeliveryZones CDZ
	                                INNER JOIN CNR.DeliveryZones DZ ON CDZ.ZoneID = DZ.ZoneID
	                                LEFT OUTER JOIN CNR.LastUpdateCheck LUC ON LUC.ClientIntegrationID = CDZ.ClientIntegrationID AND LUC.UserID = @UserID
	                                WHERE CDZ.ClientIntegrationID = @ClientIntegrationID", openSQLConnection))
                {
                    cmd.Parameters.AddWithValue("@ClientIntegrationID", clientIntegrationID);
                    cmd.Parameters.AddWithValue("@UserID", userID);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClientDeliveryZone deliveryZone = new ClientDeliveryZone();
                            deliveryZone.ZoneID = (Guid)reader["ZoneId"];
                            // EffectiveStartDate is converted without a NULL check, so a NULL
                            // raises an exception. A NULL EffectiveEndDate, by contrast, just
                            // leaves that property at its default.
                            deliveryZone.EffectiveStartDate = Convert.ToDateTime(reader["EffectiveStartDate"]);

                            if (reader["EffectiveEndDate"] != DBNull.Value)
                            {
                                deliveryZone.EffectiveEndDate = Convert.ToDateTime(reader["EffectiveEndDate"]);
                            }

                            // Recurrence is cast from the stored integer to RecurrenceType without
                            // a check that the value is defined in the enum.
                            deliveryZone.Reccurrence = (RecurrenceType)Convert.ToInt32(reader["Recurrence"]);
                            // CutoffTime is parsed from text here too. A NULL gives the empty
                            // string, which TimeSpan.Parse rejects.
                            deliveryZone.CutoffTime = TimeSpan.Parse(reader["CutoffTime"].ToString());
                            deliveryZone.Name = reader["Zone"].ToString();
                            deliveryZone.Monday = (bool)reader["Monday"];
                            deliveryZone.Tuesday = (bool)reader["Tuesday"];
                            deliveryZone.Wednesday = (bool)reader["Wednesday"];
                            deliveryZone.Thursday = (bool)reader["Thursday"];
                            deliveryZone.Friday = (bool)reader["Friday"];

                            // DBNull is mapped to DateTime.MinValue before the cast, since casting
                            // DBNull to DateTime would throw.
                            SetUserAlert((reader["LastUpdateCheck"] == DBNull.Value ) ? DateTime.MinValue : (DateTime)reader["LastUpdateCheck"], deliveryZone);

                            deliveryZones.Add(deliveryZone);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error getting Delivery Zones for Client Integration ID : " + clientIntegrationID, ex);
            }

            return deliveryZones;
        }
    }
}
