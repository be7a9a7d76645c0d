/*
 * Builds SQL against the inventory and scheduler databases for cost history, purchase orders that
 * are late, branch lookup by code, excluded dates and quote numbers, and maps the result rows into
 * objects and lists. Most public entry points branch on m_oSchedulerConfig.UseFENMEROSchema, which
 * picks the integer-id or Guid-id table set and the connection used. The FENMERO paths open their
 * own connection through GetFENMEROConn, catch every exception, show it through ErrorHandler and
 * then return an empty or default result. The other paths use the shared connection helpers or a
 * fresh connection and let exceptions reach the caller. Scheduler tables are reached by prefixing
 * their names with m_sSchedulerDatabase, while unprefixed tables resolve in the connection's
 * current database.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;


using TormeVex;

using ZALDETIA.Errorhandler;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    public partial class RemoteDataAccess
    {
        #region "Product Costing"

        /// <summary>
        /// Returns one CostHistory per calendar day on which the item was bought between StartDate
        /// and EndDate, with the average group cost for that day. Because of the join to
        /// PurchasedParts, only groups with at least one part row count, and a group's cost enters
        /// the average once per matching part row. The list is ordered by day and has no entries
        /// when nothing matches.
        /// </summary>
        private ArrayList GetCostHistory(DateTime StartDate, DateTime EndDate, Guid ItemID)
        {
            ArrayList myList = new ArrayList();

            DataTable dt = new DataTable();
            StringBuilder sbSql = new StringBuilder();
            StringBuilder sbDate = new StringBuilder();

            // The purchase date goes to text as style 101 (mm/dd/yyyy) and back to DATETIME, which
            // drops the time of day so that all purchases on one day fall into the same group. The
            // same text is reused in SELECT, GROUP BY and ORDER BY; SQL Server needs the grouped
            // expression to match the selected one, so a change here has to stay shared.
            sbDate.Append(@"CONVERT(DATETIME,CONVERT(VARCHAR,PO.PurchaseDate,101)) ");
            sbSql.Append(@"SELECT " + sbDate.ToString() + @"AS HistoryDate,");
            sbSql.Append(@"IM.Code,AVG(PPG.Cost) AS Cost ");                        
            // The scheduler tables are qualified with m_sSchedulerDatabase, but ItemMaster below
            // is not, so it resolves in whatever database the connection that runs the query is
            // using.
            sbSql.Append(@"FROM " + m_sSchedulerDatabase + @".dbo.PurchaseOrder PO WITH(NOLOCK) ");
            sbSql.Append(@"INNER JOIN " + m_sSchedulerDatabase + @".dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ");
            sbSql.Append(@"ON PPG.PurchaseOrderID = PO.PurchaseOrderID ");
            sbSql.Append(@"INNER JOIN " + m_sSchedulerDatabase + @".dbo.PurchasedParts PP WITH(NOLOCK) ");
            sbSql.Append(@"ON PP.PurchasedPartsGroupsID = PPG.PurchasedPartsGroupsID ");            
            sbSql.Append(@"INNER JOIN ItemMaster IM WITH(NOLOCK) ON IM.ID = PPG.ItemMasterID ");
            sbSql.Append(@"WHERE PO.PurchaseDate >= " + SetDateSearch(StartDate) + @" AND ");
            // The end date is inclusive: with EndDate on the 5th, the test is PurchaseDate before
            // the 6th, so purchases made at any time on the 5th are counted.
            sbSql.Append(@"PO.PurchaseDate < " + SetDateSearch(EndDate.AddDays(1)) + @" AND ");
            sbSql.Append(@"IM.ID = '" + ItemID.ToString() + @"' ");
            sbSql.Append(@"GROUP BY " + sbDate.ToString() + @",IM.Code ");
            sbSql.Append(@"ORDER BY " + sbDate.ToString() + @",IM.Code ");

            // The loop below reads the columns by the aliases HistoryDate, Code and Cost, so those
            // names in the SELECT must not change.
            dt = ExecuteRecord(sbSql.ToString());

            CostHistory _costHistory;

            foreach (DataRow dr in dt.Rows)
            {
                _costHistory = new CostHistory();

                // Each column is checked for DBNull on its own; a null leaves that property at
                // whatever default CostHistory gives it instead of throwing in the conversion.
                if (dr["HistoryDate"] != DBNull.Value) { _costHistory.HistoryDate = Convert.ToDateTime(dr["HistoryDate"]); }
                if (dr["Code"] != DBNull.Value) { _costHistory.ItemCode = dr["Code"].ToString(); }
                if (dr["Cost"] != DBNull.Value) { _costHistory.Cost = Convert.ToDouble(dr["Cost"]); }

                myList.Add(_costHistory);
            }

            return myList;
        }



        #endregion

        public ArrayList GetInventoryForDelayedPO(string BranchID, string GroupID, string Category, string ProductCode, string vendorID, string planner, string Class, string Type, InventoryMethods stockType, DateTime dateFrom, DateTime dateTo)
        {
            // UseFENMEROSchema decides how the ids are read. It uses integer ids when set and Guid ids
            // when not. Both BranchID and vendorID must parse in the chosen form, or the
            // conversion throws here, before either overload's own error handling runs.
            if (m_oSchedulerConfig.UseFENMEROSchema)
                return GetInventoryForDelayedPO(Convert.ToInt32(BranchID), GroupID, Category, ProductCode, Convert.ToInt32(vendorID), planner, Class, Type, stockType, dateFrom, dateTo);
            else
                return GetInventoryForDelayedPO(new Guid(BranchID), GroupID, Category, ProductCode, new Guid(vendorID), planner, Class, Type, stockType, dateFrom, dateTo);
        }

        /// <summary>
        /// Returns a two-element list: index 0 holds the InventoryItem rows and index 1 holds the
        /// PurchaseOrderInfo rows, filled in step so that entry i of one matches entry i of the
        /// other. It finds unreceived and uncancelled purchase-order lines expected before today
        /// for one branch, filtered by the optional arguments. On any exception the error is shown
        /// and the returned list has no elements at all.
        /// </summary>
        private ArrayList GetInventoryForDelayedPO(int BranchID, string GroupID, string Category, string ProductCode, int vendorID, string planner, string Class, string Type, InventoryMethods stockType, DateTime dateFrom, DateTime dateTo)
        {
            // Holds the lock on this instance for the whole query, so two calls to this method on
            // the same object run one after the other.
            lock (this)
            {

                ArrayList myList = new ArrayList();

                SqlConnection oConn = null;
                SqlCommand oCmd = null;
                SqlDataReader myReader = null;

                InventoryItem myItem = null;

                PurchaseOrderInfo _PO = null;

                try
                {
                    oConn = GetFENMEROConn();

                    string sSql;
                    string JoinSql = string.Empty;
                    // Starting with the always-true 0=0 lets every optional filter, and the fixed
                    // conditions appended later, begin with AND no matter which filters are used.
                    string WhereSql = "WHERE 0=0 ";
                    List<SqlParameter> whereParams = new List<SqlParameter>();

                    // A vendorID of 0 means no vendor filter; otherwise the VendorParts join
                    // limits the rows to items that vendor supplies.
                    if (vendorID != 0)
                    {
                        JoinSql = " INNER JOIN VendorParts VP WITH (NOLOCK) ON VP.ItemMasterID = ItemMasters.ID ";
                        WhereSql += " AND VP.VendorID = '" + vendorID.ToString() + "'";
                    }

                    // The test is against string.Empty, so a null planner still adds the filter:
                    // null is not equal to "", and the ?? then binds @Planner to "", which matches
                    // only rows whose Planner is an empty string. Class below behaves the same
                    // way.
                    if (planner != string.Empty)
                    {
                        WhereSql += " AND ItemMasters.Planner = @Planner ";
                        whereParams.Add(new SqlParameter("@Planner", planner ?? string.Empty));
                    }

                    if (Class != string.Empty)
                    {
                        WhereSql += " AND ItemMasters.Class = @Class ";
                        whereParams.Add(new SqlParameter("@Class", Class ?? string.Empty));
                    }

                    // Matching is case-insensitive because of ToLower; any other Type value, such
                    // as "all", adds no condition. A null Type throws here, and that error goes to
                    // the catch block.
                    switch (Type.ToLower())
                    {
                        case "not purchased":
                            WhereSql += " AND ItemMasters.Purchase = 0 AND ItemMasters.Manufactured = 0 ";
                            break;
                        case "purchased":
                            WhereSql += " AND ItemMasters.Purchase = 1 AND ItemMasters.Manufactured = 0 ";
                            break;
                        case "manufactured":
                            WhereSql += " AND ItemMasters.Manufactured = 1 AND ItemMasters.Purchase = 0 ";
                            break;
                    }

                    if (stockType != InventoryMethods.All)
                    {
                        // The enum's integer value is written straight into the SQL, so the stored
                        // InventoryMethod numbers must match the InventoryMethods values.
                        WhereSql += " AND ItemMasters.InventoryMethod = " + (int)stockType + " ";
                    }

                    if (GroupID != "")
                    {
                        WhereSql += " AND ItemMasters.GroupID = @GroupID ";
                        whereParams.Add(new SqlParameter("@GroupID", GroupID ?? string.Empty));
                    }

                    if (Category != "")
                    {
                        // This is a prefix match: "AB" matches "ABC" and "AB-1". Any % or _ inside
                        // Category keeps its LIKE meaning, because only the trailing % is added.
                        // ProductCode below works the same way.
                        WhereSql += " AND ItemMasters.Category LIKE @Category + '%'";
                        whereParams.Add(new SqlParameter("@Category", Category ?? string.Empty));
                    }

                    if (ProductCode != "")
                    {
                        WhereSql += " AND ItemMasters.Code LIKE @ProductCode + '%'";
                        whereParams.Add(new SqlParameter("@ProductCode", ProductCode ?? string.Empty));
                    }

                    // The range applies only when both dates are set; if either is
                    // DateTime.MinValue, no ExpectedDate range is added. The end is inclusive
                    // through AddDays(1), as in GetCostHistory.
                    if (dateFrom != DateTime.MinValue && dateTo != DateTime.MinValue)
                    {
                        WhereSql += " AND PO.ExpectedDate >= " + SetDateSearch(dateFrom) + " AND PO.ExpectedDate < " + SetDateSearch(dateTo.AddDays(1)) + " ";
                    }

                    // Two SELECTs are joined by UNION. The first reaches purchase-order lines
                    // through PurchasedParts.ItemMasterId, and the second through Parts matched on
                    // the item code and its PartSequences. UNION needs both column lists in the
                    // same order, and it drops rows that come back through both paths. JoinSql and
                    // WhereSql are inserted into both halves, so each filter applies to both. Both
                    // halves keep only orders expected before today's date on the server, with
                    // neither the order nor the part received or cancelled, and with no vendor or
                    // a vendor that is not deleted. The Branches join requires the order to ship
                    // to the branch being queried. The final ORDER BY sorts the whole union by
                    // order number and then by code.
                    sSql =
                    "SELECT ItemMasters.ID, ItemMasters.Code, ItemMasters.Category, ItemMasters.Description, " +
                            "ISNULL(ItemLocations.OrderedQuantity,0) AS OrderedQuantity, " +
                            "ISNULL(ItemLocations.OnHandQuantity,0) AS OnHandQuantity, ItemGroups.Name AS GroupName, " +
                            "ISNULL(ItemLocations.AvailableQuantity,0) AS AvailableQuantity, ItemMasters.GroupID, " +
                            "ISNULL(ItemLocations.CommitedQuantity,0) AS CommitedQuantity, " +
                            "ISNULL(ItemLocations.WIPQuantity,0) AS WIPQuantity, ISNULL(ItemLocations.ReorderPoint,0) AS ReorderPoint, " +
                            "ISNULL(ItemMasters.PurchaseLeadTime,0) AS PurchaseLeadTime, " +
                            "PO.PurchaseOrderID, PO.PurchaseOrderNumber, CONVERT(varchar, PO.ExpectedDate, 101) AS ExpectedDate, " +
                            "PO.IsStock, PO.VendorID, PO.ShippingAddressID, B.Name as BName, V.Name as VName, ItemMasters.UOM, ItemMasters.PurchaseUoM, ItemMasters.SpecialOrder "  +
                    "FROM ItemMasters WITH (NOLOCK) " +
                    "INNER JOIN ItemGroups WITH (NOLOCK) ON ItemMasters.GroupID = ItemGroups.GroupID " +
                    "INNER JOIN ItemLocations WITH (NOLOCK) ON ItemLocations.ItemMasterID = ItemMasters.ID AND ItemLocations.BranchID = '" + BranchID + "' " +
                    @" INNER JOIN dbo.PurchasedParts PP WITH(NOLOCK) ON PP.ItemMasterId = ItemMasters.ID
                       INNER JOIN dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ON PPG.PurchasedPartsGroupsID = PP.PurchasedPartsGroupsID
                       INNER JOIN dbo.PurchaseOrders PO WITH(NOLOCK) ON PO.PurchaseOrderID = PPG.PurchaseOrderID  
                       INNER JOIN Branches B WITH (NOLOCK) ON PO.ShippingAddressID = B.BranchID AND B.BranchID = ItemLocations.BranchID 
                       LEFT OUTER JOIN VENDORS V WITH (NOLOCK) ON PO.VendorID = V.VendorID " +  JoinSql + " " + WhereSql +
                    " AND PO.ExpectedDate < CONVERT(DATETIME,CONVERT(VARCHAR,GETDATE(),101)) AND PO.Status <> " + (int)InventoryPOStatus.Received + " AND PO.Status <> " + (int)InventoryPOStatus.Cancelled + " AND PP.Status <> " + (int)PurchasedPartsStatus.Received + " AND PP.Status <> " + (int)PurchasedPartsStatus.Cancelled + " " +
                    " AND (V.IsDeleted = 0  or V.IsDeleted is Null)" +
                   @" UNION 
                    SELECT ItemMasters.ID, ItemMasters.Code , ItemMasters.Category, ItemMasters.Description, " +
                            "ISNULL(ItemLocations.OrderedQuantity,0) AS OrderedQuantity, " +
                            "ISNULL(ItemLocations.OnHandQuantity,0) AS OnHandQuantity, ItemGroups.Name AS GroupName, " +
                            "ISNULL(ItemLocations.AvailableQuantity,0) AS AvailableQuantity, ItemMasters.GroupID, " +
                            "ISNULL(ItemLocations.CommitedQuantity,0) AS CommitedQuantity, " +
                            "ISNULL(ItemLocations.WIPQuantity,0) AS WIPQuantity, ISNULL(ItemLocations.ReorderPoint,0) AS ReorderPoint, " +
                            "ISNULL(ItemMasters.PurchaseLeadTime,0) AS PurchaseLeadTime, " +
                            "PO.PurchaseOrderID, PO.PurchaseOrderNumber, CONVERT(varchar, PO.ExpectedDate, 101) AS ExpectedDate, " +
                            "PO.IsStock, PO.VendorID, PO.ShippingAddressID, B.Name as BName, V.Name as VName, ItemMasters.UOM, ItemMasters.PurchaseUoM, ItemMasters.SpecialOrder " +
                    "FROM ItemMasters WITH (NOLOCK) " +
                    "INNER JOIN ItemGroups WITH (NOLOCK) ON ItemMasters.GroupID = ItemGroups.GroupID " +
                    "INNER JOIN ItemLocations WITH (NOLOCK) ON ItemLocations.ItemMasterID = ItemMasters.ID AND ItemLocations.BranchID = '" + BranchID + "' " +
                    @" INNER JOIN Parts P WITH (NOLOCK) ON P.Code = ItemMasters.Code
                       INNER JOIN PartSequences PS WITH (NOLOCK) ON PS.PartID = P.PartID
                       INNER JOIN dbo.PurchasedParts PP WITH(NOLOCK) ON PP.PartSequenceID = PS.PartSequenceID
                       INNER JOIN dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ON PPG.PurchasedPartsGroupsID = PP.PurchasedPartsGroupsID
                       INNER JOIN dbo.PurchaseOrders PO WITH(NOLOCK) ON PO.PurchaseOrderID = PPG.PurchaseOrderID  
                       INNER JOIN Branches B WITH (NOLOCK) ON PO.ShippingAddressID = B.BranchID AND B.BranchID = ItemLocations.BranchID 
                       LEFT OUTER JOIN VENDORS V WITH (NOLOCK) ON PO.VendorID = V.VendorID " + JoinSql + " " + WhereSql +
                    " AND PO.ExpectedDate < CONVERT(DATETIME,CONVERT(VARCHAR,GETDATE(),101)) AND PO.Status <> " + (int)InventoryPOStatus.Received + " AND PO.Status <> " + (int)InventoryPOStatus.Cancelled + " AND PP.Status <> " + (int)PurchasedPartsStatus.Received + " AND PP.Status <> " + (int)PurchasedPartsStatus.Cancelled + " " +
                    " AND (V.IsDeleted = 0  or V.IsDeleted is Null)" +
                   "ORDER BY PurchaseOrderNumber, Code ";
                    oCmd = new SqlCommand(sSql, oConn);
                    oCmd.CommandType = CommandType.Text;
                    // Each parameter is added once even though WhereSql appears in both halves of
                    // the UNION; SQL Server lets the same named parameter be used several times in
                    // one command.
                    oCmd.Parameters.AddRange(whereParams.ToArray());
                    SetCommandTimeout(ref oCmd);

                    myReader = oCmd.ExecuteReader();
                    ArrayList _inventoryList = new ArrayList();
                    ArrayList _poList = new ArrayList();
                    // Each row yields one item and one order entry, so an item with several late
                    // orders appears once per order in the inventory list.
                    while (myReader.Read())
                    {

                        myItem = new InventoryItem(m_oSchedulerConfig.UseFENMEROSchema);
                        FillShortInventoryItemRowsDelayedPO(myItem, myReader);
                        _inventoryList.Add(myItem);

                        _PO = new PurchaseOrderInfo();

                        // Convert.ToString turns a DBNull into an empty string, but
                        // Convert.ToDateTime and Convert.ToBoolean throw on DBNull, so a null
                        // ExpectedDate or IsStock ends the read in the catch block. ExpectedDate
                        // arrives as mm/dd/yyyy text from the style-101 CONVERT and is parsed back
                        // here.
                        _PO.PurchaseOrderID = Convert.ToString(myReader["PurchaseOrderID"]);
                        _PO.PurchaseOrderNumber = myReader["PurchaseOrderNumber"].ToString();
                        _PO.ExpectedDate = Convert.ToDateTime(myReader["ExpectedDate"]);
                        _PO.IsStock = Convert.ToBoolean(myReader["IsStock"]);
                        _PO.VendorID = Convert.ToString(myReader["VendorID"]);
                        _PO.VendorName = myReader["VName"].ToString();
                        _PO.BranchID = Convert.ToString(myReader["ShippingAddressID"]);
                        _PO.BranchName = myReader["BName"].ToString();
                        _poList.Add(_PO);
                    }
                    // The two lists are added only after the whole reader has been read, so a
                    // failure partway through returns an empty outer list rather than partial
                    // results.
                    myList.Add(_inventoryList);
                    myList.Add(_poList);
                }

                catch (System.Exception myEx)
                {
                    ErrorHandler MyErrorHandler = new ErrorHandler(myEx);
                    MyErrorHandler.ShowDialog();
                    MyErrorHandler.Dispose();
                }

                finally
                {
                    // The reader is closed before its connection, and each is checked for null
                    // because the exception may come before either was created.
                    if (myReader != null)
                    {
                        myReader.Close();
                        myReader.Dispose();
                    }

                    if (oConn != null)
                    {
                        oConn.Close();
                        oConn.Dispose();
                    }
                }

                return myList;
            }
        }



        /// <summary>
        /// Same filters and same two-list result as the integer overload, but built on the
        /// ItemMaster, ItemLocation and InventoryItemGroup tables, with the scheduler tables
        /// reached through the m_sSchedulerDatabase prefix. There is no try/catch here, so any
        /// exception goes straight to the caller instead of being shown in a dialog.
        /// </summary>
        private ArrayList GetInventoryForDelayedPO(Guid BranchID, string GroupID, string Category, string ProductCode, Guid vendorID, string planner, string Class, string Type, InventoryMethods stockType, DateTime dateFrom, DateTime dateTo)
        {
            lock (this)
            {

                ArrayList myList = new ArrayList();

                InventoryItem myItem = null;

                PurchaseOrderInfo _PO = null;

                // This overload uses the shared m_oConn opened here and closed by CloseConnection
                // at the end. While the lock is held, no other call to this method on the same
                // instance can open or close it.
                OpenConnection();

                string sSql;
                string JoinSql = string.Empty;
                string WhereSql = "WHERE 0=0 ";
                List<SqlParameter> whereParams = new List<SqlParameter>();

                // Guid.Empty means no vendor filter. Note that this schema's VendorParts is joined
                // on VP.ItemID, not ItemMasterID.
                if (vendorID != Guid.Empty)
                {
                    JoinSql = " INNER JOIN VendorParts VP ON VP.ItemID = ItemMaster.ID ";
                    WhereSql += " AND VP.VendorID = '" + vendorID.ToString() + "'";
                }

                if (planner != string.Empty)
                {
                    WhereSql += " AND ItemMaster.Planner = @Planner ";
                    whereParams.Add(new SqlParameter("@Planner", planner ?? string.Empty));
                }

                if (Class != string.Empty)
                {
                    WhereSql += " AND ItemMaster.Class = @Class ";
                    whereParams.Add(new SqlParameter("@Class", Class ?? string.Empty));
                }

                switch (Type.ToLower())
                {
                    case "not purchased":
                        WhereSql += " AND ItemMaster.Purchase = 0 AND ItemMaster.Manufactured = 0 ";
                        break;
                    case "purchased":
                        WhereSql += " AND ItemMaster.Purchase = 1 AND ItemMaster.Manufactured = 0 ";
                        break;
                    case "manufactured":
                        WhereSql += " AND ItemMaster.Manufactured = 1 AND ItemMaster.Purchase = 0 ";
                        break;
                }

                if (stockType != InventoryMethods.All)
                {
                    WhereSql += " AND ItemMaster.InventoryMethod = " + (int)stockType + " ";
                }

                if (GroupID != "")
                {
                    WhereSql += " AND ItemMaster.GroupID = @GroupID ";
                    whereParams.Add(new SqlParameter("@GroupID", GroupID ?? string.Empty));
                }

                if (Category != "")
                {
                    WhereSql += " AND ItemMaster.Category LIKE @Category + '%'";
                    whereParams.Add(new SqlParameter("@Category", Category ?? string.Empty));
                }

                if (ProductCode != "")
                {
                    WhereSql += " AND ItemMaster.Code LIKE @ProductCode + '%'";
                    whereParams.Add(new SqlParameter("@ProductCode", ProductCode ?? string.Empty));
                }


                if (dateFrom != DateTime.MinValue && dateTo != DateTime.MinValue)
                {   
                    WhereSql += " AND PO.ExpectedDate >= " + SetDateSearch(dateFrom) + " AND PO.ExpectedDate < " + SetDateSearch(dateTo.AddDays(1)) + " ";
                }

                // The first half cuts off at today's date using GETDATE on the server. The second
                // half compares the date part of ExpectedDate with today's date from
                // GetDateAndTime written as MM/dd/yy text, which SQL Server converts using the
                // session's date settings. Keep that in mind if the client clock or format
                // changes.
                sSql =
                "SELECT ItemMaster.ID, ItemMaster.Code, ItemMaster.Category, ItemMaster.Description, " +
                        "ISNULL(ItemLocation.OrderedQuantity,0) AS OrderedQuantity, " +
                        "ISNULL(ItemLocation.OnHandQuantity,0) As OnHandQuantity, InventoryItemGroup.Name As GroupName, " +
                        "ISNULL(ItemLocation.AvailableQuantity,0) AS AvailableQuantity, ItemMaster.GroupID, " +
                        "ISNULL(ItemLocation.CommitedQuantity,0) AS CommitedQuantity, " +
                        "ISNULL(ItemLocation.WIPQuantity,0) AS WIPQuantity, ISNULL(ItemLocation.ReorderPoint,0) AS ReorderPoint, " +
                        "ISNULL(ItemMaster.PurchaseLeadTime,0) AS PurchaseLeadTime, " +
                        "PO.PurchaseOrderID, PO.PurchaseOrderNumber, CONVERT(varchar, PO.ExpectedDate, 101) AS ExpectedDate, " +
                        "PO.IsStock, PO.VendorID, PO.ShippingAddressID, B.Name as BName, V.Name as VName, ItemMaster.UOM, ItemMaster.PurchaseUoM, ItemMaster.SpecialOrder " +
                "FROM ItemMaster " +
                "INNER JOIN InventoryItemGroup ON ItemMaster.GroupID = InventoryItemGroup.GroupID " +
                "INNER JOIN ItemLocation ON ItemLocation.ItemMasterID = ItemMaster.ID AND ItemLocation.BranchID = '" + BranchID + "' " +
                "INNER JOIN " + m_sSchedulerDatabase + ".dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ON PPG.ItemMasterID = ItemMaster.ID " +
                "INNER JOIN " + m_sSchedulerDatabase + "..PurchaseOrder PO ON PO.PurchaseOrderID = PPG.PurchaseOrderID " +
                "INNER JOIN " + m_sSchedulerDatabase + "..PurchasedParts PP ON PP.PurchasedPartsGroupsID = PPG.PurchasedPartsGroupsID " +
                "INNER JOIN " + m_sSchedulerDatabase + "..Branch B ON PO.ShippingAddressID = B.BranchID AND B.BranchID = ItemLocation.BranchID " +
                "LEFT OUTER JOIN VENDOR V ON PO.VendorID = V.VendorID " + JoinSql + " " + WhereSql +
                " AND PO.ExpectedDate < CONVERT(DATETIME,CONVERT(VARCHAR,GETDATE(),101)) AND PO.Status <> " + (int)InventoryPOStatus.Received + " AND PO.Status <> " + (int)InventoryPOStatus.Cancelled + " AND PP.Status <> " + (int)PurchasedPartsStatus.Received + " AND PP.Status <> " + (int)PurchasedPartsStatus.Cancelled + " " +
                " AND (V.IsDeleted = 0  or V.IsDeleted is Null)" +
               @" UNION 
                    SELECT ItemMaster.ID, ItemMaster.Code , ItemMaster.Category, ItemMaster.Description, " +
                            "ISNULL(ItemLocation.OrderedQuantity,0) AS OrderedQuantity, " +
                            "ISNULL(ItemLocation.OnHandQuantity,0) As OnHandQuantity, InventoryItemGroup.Name As GroupName, " +
                            "ISNULL(ItemLocation.AvailableQuantity,0) AS AvailableQuantity, ItemMaster.GroupID, " +
                            "ISNULL(ItemLocation.CommitedQuantity,0) AS CommitedQuantity, " +
                            "ISNULL(ItemLocation.WIPQuantity,0) AS WIPQuantity, ISNULL(ItemLocation.ReorderPoint,0) AS ReorderPoint, " +
                            "ISNULL(ItemMaster.PurchaseLeadTime,0) AS PurchaseLeadTime, " +
                            "PO.PurchaseOrderID, PO.PurchaseOrderNumber, CONVERT(varchar, PO.ExpectedDate, 101) AS ExpectedDate, " +
                            "PO.IsStock, PO.VendorID, PO.ShippingAddressID, B.Name as BName, V.Name as VName, ItemMaster.UOM, ItemMaster.PurchaseUoM, ItemMaster.SpecialOrder " +
                    "FROM ItemMaster " +
                    "INNER JOIN InventoryItemGroup ON ItemMaster.GroupID = InventoryItemGroup.GroupID " +
                    "INNER JOIN ItemLocation ON ItemLocation.ItemMasterID = ItemMaster.ID AND ItemLocation.BranchID = '" + BranchID + "' " +
                    "INNER JOIN " + m_sSchedulerDatabase + "..Part P ON P.Code = ItemMaster.Code " +
                    "INNER JOIN " + m_sSchedulerDatabase + "..PartSequence PS ON PS.PartID = P.PartID " +
                    "INNER JOIN " + m_sSchedulerDatabase + ".dbo.PurchasedParts PP ON PP.PartSequenceID = PS.PartSequenceID " +
                    "INNER JOIN " + m_sSchedulerDatabase + ".dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ON PPG.PurchasedPartsGroupsID = PP.PurchasedPartsGroupsID " +
                    "INNER JOIN " + m_sSchedulerDatabase + ".dbo.PurchaseOrder PO ON PO.PurchaseOrderID = PPG.PurchaseOrderID " +
                    "INNER JOIN " + m_sSchedulerDatabase + "..Branch B ON PO.ShippingAddressID = B.BranchID AND B.BranchID = ItemLocation.BranchID " +
                    "LEFT OUTER JOIN VENDOR V ON PO.VendorID = V.VendorID " + JoinSql + " " + WhereSql +
                    " AND Convert(dateTime, Convert(varchar, PO.ExpectedDate, 101)) < '" + GetDateAndTime().ToString("MM/dd/yy") + "' AND PO.Status <> " + (int)InventoryPOStatus.Received + " AND PO.Status <> " + (int)InventoryPOStatus.Cancelled + " AND PP.Status <> " + (int)PurchasedPartsStatus.Received + " AND PP.Status <> " + (int)PurchasedPartsStatus.Cancelled + " " +
                    " AND (V.IsDeleted = 0  or V.IsDeleted is Null)" +
               "ORDER BY PurchaseOrderNumber, Code ";

                SqlCommand oCmd = new SqlCommand(sSql, m_oConn);
                // The timeout comes from this instance's CommandTimeOut property, not from
                // SetCommandTimeout as in the integer overload.
                oCmd.CommandTimeout = this.CommandTimeOut;
                oCmd.Parameters.AddRange(whereParams.ToArray());
                SqlDataReader myReader = oCmd.ExecuteReader();
                ArrayList _inventoryList = new ArrayList();
                ArrayList _poList = new ArrayList();
                while (myReader.Read())
                {
                    myItem = new InventoryItem(m_oSchedulerConfig.UseFENMEROSchema);
                    FillShortInventoryItemRowsDelayedPO(myItem, myReader);
                    _inventoryList.Add(myItem);

                    _PO = new PurchaseOrderInfo();

                    _PO.PurchaseOrderID = Convert.ToString(myReader["PurchaseOrderID"]);
                    _PO.PurchaseOrderNumber = myReader["PurchaseOrderNumber"].ToString();
                    _PO.ExpectedDate = Convert.ToDateTime(myReader["ExpectedDate"]);
                    _PO.IsStock = Convert.ToBoolean(myReader["IsStock"]);
                    _PO.VendorID = Convert.ToString(myReader["VendorID"]);
                    _PO.VendorName = myReader["VName"].ToString();
                    _PO.BranchID = Convert.ToString(myReader["ShippingAddressID"]);
                    _PO.BranchName = myReader["BName"].ToString();
                    _poList.Add(_PO);
                }
                myList.Add(_inventoryList);
                myList.Add(_poList);
                // The reader must be closed before CloseConnection releases m_oConn.
                myReader.Close();
                CloseConnection();

                return myList;
            }
        }
        #region "Other"

        /// <summary>
        /// Returns the branch whose code equals Code, but only when exactly one row matches. If
        /// there are no matches or more than one, it returns a default Branch whose BranchID is "0"
        /// in the FENMERO schema or the Guid.Empty text otherwise. In the FENMERO path an exception
        /// is shown in a dialog and the default is returned.
        /// </summary>
        public Branch GetLocationBasedOnCode(string Code)
        {   
            Branch myItem = new Branch(m_oSchedulerConfig.UseFENMEROSchema);

            if (m_oSchedulerConfig.UseFENMEROSchema)
            {

                SqlConnection oConn = null;
                SqlCommand oCmd = null;
                SqlDataReader myReader = null;

                try
                {

                    oConn = GetFENMEROConn();

                    // The not-found marker is set before the query, so it stays in place unless a
                    // single match replaces myItem.
                    myItem.BranchID = "0";

                    ArrayList myList = new ArrayList();

                    // The code is passed to the GetAllBranchInfoByBranchCode stored procedure as
                    // the @BranchCode VarChar parameter rather than being placed in the SQL text.
                    oCmd = new SqlCommand("GetAllBranchInfoByBranchCode", oConn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    CreateParams(ref oCmd
                                    , "@BranchCode", SqlDbType.VarChar, (Code)
                                    );

                    SetCommandTimeout(ref oCmd);

                    myReader = oCmd.ExecuteReader();

                    while (myReader.Read())
                    {
                        Branch _Branch = new Branch(m_oSchedulerConfig.UseFENMEROSchema);
                        FillBranchRows(_Branch, myReader);
                        myList.Add(_Branch);
                    }
                    // Two branches with the same code are treated like no match, so the caller
                    // gets the default branch and not the first of the two.
                    if (myList.Count == 1)
                    {
                        myItem = (Branch)myList[0];
                    }
                }
                catch (System.Exception myEx)
                {
                    ErrorHandler MyErrorHandler = new ErrorHandler(myEx);
                    MyErrorHandler.ShowDialog();
                    MyErrorHandler.Dispose();
                }
                finally
                {
                    if (myReader != null)
                    {
                        myReader.Close();
                        myReader.Dispose();
                    }
                    if (oConn != null)
                    {
                        oConn.Close();
                        oConn.Dispose();
                    }
                }
            }
            else
            {   
                // Here the not-found marker is the string form of Guid.Empty, because this schema
                // uses Guid branch ids.
                myItem.BranchID = Guid.Empty.ToString();

                ArrayList myList = new ArrayList();

                // A null Code becomes an empty string, and each single quote is doubled, so A'B is
                // sent as 'A''B' and stays one string literal.
                SqlDataReader myReader = ExecuteDataReader(m_sSchedulerConnString, "select * from Branch where BranchCode='" + (Code ?? string.Empty).Replace("'", "''") + "'");

                while (myReader.Read())
                {
                    Branch myBranch = new Branch(m_oSchedulerConfig.UseFENMEROSchema);
                    FillBranchRows(myBranch, myReader);
                    myList.Add(myBranch);
                }
                if (myList.Count == 1)
                {
                    myItem = (Branch)myList[0];
                }
            }
            return myItem;
        }

        /// <summary>
        /// Returns a list of lists, one inner list for each child container of ParentContainerID
        /// that has items. Child ids come from GetAllContainerChildren, called with the inverse of
        /// isIncludedChildContent. isContainerTo chooses GetAllItemContainers, which returns a
        /// list, or GetItemContainers, which fills the list passed by ref.
        /// </summary>
        public ArrayList GetChildContainerItems(string ParentContainerID, bool isContainerTo, bool isIncludedChildContent)
        {
            ArrayList ContainerItemArray = new ArrayList();
            ArrayList ChildContainerIDArray = GetAllContainerChildren(ParentContainerID, !isIncludedChildContent);

            for (int i = 0; i < ChildContainerIDArray.Count; i++)
            {
                // A new list for each child keeps every child's items in a separate entry of the
                // result.
                ArrayList containerItems = new ArrayList();

                if (isContainerTo)
                {
                    containerItems = GetAllItemContainers(Convert.ToString(ChildContainerIDArray[i]));
                }
                else
                {
                    GetItemContainers(ref containerItems, Convert.ToString(ChildContainerIDArray[i]));
                }

                // Children with no items are skipped, so the positions in the result do not line
                // up with the positions in ChildContainerIDArray.
                if (containerItems.Count > 0)
                {
                    ContainerItemArray.Add(containerItems);
                }
            }
            return ContainerItemArray;
        }
       
        /// <summary>
        /// Returns true when the date appears in the excluded-dates data, and any returned row
        /// counts. The FENMERO path asks the IsExcludedDate stored procedure and returns false
        /// after showing any error. The other path queries ExcludedDates through
        /// m_sBraberenConnString and lets exceptions reach the caller.
        /// </summary>
        public bool IsExcludedDate(DateTime pDate)
        {
            bool isExclude = false;

            if (m_oSchedulerConfig.UseFENMEROSchema)
            {
                DataTable dt = null;
                SqlConnection oConn = null;
                SqlCommand oCmd = null;
                SqlDataAdapter da = null;
            
                try
                {
                    oConn = GetFENMEROConn();
                    dt = new DataTable();

                    oCmd = new SqlCommand("IsExcludedDate", oConn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    // Only the date part is sent, so any time on that day gives the same answer.
                    CreateParams(ref oCmd
                                    , "@Date", SqlDbType.DateTime, pDate.Date
                                    );

                    SetCommandTimeout(ref oCmd);

                    da = new SqlDataAdapter(oCmd);
                    da.Fill(dt);

                    // Only the row count is read, not the row contents, so one matching row or
                    // several give the same true.
                    if (dt.Rows.Count > 0)
                    {
                        isExclude = true;
                    }
                }
                catch (System.Exception myEx)
                {
                    ErrorHandler MyErrorHandler = new ErrorHandler(myEx);
                    MyErrorHandler.ShowDialog();
                    MyErrorHandler.Dispose();
                }

                finally
                {
                    if (oConn != null)
                    {
                        oConn.Close();
                        oConn.Dispose();
                    }
                }
                // Returning here keeps the FENMERO path from falling through to the query below.
                return isExclude;
            }

            string sSql;
            DataTable dt2;
            SqlConnection oConn2;
            SqlCommand oCmd2;
            SqlDataAdapter da2;

            // Both sides are reduced to mm/dd/yyyy text, so only the date part matters on each
            // side. InvariantCulture is needed because "/" in a custom .NET format is replaced by
            // the current culture's date separator, and a dotted date would never equal SQL
            // Server's style 101 text.
            sSql = "select * from ExcludedDates where Convert(varchar, ExcludedDay, 101) = '" + pDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "'";

            oConn2 = new SqlConnection(m_sBraberenConnString);
            oConn2.Open();
            oCmd2 = new SqlCommand(sSql, oConn2);
            da2 = new SqlDataAdapter(oCmd2);
            dt2 = new DataTable();
            da2.Fill(dt2);

            if (dt2.Rows.Count > 0)
            {
                isExclude = true;
            }

            // The connection is closed only on this normal path, since nothing here catches an
            // exception from Open or Fill.
            oConn2.Close();

            return isExclude;
        }
       
        /// <summary>
        /// Runs the GetQuoteNumberByLineItemID stored procedure and returns the first column of its
        /// first row as text. It returns an empty string when no row comes back, and also after an
        /// error has been shown through ErrorHandler.
        /// </summary>
        private string GetQuoteNumberByLineItemIDV2(Guid LineItemID)
        {
            string myQuoteNumber = string.Empty;
            DataTable dt = null;
            SqlConnection oConn = null;
            SqlCommand oCmd = null;
            SqlDataAdapter da = null;

            try
            {
                oConn = GetFENMEROConn();
                dt = new DataTable();

                oCmd = new SqlCommand("GetQuoteNumberByLineItemID", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                CreateParams(ref oCmd
                                , "@LineItemID", SqlDbType.UniqueIdentifier, (LineItemID)
                                );

                SetCommandTimeout(ref oCmd);

                da = new SqlDataAdapter(oCmd);
                da.Fill(dt);

                if (dt.Rows.Count > 0)
                {
                    // ItemArray[0] is the first column whatever its name; a DBNull value there
                    // becomes an empty string through ToString.
                    myQuoteNumber = dt.Rows[0].ItemArray[0].ToString();
                }
            }
            catch (System.Exception myEx)
            {
                ErrorHandler MyErrorHandler = new ErrorHandler(myEx);
                MyErrorHandler.ShowDialog();
                MyErrorHandler.Dispose();
            }

            finally
            {
                if (oConn != null)
                {
                    oConn.Close();
                    oConn.Dispose();
                }
            }
            return myQuoteNumber;
        }
        /// <summary>
        /// Both branches parse LineItemID as a Guid first, so a null or badly formed string throws
        /// here, before either lookup runs its own error handling. The FENMERO schema uses the V2
        /// stored-procedure lookup; otherwise the Guid overload of this method is called.
        /// </summary>
        private string GetQuoteNumberByLineItemID(string LineItemID)
        {
            if(m_oSchedulerConfig.UseFENMEROSchema)
                return GetQuoteNumberByLineItemIDV2(new Guid(LineItemID));
            else
                return GetQuoteNumberByLineItemID(new Guid(LineItemID));
        }
        #endregion
    }
}
