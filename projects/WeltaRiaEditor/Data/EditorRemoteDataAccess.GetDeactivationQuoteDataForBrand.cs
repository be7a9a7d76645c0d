/*
 * Reads and writes brand, quote, routing-code, part-number, attribute and rule-lookup data through
 * two SQL Server connections, one built from the ParadigmPlus connection string or factory and the
 * other from BrabeRen. Brand saves go to ParadigmPlus first and are then mirrored into BrabeRen,
 * together with the vendor e-mail. The routing import reads the ParadigmPlus codes, then the
 * BrabeRen routes, and inserts the codes that are missing. Lookup-table add, update and delete
 * pick their SQL table from the lookup's use type and lookup type, share one parameter helper, and
 * save table notes afterwards. Beyond the connection strings and factories, the methods shown
 * share no class state, and most open and dispose their own connections on each call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using WeltaRiaEditor.EFDataAccess;
using WeltaRiaEditor.EFGenericDataAccess.Data;
using ZALDETIA.Utilities.Database;
using Newtonsoft.Json;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Gathers four sets of figures for one brand from BrabeRen: the latest quote, quote counts
        /// by status and the number of distinct users. It runs three queries one after another on
        /// one connection. Each reader is disposed before the next command runs, since a
        /// SqlConnection without multiple active result sets allows only one open reader. A field
        /// whose column is NULL or fails to parse keeps the default of a new
        /// DeactivationQuoteDataForBrandInformation.
        /// </summary>
        public DeactivationQuoteDataForBrandInformation GetDeactivationQuoteDataForBrand(int brandID)
        {
            // intOut is shared scratch space for the four integer parses; each parse overwrites
            // it, and only a successful parse copies it into info.
            int intOut;
            DeactivationQuoteDataForBrandInformation info = new DeactivationQuoteDataForBrandInformation();

            using (var cpdconn = (SqlConnection)CreateBrabeRenConnection())
            {
                if (cpdconn == null)
                {
                    // With no BrabeRen connection available, the caller gets an empty result
                    // instead of an exception.
                    return info;
                }

                // The join to LineItemMaster can yield one row per matching line item, so the same
                // quote can appear several times; TOP 1 with ORDER BY CreationDate DESC still
                // returns a single row from the newest quote. With no quote for the brand, Read
                // returns false and all three fields stay unset.
                using (var sqlcmd = new SqlCommand(
                                    @"SELECT TOP 1 Q.QuoteNumber, U.UserName, Q.CreationDate
FROM Quotes Q WITH(NOLOCK)
INNER JOIN LineItemMaster LIM WITH(NOLOCK) ON Q.QuoteID = LIM.QuoteID
INNER JOIN Users U WITH(NOLOCK) ON U.UserID = Q.UserID
WHERE LIM.BrandID = @BrandID
ORDER BY Q.CreationDate DESC", cpdconn))
                {
                    sqlcmd.Parameters.AddWithValue("@BrandID", brandID);

                    using (var sr = sqlcmd.ExecuteReader())
                    {
                        if (sr.Read())
                        {
                            if (sr[ "QuoteNumber" ] != DBNull.Value)
                            {
                                info.QuoteNumber = sr[ "QuoteNumber" ].ToString();
                            }

                            if (sr[ "UserName" ] != DBNull.Value)
                            {
                                info.UserName = sr[ "UserName" ].ToString();
                            }

                            DateTime outDate;
                            // The date is turned into text and parsed back; if parsing fails,
                            // CreationDate keeps its default instead of throwing.
                            if (sr[ "CreationDate" ] != DBNull.Value && DateTime.TryParse(sr[ "CreationDate" ].ToString(), out outDate))
                            {
                                info.CreationDate = outDate;
                            }
                        }
                    }
                }

                // Filtering with IN instead of a join counts a quote once even when several of its
                // line items belong to the brand. COUNT over no rows gives 0 but SUM gives NULL,
                // so COALESCE turns the status sums into 0: a brand with no quotes reads back as
                // 0, 0, 0. Status 0 rows add to ActiveQuoteCount and Status 4 rows to
                // OrderedQuoteCount; rows with any other status add only to QuoteCount.
                using (var sqlcmd = new SqlCommand(
                                    @"
SELECT COUNT(Q.QuoteID) AS QuoteCount, COALESCE(SUM(CASE WHEN Q.Status = 0 THEN 1 ELSE 0 END), 0) AS ActiveQuoteCount, COALESCE(SUM(CASE WHEN Q.Status = 4 THEN 1 ELSE 0 END), 0) AS OrderedQuoteCount
FROM Quotes Q WITH(NOLOCK)
WHERE Q.QuoteID IN (SELECT LIM.QuoteID FROM LineItemMaster LIM WITH(NOLOCK) WHERE LIM.BrandID = @BrandID)", cpdconn))
                {
                    sqlcmd.Parameters.AddWithValue("@BrandID", brandID);

                    using (var sr = sqlcmd.ExecuteReader())
                    {
                        if (sr.Read())
                        {
                            if (sr[ "QuoteCount" ] != DBNull.Value && int.TryParse(sr[ "QuoteCount" ].ToString(), out intOut))
                            {
                                info.QuoteCount = intOut;
                            }

                            if (sr[ "ActiveQuoteCount" ] != DBNull.Value && int.TryParse(sr[ "ActiveQuoteCount" ].ToString(), out intOut))
                            {
                                info.ActiveQuoteCount = intOut;
                            }

                            if (sr[ "OrderedQuoteCount" ] != DBNull.Value && int.TryParse(sr[ "OrderedQuoteCount" ].ToString(), out intOut))
                            {
                                info.OrderedQuoteCount = intOut;
                            }
                        }
                    }
                }

                // DISTINCT on UserID inside the derived table makes the outer COUNT count users,
                // not quotes; for example, five quotes by two users give UserCount 2.
                using (var sqlcmd = new SqlCommand(
                                    @"
SELECT COUNT(1) AS UserCount
FROM (SELECT DISTINCT Q.UserID FROM Quotes Q WITH(NOLOCK)
    WHERE Q.QuoteID IN (SELECT LIM.QuoteID FROM LineItemMaster LIM WITH(NOLOCK) WHERE LIM.BrandID = @BrandID)) A", cpdconn))
                {
                    sqlcmd.Parameters.AddWithValue("@BrandID", brandID);

                    using (var sr = sqlcmd.ExecuteReader())
                    {
                        if (sr.Read())
                        {
                            if (sr[ "UserCount" ] != DBNull.Value && int.TryParse(sr[ "UserCount" ].ToString(), out intOut))
                            {
                                info.UserCount = intOut;
                            }
                        }
                    }
                }
            }

            // Reached after all three queries have run; the early return above hands back the same
            // kind of object with nothing filled in.
            return info;
        }

        /// <summary>
        /// Saves the brand to the ParadigmPlus database first. It is mirrored to BrabeRen only
        /// when a positive ID comes back, so BrabeRen never receives a brand the first save did
        /// not identify.
        /// </summary>
        public int AddEditBrand(AddEditBrandSaveData data)
        {
            // brandId starts as the incoming ID, so if the procedure returns no value (b is null)
            // the original ID is kept: an edit of brand 12 with no scalar result still returns 12
            // and is mirrored.
            int brandId = data.BrandID;
            using (var conn = (SqlConnection)CreateParadigmPlusConnection())
            {
                using (var cmd = new SqlCommand("AddEditBrands", conn))
                {
                    // The timeout is in seconds, so the procedure may run up to fifteen minutes
                    // before the call throws.
                    cmd.CommandTimeout = 900;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@BrandID", data.BrandID);
                    cmd.Parameters.AddWithValue("@BackendName", data.BackendName);
                    cmd.Parameters.AddWithValue("@DisplayName", data.DisplayName);
                    cmd.Parameters.AddWithValue("@DatabaseName", data.DatabaseName);
                    cmd.Parameters.AddWithValue("@BrandStatus", (int)data.BrandStatus);
                    cmd.Parameters.AddWithValue("@BrandDescription", data.BrandDescription);
                    cmd.Parameters.AddWithValue("@ProductTreeImageLocation", data.ProductTreeImageLocation);

                    cmd.Parameters.AddWithValue("@InfoLinkIconURL", data.InfoLinkIconURL);
                    cmd.Parameters.AddWithValue("@InfoLinkURL", data.InfoLinkURL);
                    cmd.Parameters.AddWithValue("@InfoLinkToolTipMessage", data.InfoLinkToolTipMessage);

                    // ExecuteScalar yields the first column of the first row the procedure
                    // returns, or null when it returns no rows.
                    var b = cmd.ExecuteScalar();

                    // A failed TryParse sets brandId to 0, which skips the BrabeRen mirror
                    // below. Only a parsed value is written back to data.BrandID, and the mirror
                    // relies on that value.
                    if (b != null && int.TryParse(b.ToString(), out brandId))
                    {
                        data.BrandID = brandId;
                    }
                }
            }

            // A new brand sent with ID 0 is mirrored only after the procedure reports a positive
            // ID, which data.BrandID now carries.
            if (brandId > 0)
            {
                this.AddEditBrandsToCPDatabase(data);
            }

            return brandId;
        }

        /// <summary>
        /// Mirrors a subset of the brand fields into BrabeRen, using the ID settled by the first
        /// save. With no BrabeRen connection, both the mirror and the e-mail update are skipped.
        /// </summary>
        private void AddEditBrandsToCPDatabase(AddEditBrandSaveData data)
        {
            using (var conn = (SqlConnection)CreateBrabeRenConnection())
            {
                if (conn == null)
                {
                    return;
                }

                // Same procedure name as the first save but on the BrabeRen connection, with only
                // four of the brand fields; the ID sent is the one settled by AddEditBrand.
                using (var cmd = new SqlCommand("AddEditBrands", conn))
                {
                    cmd.CommandTimeout = 900;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@BrandID", data.BrandID);
                    cmd.Parameters.AddWithValue("@DisplayName", data.DisplayName);
                    cmd.Parameters.AddWithValue("@BrandStatus", (int)data.BrandStatus);
                    cmd.Parameters.AddWithValue("@ProductTreeImageLocation", data.ProductTreeImageLocation);
                    cmd.ExecuteNonQuery();
                }

                // The e-mail update runs on the same connection after the brand procedure, so it
                // does not run if that procedure throws. PKVendorEmailAddresses is written as a
                // single value into Email for the row whose BackendName matches; when no row
                // matches, nothing is updated and no error is raised.
                if (data.ShouldSaveEmailAddress)
                {
                    using (var cmd = new SqlCommand("update PKVendors set Email = @Email where BackendName = @BackendName", conn))
                    {
                        cmd.Parameters.AddWithValue("@Email", data.PKVendorEmailAddresses);
                        cmd.Parameters.AddWithValue("@BackendName", data.PKVendorBackendName);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Returns an empty list when there is no BrabeRen connection.
        /// </summary>
        public List<PKVendors> GetPKVendors()
        {
            var pkVendors = new List<PKVendors>();
            // Uses the factory's connection through the generic DbConnection API, without the
            // SqlConnection cast the other BrabeRen methods use.
            using (var conn = CreateBrabeRenConnection())
            {
                if (conn != null)
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT BackendName, Email FROM PKVendors";
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var pkVendor = new PKVendors();
                                // BackendName is cast straight to string with no DBNull check, so
                                // rows are expected to carry a name; only Email is checked for
                                // NULL.
                                pkVendor.BackendName = (string)reader[ "BackendName" ];
                                if (reader[ "Email" ] != DBNull.Value)
                                {
                                    pkVendor.Email = (string)reader[ "Email" ];
                                }
                                else
                                {
                                    // A NULL Email becomes an empty string, so callers never see
                                    // null in Email.
                                    pkVendor.Email = string.Empty;
                                }

                                pkVendors.Add(pkVendor);
                            }
                        }
                    }
                }
            }

            return pkVendors;
        }

        /// <summary>
        /// The ID is appended as text after the procedure name, so the batch passes it as the
        /// procedure's first positional argument, for example "DeleteDrawingParameterLookups 17".
        /// </summary>
        public void DeleteDrawingParameterLookUp(int nDPTableID)
        {
            this.ExecuteSQLNonQuery("DeleteDrawingParameterLookups " + nDPTableID.ToString());
        }

        /// <summary>
        /// Opens its own ParadigmPlus connection from the stored string rather than going through
        /// the connection factory.
        /// </summary>
        public bool IsDrawingParameterLookupInUseByRule(int LookupTableID)
        {
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (var cmd = new SqlCommand("IsDrawingParameterLookupInUseByRule", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@SourceID", LookupTableID));
                    using (var drValues = cmd.ExecuteReader())
                    {
                        // Only whether the procedure returns any row matters; the row contents are
                        // not read, so one returned row is enough for true.
                        var bInUse = drValues.HasRows;
                        return bInUse;
                    }
                }
            }
        }

        /// <summary>
        /// Outside a Calnovio environment this returns an empty set without touching the
        /// database.
        /// </summary>
        public HashSet<string> GetRoutingCodesName()
        {
            // Route codes go into a set, so a code listed more than once in Routes appears once,
            // and NULL codes are skipped.
            var routeCodes = new HashSet<string>();

            if (IsCalnovioEnvironment())
            {
                using (var conn = new SqlConnection(m_sBrabeRenConnectionString))
                {
                    conn.Open();
                    var cmd = new SqlCommand("SELECT RouteCode FROM Routes", conn);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                routeCodes.Add(reader.GetString(0));
                            }
                        }
                    }
                }
            }

            return routeCodes;
        }


        /// <summary>
        /// Copies into BOM_RoutingCodes every BrabeRen route code that is not already there. The
        /// existing codes are loaded completely before any insert, so rows inserted during this run
        /// are not in the set. Matching is ordinal and case-sensitive.
        /// </summary>
        public void ImportRoutingCodeRecords()
        {
            // The existing ParadigmPlus codes are read in full, and that connection is disposed,
            // before the BrabeRen pass starts.
            var editorRouteCodes = new HashSet<string>();
            using (var pplusConn = new SqlConnection(m_sPPlusConnectionString))
            {
                pplusConn.Open();
                var pplusCmd = new SqlCommand("SELECT rc_Code FROM BOM_RoutingCodes", pplusConn);
                using (var pplusReader = pplusCmd.ExecuteReader())
                {
                    while (pplusReader.Read())
                    {
                        if (!pplusReader.IsDBNull(0))
                        {
                            editorRouteCodes.Add(pplusReader.GetString(0));
                        }
                    }
                }
            }

            // While this reader is open, every insert opens a separate ParadigmPlus connection
            // through InsertRoutingRecords, so no statement is sent over the connection that is
            // busy reading Routes.
            using (var cdpConn = new SqlConnection(m_sBrabeRenConnectionString))
            {
                cdpConn.Open();
                var cdpCmd = new SqlCommand("SELECT RouteCode, Sequence FROM Routes", cdpConn);
                using (var cdpReader = cdpCmd.ExecuteReader())
                {
                    while (cdpReader.Read())
                    {
                        if (!cdpReader.IsDBNull(0) && !editorRouteCodes.Contains(cdpReader.GetString(0)))
                        {
                            // Sequence is read with GetByte, so the column must hold a non-null
                            // tinyint for the row to import; that byte becomes the new row's
                            // rc_Order.
                            this.InsertRoutingRecords(cdpReader.GetString(0), cdpReader.GetByte(1));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Opens and disposes one connection per inserted code, so a run that adds 30 codes opens
        /// 30 connections in turn.
        /// </summary>
        private void InsertRoutingRecords(string routeCode, byte order)
        {
            using (var pplusConn = new SqlConnection(m_sPPlusConnectionString))
            {
                pplusConn.Open();
                using (var pplusCmd = new SqlCommand("insert into BOM_RoutingCodes (rc_Code, rc_Order) values (@Code, @Order)", pplusConn))
                {
                    // A null code would be stored as an empty string; the only caller shown
                    // already skips NULL codes.
                    pplusCmd.Parameters.AddWithValue("@Code", routeCode ?? string.Empty);
                    // The byte is widened to int for the parameter, so values 0 to 255 pass
                    // unchanged.
                    pplusCmd.Parameters.AddWithValue("@Order", Convert.ToInt32(order));
                    pplusCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Lists item codes that are not flagged deleted. Outside a Calnovio environment the set
        /// is empty.
        /// </summary>
        public HashSet<string> GetPartNumbers()
        {
            var partNumberCodes = new HashSet<string>();
            // As in GetRoutingCodesName, the query runs only when IsCalnovioEnvironment returns
            // true.
            if (IsCalnovioEnvironment())
            {
                using (var conn = new SqlConnection(m_sBrabeRenConnectionString))
                {
                    conn.Open();
                    // Only rows with IsDeleted = 0 are read; a NULL Code is skipped and duplicates
                    // collapse in the set.
                    var cmd = new SqlCommand("SELECT Code FROM ItemMasters where IsDeleted = 0", conn);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                partNumberCodes.Add(reader.GetString(0));
                            }
                        }
                    }
                }
            }

            return partNumberCodes;
        }

        public List<string> GetAllAttributeValueByGroupID(int groupID)
        {
            var attributeValues = new List<string>();
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // UNION merges both attribute tables and removes duplicates, so a value present in
                // both Attributes and AttributesN for the group is returned once. Without ORDER BY
                // the order of the list is not fixed.
                using (var cmd = new SqlCommand("SELECT AttrValue FROM Attributes where GroupID = @GroupID UNION SELECT AttrValue FROM AttributesN WHERE GroupID = @GroupID", conn))
                {
                    cmd.Parameters.AddWithValue("@GroupID", groupID);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // GetString is called with no DBNull check here, unlike the route and
                            // part-number readers.
                            attributeValues.Add(reader.GetString(0));
                        }
                    }
                }
            }

            return attributeValues;
        }

        /// <summary>
        /// Finds BOM rule actions by value in one of three modes. With validateFullPartCodes true,
        /// value is ignored and every action whose rule has ValidateFullPartNumber = 1 is returned.
        /// Otherwise includePartialMatches chooses between a LIKE search and an exact match on
        /// BOM.Value.
        /// </summary>
        public List<BOMRuleActionSearchResult> GetStandardValueBOMRulesForValue(string value, bool includePartialMatches, bool validateFullPartCodes)
        {
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                List<BOMRuleActionSearchResult> results = new List<BOMRuleActionSearchResult>();

                var query = "SELECT Rules.RuleID, Rules.Description " +
                            ", RuleList.RuleListID " +
                            ", BOM.Value " +
                            "FROM RuleActions_BOM BOM WITH(NOLOCK) " +
                            "INNER JOIN Rules WITH(NOLOCK) ON Rules.RuleID = BOM.RuleID " +
                            "INNER JOIN RuleList WITH(NOLOCK) ON Rules.RuleListID = RuleList.RuleListID " +
                            "WHERE BOM.Value IS NOT NULL";
                if (!validateFullPartCodes)
                {
                    if (includePartialMatches)
                    {
                        // Wrapping the value in % makes LIKE match it anywhere in the text: "AB12"
                        // becomes "%AB12%", which matches "XAB12-9" as well as "AB12".
                        value = "%" + value + "%";
                        query += " AND BOM.Value LIKE @SEARCHVAL";
                    }
                    else
                    {
                        query += " AND BOM.Value = @SEARCHVAL";
                    }
                }
                else
                {
                    query += " And Rules.ValidateFullPartNumber = 1";
                }

                using (var cmd = new SqlCommand(query, conn))
                {
                    cmd.CommandTimeout = 240;
                    cmd.CommandType = CommandType.Text;

                    // The parameter is added only in the two modes whose SQL mentions @SEARCHVAL.
                    if (!validateFullPartCodes)
                    {
                        cmd.Parameters.AddWithValue("@SEARCHVAL", value);
                    }

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {     // Define attributes of new row which stores this rule with it's associated BOM Action
                            // Columns are read by position in SELECT order. Value cannot be NULL
                            // here because the WHERE clause excludes it, and ToString turns it
                            // into text whatever its column type.
                            results.Add(new BOMRuleActionSearchResult
                            {
                                RuleID = reader.GetInt32(0),
                                Description = reader.GetString(1),
                                RuleListID = reader.GetInt32(2),
                                Value = reader[ 3 ].ToString()
                            });
                        }
                    }
                }

                return results;
            }
        }

        /// <summary>
        /// Searches the same way as GetStandardValueBOMRulesForValue, but over lookup tables with
        /// blt_Type 2, counting the matching attribute rows for each table. The query runs once
        /// against Attributes and once against AttributesN, and both result sets go into one list,
        /// so a table with matches in both appears twice with separate counts.
        /// </summary>
        public List<BOMLookupTableSearchResult> GetBOMLookupTablesForAttributeValue(string value, bool includePartialMatches, bool validateFullPartCodes)
        {
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                List<BOMLookupTableSearchResult> results = new List<BOMLookupTableSearchResult>();
                // Table names come only from this fixed array and are joined into the SQL text,
                // since a table name cannot be passed as a parameter.
                foreach (string attrTableName in new string[]{ "Attributes", "AttributesN" })
                {
                    string query = "SELECT BOM_LookupTables.blt_ID, BOM_LookupTables.blt_Name, COUNT(*) AS AttributeCount, BOM_LookupTables.blt_GroupID " +
                                   "FROM BOM_LookupTables " +
                                   "INNER JOIN AttributesGroup AttrGroups ON AttrGroups.GroupID = BOM_LookupTables.blt_GroupID " +
                                   "INNER JOIN " + attrTableName + " Attr ON Attr.GroupID = AttrGroups.GroupID ";
                    // The value or flag condition is appended to the ON clause of the attribute
                    // join. For an INNER JOIN this drops non-matching attribute rows just as a
                    // WHERE condition would, so COUNT(*) counts only the matching rows.
                    if (!validateFullPartCodes)
                    {
                        if (includePartialMatches)
                        {
                            value = "%" + value + "%";
                            query += " AND Attr.AttrValue LIKE @SEARCHVAL ";
                        }
                        else
                        {
                            query += " AND Attr.AttrValue = @SEARCHVAL ";
                        }
                    }
                    else
                    {
                        query += " AND BOM_LookupTables.ValidateFullPartNumber = 1 ";
                    }

                    // Grouping by table yields one row per lookup table, with AttributeCount as
                    // its number of joined attribute rows; in validateFullPartCodes mode that is
                    // every attribute row in the table's group.
                    query += "WHERE BOM_LookupTables.blt_Type = 2 " +
                             "GROUP BY BOM_LookupTables.blt_ID, BOM_LookupTables.blt_Name, BOM_LookupTables.blt_GroupID ";

                    using (var cmd = new SqlCommand(query, conn))
                    {
                        cmd.CommandTimeout = 240;
                        cmd.CommandType = CommandType.Text;

                        if (!validateFullPartCodes)
                        {
                            cmd.Parameters.AddWithValue("@SEARCHVAL", value);
                        }

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                results.Add(new BOMLookupTableSearchResult
                                {
                                    BomLookupTableID = reader.GetInt32(0),
                                    Name = reader.GetString(1),
                                    MatchingRowCount = reader.GetInt32(2),
                                    AttributeGroupID = reader.GetInt32(3)
                                });
                            }
                        }
                    }
                }

                // Sort List by ID
                results.Sort((x, y) => x.BomLookupTableID.CompareTo(y.BomLookupTableID));

                // List.Sort is not stable, so two entries with the same ID, one from each
                // attribute table, may come out in either order.
                return results;
            }
        }

        /// <summary>
        /// Replaces matching attribute values in the group of one lookup table, in both Attributes
        /// and AttributesN, and returns true when at least one row changed in either table. There
        /// is no full-part-code mode here: the match is either LIKE or exact.
        /// </summary>
        public bool UpdateAttributeValuesForBOMLookupTable(int lookupTableID, string matchingAttributeValue, string newAttributeValue, bool includePartialMatches)
        {
            int affected = 0;
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                foreach (string attrTableName in new string[]{ "Attributes", "AttributesN" })
                {
                    string updateQuery = "UPDATE " + attrTableName + " SET AttrValue = @REPLACEVAL " +
                                         "FROM BOM_LookupTables " +
                                         "INNER JOIN AttributesGroup AttrGroups ON AttrGroups.GroupID = BOM_LookupTables.blt_GroupID " +
                                         "INNER JOIN " + attrTableName + " Attr ON Attr.GroupID = AttrGroups.GroupID ";
                    if (includePartialMatches)
                    {
                        matchingAttributeValue = "%" + matchingAttributeValue + "%";
                        updateQuery += " AND Attr.AttrValue LIKE @MATCHINGATTRVAL";
                    }
                    else
                    {
                        updateQuery += " AND Attr.AttrValue = @MATCHINGATTRVAL";
                    }

                    // The blt_ID filter confines the update to the group of a single lookup table.
                    updateQuery += " WHERE BOM_LookupTables.blt_ID = @TABLEID";
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = updateQuery;
                        cmd.Parameters.AddWithValue("@TABLEID", lookupTableID);
                        cmd.Parameters.AddWithValue("@REPLACEVAL", newAttributeValue);
                        cmd.Parameters.AddWithValue("@MATCHINGATTRVAL", matchingAttributeValue);
                        // Row counts from both tables are summed; for example, 3 in Attributes and
                        // 0 in AttributesN give 3 and a true result.
                        affected += cmd.ExecuteNonQuery();
                    }
                }
            }

            return affected != 0;
        }

        /// <summary>
        /// Inserts a lookup table into the table chosen by UseType and LookupType, and records the
        /// new ID on the RuleLookup. BOM lookups go through AddOrUpdateBOMRuleLookupTable.
        /// Drawing-parameter lookups accept only Range, and pricing lookups accept Range, Custom or
        /// Basic; other pairs with these use types throw before any command executes. Every other
        /// use type goes to RuleLookupTables.
        /// </summary>
        public bool AddRuleLookupTable(RuleLookup table, bool saveTableNotes)
        {
            bool success = false;
            if (table.UseType == RuleLookupUseTypes.BOMLookups)
            {
                success = AddOrUpdateBOMRuleLookupTable(table);
            }
            else
            {
                using (var conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (var cmd = conn.CreateCommand())
                    {
                        if (table.UseType == RuleLookupUseTypes.DrawingParameterLookups)
                        {
                            if (table.LookupType == RuleLookupTypes.Range)
                            {
                                cmd.CommandText = "INSERT INTO DrawingParameterLookUpTables (Name, GroupID) OUTPUT INSERTED.ID VALUES (@Name, @GroupID)";
                                cmd.CommandType = CommandType.Text;
                            }
                            else
                            {
                                throw new ArgumentException();
                            }
                        }
                        else if (table.UseType == RuleLookupUseTypes.PricingLookups)
                        {
                            if (table.LookupType == RuleLookupTypes.Range)
                            {
                                cmd.CommandText = "INSERT INTO PricingLookupsIdentityID (Name,LookupType,PriceBookID, GroupID) OUTPUT INSERTED.ID VALUES (@Name,@LookupType,@PriceBookID, @groupId)";
                                cmd.CommandType = CommandType.Text;
                                cmd.Parameters.AddWithValue("@PriceBookID", table.PriceBookID);
                            }
                            else if (table.LookupType == RuleLookupTypes.Custom || table.LookupType == RuleLookupTypes.Basic)
                            {
                                cmd.CommandText = "INSERT INTO PricingLookupsIdentityID (Name, LookupType, StandardPricingVariable, LookupMethod, PricingVariableID, Dimension, PriceBookID, PriceModID) OUTPUT INSERTED.ID VALUES (@Name, @LookupType, @StandardCalculation, @LookupMethod, @CustomCalculationID, @CalcDimensionID, @PriceBookID, @PriceModID)";
                                cmd.CommandType = CommandType.Text;
                                cmd.Parameters.AddWithValue("@PriceBookID", table.PriceBookID);
                                cmd.Parameters.AddWithValue("@PriceModID", table.PriceModID);
                            }
                            else
                            {
                                throw new NotImplementedException();
                            }
                        }
                        else
                        {
                            cmd.CommandText = "INSERT INTO RuleLookupTables (Name, GroupID, UseType, LookupType, LookupMethod, StandardCalculation, CustomCalculationID, CalcDimensionID,DimensionID,CompareDimensionID) OUTPUT INSERTED.ID VALUES (@Name, @GroupID, @UseType, @LookupType, @LookupMethod, @StandardCalculation, @CustomCalculationID, @CalcDimensionID, @DimensionID, @CompareDimensionID)";
                            cmd.CommandType = CommandType.Text;
                        }

                        // The helper adds the full common parameter set in every branch. Each SQL
                        // text uses only the names it mentions, and the extra parameters on a text
                        // command go unused.
                        this.AddRuleLookupTableParameters(cmd, table);

                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                // OUTPUT INSERTED.ID returns the identity value of the new row.
                                // That value becomes table.ID for the caller and for the notes
                                // save below.
                                table.ID = (int)reader[ "ID" ];
                            }

                            // RecordsAffected is read after the reader is closed. For an
                            // INSERT with OUTPUT, this reflects the one inserted row.
                            reader.Close();
                            success = reader.RecordsAffected > 0;
                        }
                    }
                }
            }

            // Notes are saved whether or not the insert reported success, using whatever ID the
            // table holds; an exception above skips the notes save.
            if (saveTableNotes)
            {
                this.SaveNotesForLookupTable(table.UseType, table.ID, table.TableNotes);
            }

            return success;
        }


        /// <summary>
        /// Updates the BOM lookup table when lookupTable.ID is positive, and otherwise inserts a
        /// new one with the next free ID. Returns true when the statement affected at least one
        /// row.
        /// </summary>
        private bool AddOrUpdateBOMRuleLookupTable(RuleLookup lookupTable)
        {
            string query = string.Empty;
            // newID stays 1 only when BOM_LookUpTables is empty: MAX over no rows is NULL, which
            // ExecuteScalar returns as DBNull.
            int newID = 1;
            bool success = false;
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                if (lookupTable.ID > 0)
                {
                    // We're updating an existing Lookup Table's settings
                    query = "UPDATE BOM_LookupTables SET blt_Name = @Name, ValidateFullPartNumber = @ValidateFullPartNumber, blt_Type = @Type, blt_WindowDimensionID = @DimensionID WHERE blt_ID = @ID";
                }
                else
                {
                    // This is a brand new lookup table
                    query = "SELECT MAX(blt_ID) AS MaxID FROM BOM_LookUpTables";
                    using (var cmd = new SqlCommand(query, conn))
                    {
                        var v = cmd.ExecuteScalar();

                        if (v != DBNull.Value)
                        {
                            // For example, a highest blt_ID of 41 gives the new table the ID 42.
                            newID = Convert.ToInt32(v) + 1;
                        }
                    }

                    query = "INSERT INTO BOM_LookUpTables (blt_ID, blt_Name, blt_GroupID, blt_Type, blt_WindowDimensionID, ValidateFullPartNumber, TableType) " +
                            "OUTPUT INSERTED.blt_ID " +
                            "VALUES (@ID, @Name, @GroupID, @Type, @DimensionID, @ValidateFullPartNumber, @TableType)";
                }

                // Update and insert share one command. Only the insert SQL names @GroupID and
                // @TableType, so an update leaves the group and the table type as they were.
                using (var cmd = new SqlCommand(query, conn))
                {
                    if (lookupTable.ID > 0)
                    {
                        cmd.Parameters.AddWithValue("@ID", lookupTable.ID);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@ID", newID);
                        cmd.Parameters.AddWithValue("@GroupID", lookupTable.GroupID);
                        cmd.Parameters.AddWithValue("@TableType", "Generated - BOM");
                    }

                    cmd.Parameters.AddWithValue("@Name", lookupTable.Name);
                    cmd.Parameters.AddWithValue("@ValidateFullPartNumber", lookupTable.ValidateFullPartNumber);
                    cmd.Parameters.AddWithValue("@Type", Convert.ToInt32(lookupTable.BOMLookupType));
                    // An empty Guid is sent as NULL, meaning no window dimension.
                    if (lookupTable.MainDimensionID != Guid.Empty)
                    {
                        cmd.Parameters.AddWithValue("@DimensionID", lookupTable.MainDimensionID);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@DimensionID", DBNull.Value);
                    }

                    using (var sqlReader = cmd.ExecuteReader())
                    {
                        if (sqlReader.Read())
                        {
                            // Only the insert has an OUTPUT clause, so for an update Read returns
                            // false and lookupTable.ID keeps its value.
                            lookupTable.ID = Convert.ToInt32(sqlReader[ "blt_ID" ]);
                        }

                        sqlReader.Close();
                        // As in AddRuleLookupTable, RecordsAffected is read after Close; a zero
                        // count, such as an update whose ID matches no row, gives false.
                        success = sqlReader.RecordsAffected > 0;
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Works like AddRuleLookupTable but with UPDATE statements keyed on table.ID, and it
        /// throws for the same unsupported UseType and LookupType pairs. BOM lookups go to the same
        /// add-or-update method, which updates when the ID is positive.
        /// </summary>
        public bool UpdateRuleLookupTable(RuleLookup table, bool saveTableNotes)
        {
            bool success = false;
            if (table.UseType == RuleLookupUseTypes.BOMLookups)
            {
                success = AddOrUpdateBOMRuleLookupTable(table);
            }
            else
            {
                using (var conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (var cmd = conn.CreateCommand())
                    {
                        if (table.UseType == RuleLookupUseTypes.DrawingParameterLookups)
                        {
                            if (table.LookupType == RuleLookupTypes.Range)
                            {
                                cmd.CommandText = "UPDATE DrawingParameterLookUpTables SET Name = @Name WHERE ID = @ID";
                                cmd.CommandType = CommandType.Text;
                            }
                            else
                            {
                                throw new ArgumentException();
                            }
                        }
                        else if (table.UseType == RuleLookupUseTypes.PricingLookups)
                        {
                            if (table.LookupType == RuleLookupTypes.Range)
                            {
                                cmd.CommandText = "UPDATE PricingLookupsIdentityID SET Name = @Name, GroupID = @groupId WHERE ID = @ID";
                                cmd.CommandType = CommandType.Text;
                                cmd.Parameters.AddWithValue("@PriceBookID", table.PriceBookID);
                            }
                            else if (table.LookupType == RuleLookupTypes.Custom || table.LookupType == RuleLookupTypes.Basic)
                            {
                                cmd.CommandText = "UPDATE PricingLookupsIdentityID SET Name = @Name, StandardPricingVariable = @StandardCalculation, LookupMethod = @LookupMethod, PricingVariableID = @CustomCalculationID, Dimension = @CalcDimensionID, PriceModID = @PriceModID WHERE ID = @ID";
                                cmd.CommandType = CommandType.Text;
                                cmd.Parameters.AddWithValue("@PriceBookID", table.PriceBookID);
                                cmd.Parameters.AddWithValue("@PriceModID", table.PriceModID);
                            }
                            else
                            {
                                throw new NotImplementedException();
                            }
                        }
                        else
                        {
                            // The tab at the start of the second piece keeps "RuleLookupTables"
                            // and "SET" apart once the two strings are joined.
                            cmd.CommandText = "UPDATE RuleLookupTables" +
                                              "\tSET Name = @Name, GroupID = @GroupID, UseType = @UseType, LookupType = @LookupType, LookupMethod = @LookupMethod, StandardCalculation = @StandardCalculation, CustomCalculationID = @CustomCalculationID, CalcDimensionID = @CalcDimensionID, DimensionID = @DimensionID, CompareDimensionID = @CompareDimensionID WHERE ID = @ID";
                            cmd.CommandType = CommandType.Text;
                        }

                        // @ID is added here because the shared helper does not include it, and
                        // every UPDATE text filters on it.
                        cmd.Parameters.AddWithValue("@ID", table.ID);
                        this.AddRuleLookupTableParameters(cmd, table);

                        using (var reader = cmd.ExecuteReader())
                        {
                            // An ID that matches no row leaves RecordsAffected at zero, so success
                            // stays false.
                            success = reader.RecordsAffected > 0;
                        }
                    }
                }
            }

            // As with inserts, notes are saved whether or not the update reported success.
            if (saveTableNotes)
            {
                this.SaveNotesForLookupTable(table.UseType, table.ID, table.TableNotes);
            }

            return success;
        }

        /// <summary>
        /// Enums are sent as their integer values. MainDimensionID is sent as the Guid itself, so
        /// an empty Guid is not turned into NULL, unlike in AddOrUpdateBOMRuleLookupTable.
        /// </summary>
        private void AddRuleLookupTableParameters(SqlCommand cmd, RuleLookup table)
        {
            cmd.Parameters.AddWithValue("@Name", table.Name);
            cmd.Parameters.AddWithValue("@GroupID", table.GroupID);
            cmd.Parameters.AddWithValue("@UseType", (int)table.UseType);
            cmd.Parameters.AddWithValue("@LookupType", (int)table.LookupType);
            cmd.Parameters.AddWithValue("@LookupMethod", (int)table.LookupMethod);
            cmd.Parameters.AddWithValue("@StandardCalculation", (int)table.StandardCalculation);
            cmd.Parameters.AddWithValue("@CustomCalculationID", table.CustomCalculationID);
            cmd.Parameters.AddWithValue("@CalcDimensionID", (int)table.CalcDimension);
            cmd.Parameters.AddWithValue("@DimensionID", table.MainDimensionID);
            cmd.Parameters.AddWithValue("@CompareDimensionID", table.CompareDimensionID);
        }

        /// <summary>
        /// Deletes one lookup table from the table that matches useType, keyed on blt_ID for BOM
        /// lookups and on ID otherwise; any other use type falls through to RuleLookupTables. Table
        /// notes are not touched here.
        /// </summary>
        public bool DeleteRuleLookupTable(int tableId, RuleLookupUseTypes useType)
        {
            bool success = false;
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (var cmd = conn.CreateCommand())
                {
                    if (useType == RuleLookupUseTypes.DrawingParameterLookups)
                    {
                        cmd.CommandText = "DELETE FROM DrawingParameterLookUpTables WHERE ID = @LookupTableID";
                        cmd.CommandType = CommandType.Text;
                    }
                    else if (useType == RuleLookupUseTypes.PricingLookups)
                    {
                        cmd.CommandText = "DELETE FROM PricingLookupsIdentityID WHERE ID = @LookupTableID";
                        cmd.CommandType = CommandType.Text;
                    }
                    else if (useType == RuleLookupUseTypes.BOMLookups)
                    {
                        cmd.CommandText = "DELETE FROM BOM_LookupTables WHERE blt_ID = @LookupTableID";
                        cmd.CommandType = CommandType.Text;
                    }
                    else
                    {
                        cmd.CommandText = "DELETE FROM RuleLookupTables WHERE ID = @LookupTableID";
                        cmd.CommandType = CommandType.Text;
                    }

                    cmd.Parameters.AddWithValue("@LookupTableID", tableId);
                    // The DELETE runs through ExecuteReader, and success is true only when the
                    // reader's RecordsAffected is above zero, so an ID that matches no row gives
                    // false.
                    using (var reader = cmd.ExecuteReader())
                    {
                        success = reader.RecordsAffected > 0;
                    }
                }
            }

            return success;
        }
    }
}
