using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's inventory journal calls.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>
        /// One page of an item's journal at a location (0: every location). The server's page is added to
        /// the Cache (table InventoryTransaction) only when the page asked for is past the pages loaded,
        /// and PageNumLoaded moves on; the page is then read from the cache. HasPrevious is set past the
        /// first page; HasNext when a loaded page follows or the cache ends on a full page. The filter
        /// holds FilterType (1 and 2: the last one or two months, 3: StartDate to EndDate; the other ranges'
        /// DateTime.MinValue, which SQL Server can't take, is sent as NULL); document types -1 alone take every type.
        /// </summary>
        public virtual List<ITransaction> GetAllJournalEntries(int ItemID, int BranchID, List<int> DocTypes, Hashtable Filter, int PageSize,
            ref int PageNumLoaded, int CurrentPage, DataSet Cache, ref bool HasPrevious, ref bool HasNext, string DocumentNumber,
            string Reason, string SubLocation, string UserName, string LotNumber, int LocationFilter)
        {
            if (CurrentPage > PageNumLoaded)
            {
                bool allTypes = DocTypes.Count == 1 && DocTypes[0] == -1;
                DataTable page = Query("GetAllJournalEntries", "@PageNo", CurrentPage, "@PageSize", PageSize, "@ItemID", ItemID, "@BranchID", BranchID,
                    "@FilterType", Filter == null ? null : Filter["FilterType"], "@StartDate", Filter == null ? null : NullDate(Filter["StartDate"] as DateTime? ?? DateTime.MinValue),
                    "@EndDate", Filter == null ? null : NullDate(Filter["EndDate"] as DateTime? ?? DateTime.MinValue), "@DocTypes", allTypes ? string.Empty : string.Join(",", DocTypes),
                    "@DocumentNumber", DocumentNumber, "@Reason", Reason, "@SubLocation", SubLocation, "@UserName", UserName,
                    "@LotNumber", LotNumber, "@LocationFilter", LocationFilter);
                page.TableName = "InventoryTransaction";
                if (Cache.Tables.Contains(page.TableName))
                    Cache.Tables[page.TableName].Merge(page);
                else
                    Cache.Tables.Add(page);
                PageNumLoaded = CurrentPage;
            }

            List<ITransaction> transactions = new List<ITransaction>();
            DataTable rows = Cache.Tables["InventoryTransaction"];
            int count = rows.Rows.Count;
            if (count == 0)
                return transactions;
            HasNext = CurrentPage < PageNumLoaded || (count / PageSize == CurrentPage && count % PageSize == 0);
            HasPrevious = CurrentPage > 1;
            int end = CurrentPage == PageNumLoaded ? count : CurrentPage * PageSize;
            for (int i = (CurrentPage - 1) * PageSize; i < end; i++)
                transactions.Add(FillObject<InventoryTransaction>(rows.Rows[i]));
            return transactions;
        }

        public virtual string GetBranchName(int BranchID)
        {
            return Convert.ToString(Scalar("GetBranchName", "@BranchID", BranchID));
        }
    }
}
