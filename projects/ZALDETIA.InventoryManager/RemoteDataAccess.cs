/*
 * Reads an item's inventory journal for a branch and exposes it one page at a time, along with two
 * item-master lookups. The paged reader calls a stored procedure only when the requested page is
 * past the last one loaded. It appends the result rows to a caller-owned DataSet and slices the
 * requested page out of that cached table. Each row is turned into an InventoryTransaction by a
 * FillItemTransaction overload chosen by the identifier type. For purchase-order rows, that
 * overload runs a second query to decide whether the order is delayed. Most methods take
 * lock(this), so calls that lock on the same instance run one at a time.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Runtime.Remoting;
using System.Data.OleDb;

namespace ZALDETIA.InventoryManager
{
	public partial class RemoteDataAccess
	{
         /// <summary>
         /// Returns the transactions of page m_iCurPage, sets the two navigation flags, and
         /// advances m_iPageNumLoaded when it fetches. It assumes the "InventoryTransaction" table
         /// in m_oDataSet holds pages 1..m_iPageNumLoaded in order, PAGE_SIZE rows each except
         /// possibly the last. Any exception inside is rethrown as a plain Exception carrying only
         /// the prefixed message, so the original type and stack trace are lost to the caller.
         /// </summary>
         private ArrayList GetAllJournalEntries( Guid ItemID, Guid branchID, ArrayList docType, Hashtable addFilterInfo, int PAGE_SIZE,ref int m_iPageNumLoaded, int m_iCurPage, DataSet m_oDataSet, ref bool isPrevButtonActive, ref bool isNextButtonActive)
		{
            // Monitor locks are reentrant, so nested calls on the same thread that also lock this
            // instance do not deadlock.
            lock (this)
            {
                int iNumRecords = 0;
                ArrayList alltrans = new ArrayList();

                // The time part is dropped, so sDate is midnight of the current day;
                // FillItemTransaction compares PO expected dates against it.
                DateTime sDate = GetDateAndTime();
                sDate = new DateTime(sDate.Year, sDate.Month, sDate.Day);
                
                try
                {
                    // Fetches only when moving forward past the cached pages; going back to an
                    // already loaded page reuses the rows in m_oDataSet with no database call.
                    if (m_iCurPage > m_iPageNumLoaded)
                    {
                        OpenConnection();

                        // Construct filter string.
                        string startDate;
                        string endDate;
                        string dateFilter = string.Empty;

                        // FilterType "1" and "2" keep rows changed within the last 30 or 60 days,
                        // and "3" uses an explicit range. Any other value, or no hashtable, leaves
                        // the filter empty.
                        if (addFilterInfo != null && addFilterInfo["FilterType"] != null)
                        {
                            switch (addFilterInfo["FilterType"].ToString())
                            {
                                case "1":
                                    dateFilter = " And DateDiff(day, ChangedDate, getdate()) <= 30 ";
                                    break;
                                case "2":
                                    dateFilter = " And DateDiff(day, ChangedDate, getdate()) <= 60 ";
                                    break;
                                case "3":
                                    // A missing StartDate or EndDate defaults to today's date, so
                                    // with neither supplied the range covers only today.
                                    if ( addFilterInfo["StartDate"] == null)
                                        startDate = DateTime.Now.Date.ToString("MM/dd/yyyy");
                                    else
                                        startDate = Convert.ToDateTime(addFilterInfo["StartDate"]).ToString("MM/dd/yyyy");
                  
                                    if (addFilterInfo["EndDate"] == null)
                                        endDate = DateTime.Now.Date.ToString("MM/dd/yyyy");
                                    else
                                        endDate = Convert.ToDateTime(addFilterInfo["EndDate"]).ToString("MM/dd/yyyy");

                                    // In T-SQL, CONVERT style 101 turns ChangedDate into
                                    // mm/dd/yyyy text, and converting that back to datetime drops
                                    // the time. This lets BETWEEN include the whole end day rather
                                    // than stopping at its midnight.
                                    dateFilter = " And Convert(datetime,Convert(varchar(10),ChangedDate,101)) between ''"
                                                + startDate + "'' and ''"
                                                + endDate + "'' ";

                                    break;
                            }
                        } 

                        // Construct the document type list.
                        bool usingDocType = false;
                        string docTypes = string.Empty;

                        // A list holding only "-1" means no document-type filter; the public
                        // two-argument overload below builds exactly this list, using the int -1,
                        // whose text form matches.
                        if (docType.Count == 1 && docType[0].ToString() == "-1")
                        {
                            usingDocType = false;
                        }
                        else
                        {
                            // Builds a comma-separated list, e.g. entries 1, 4 and 7 give "1, 4,
                            // 7" once the trailing ", " is cut. An empty list yields an empty
                            // string with usingDocType still true, and a null list throws.
                            for (int iType = 0; iType < docType.Count; iType++)
                                docTypes = docTypes + docType[iType].ToString() + ", ";

                            if (docTypes.Length > 0)
                                docTypes = docTypes.Substring(0, docTypes.Length - 2);

                            usingDocType = true;
                        }

                        // Create Stored Procedure command.
                        SqlConnection journalConn = new SqlConnection(m_sConnectionString);
                        // The command uses its own new connection built from m_sConnectionString.
                        // SqlDataAdapter.Fill opens a closed connection itself and closes it again
                        // when done.
                        SqlCommand cmd = new SqlCommand("dbo.GetInventoryLocationJournal", journalConn);
                        SqlDataAdapter oDA = null;

                        // Set the parameters for the stored procedure.
                        CreateParams(ref cmd, "@PageNo", SqlDbType.VarChar,m_iCurPage);
                        CreateParams(ref cmd, "@ItemID", SqlDbType.VarChar, ItemID.ToString());
                        CreateParams(ref cmd, "@BranchID", SqlDbType.VarChar, branchID.ToString());
                        CreateParams(ref cmd, "@DateFilter", SqlDbType.VarChar, dateFilter);
                        CreateParams(ref cmd, "@UsingDocType", SqlDbType.Bit, usingDocType);
                        CreateParams(ref cmd, "@Type", SqlDbType.VarChar, docTypes);
                        CreateParams(ref cmd, "@DBCP", SqlDbType.VarChar, m_sBraberenDatabase);
                        CreateParams(ref cmd, "@DBMP", SqlDbType.VarChar, m_sSchedulerDatabase);
                        CreateParams(ref cmd, "@DBInv", SqlDbType.VarChar, m_sInventoryDatabase);
                        // The three database-name parameters pass the names configured on this
                        // instance into the procedure, alongside the page number, item, branch and
                        // filters.
                        cmd.CommandType = CommandType.StoredProcedure;
                       
                        oDA = new SqlDataAdapter(cmd);
                        // Fill adds rows to the existing "InventoryTransaction" table rather than
                        // replacing it, which is what lets earlier pages stay cached in front of
                        // the new rows.
                        oDA.Fill(m_oDataSet, "InventoryTransaction");


                        // m_iPageNumLoaded only ever moves upward, so the cached table and the
                        // page counter stay in step.
                        if (m_iPageNumLoaded < m_iCurPage)
                            m_iPageNumLoaded = m_iCurPage;
                    }

                    // If nothing has ever been fetched into m_oDataSet, the table is missing and
                    // this throws, which is rewrapped below.
                    iNumRecords = m_oDataSet.Tables["InventoryTransaction"].Rows.Count;
                    int iStart = 0;
                    int iEnd = 0;
                    if (iNumRecords > 0)
                    {
                        // Next is enabled when later pages are already cached, or when the rows
                        // fill exactly m_iCurPage full pages, because more may then exist. Example
                        // with PAGE_SIZE 50 on page 2: 100 rows gives 100/50 = 2 with remainder 0,
                        // so Next is on; 80 rows turns it off. PAGE_SIZE must be non-zero whenever
                        // this part is evaluated.
                        if (m_iCurPage < m_iPageNumLoaded || (iNumRecords / PAGE_SIZE == m_iCurPage && iNumRecords % PAGE_SIZE == 0))
                            isNextButtonActive = true;
                        else
                            isNextButtonActive = false;

                        if (m_iCurPage > 1)
                            isPrevButtonActive = true;
                        else
                            isPrevButtonActive = false;

                        // Example: PAGE_SIZE 50 on page 3 gives iStart 100. iEnd is the row count
                        // on the last loaded page, or 150 for an earlier page.
                        iStart = (m_iCurPage - 1) * PAGE_SIZE;
                        // After the fetch block m_iPageNumLoaded is at least m_iCurPage, so the
                        // throwing branch is reached only if that invariant is broken.
                        if (m_iCurPage == m_iPageNumLoaded)
                            iEnd = iNumRecords;
                        else if (m_iCurPage < m_iPageNumLoaded)
                            iEnd = m_iCurPage * PAGE_SIZE;
                        else
                            throw new Exception("Current page is larger than the loaded page");

                        // ItemID is a Guid here, so each row goes through the Guid overload of
                        // FillItemTransaction.
                        for (int i = iStart; i < iEnd; i++)
                        {
                            DataRow inventoryRow = m_oDataSet.Tables["InventoryTransaction"].Rows[i];
                            alltrans.Add(FillItemTransaction(inventoryRow, ItemID, sDate));
                        }
                    }
                }
                catch (Exception exe)
                {
                    
                    // Only the message text survives this rethrow, with the method name prefixed.
                    throw new Exception("GetAllJournalEntries Error: " + exe.Message.ToString());
                }
                return alltrans;
            }
        }


        /// <summary>
        /// Chooses the overload by schema: with UseFENMEROSchema the item ID must parse as an int
        /// (Convert.ToInt32 throws FormatException otherwise), and without it the text must be a
        /// valid Guid string.
        /// </summary>
        private ITransaction FillItemTransaction(DataRow drInventoryJournal, string ItemID, DateTime sDate)
        {
            // Recursive-looking calls are resolved by argument type, so each branch reaches a
            // different overload, never this one.
            if (m_oSchedulerConfig.UseFENMEROSchema)
                return FillItemTransaction(drInventoryJournal, Convert.ToInt32(ItemID), sDate);

            return FillItemTransaction(drInventoryJournal, new Guid(ItemID), sDate);
        }


        private ITransaction FillItemTransaction(DataRow drInventoryJournal, int ItemID, DateTime sDate)
         {
             ITransaction itemTrans = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);

             ///Get Props Needed
             itemTrans.TransactionID = System.Convert.ToString(drInventoryJournal["TransactionID"]);
             itemTrans.ItemID = System.Convert.ToString(drInventoryJournal["ItemID"]);
             // Convert.ToInt32 accepts any numeric column type before the cast to the
             // TransactionSources enum.
             itemTrans.TransactionSource = (TransactionSources)System.Convert.ToInt32(drInventoryJournal["TransactionSource"]);
             itemTrans.PrevOnHandQuantity = System.Convert.ToDouble(drInventoryJournal["PrevOnHandQuantity"]);
             //Ep#238
             if (drInventoryJournal["PrevOrderedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.PrevOrderedQuantity = System.Convert.ToDouble(drInventoryJournal["PrevOrderedQuantity"]);
             }
             //Ep#238
             else
             {
                 // A NULL ordered quantity is stored as 0 rather than left unset.
                 itemTrans.PrevOrderedQuantity = 0;
             }

             itemTrans.PrevAllocatedQuantity = System.Convert.ToDouble(drInventoryJournal["PrevAllocatedQuantity"]);
             itemTrans.OnHandQuantity = System.Convert.ToDouble(drInventoryJournal["OnHandQuantity"]);
             //Ep#238
             if (drInventoryJournal["OrderedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.OrderedQuantity = System.Convert.ToDouble(drInventoryJournal["OrderedQuantity"]);
             }
             //Ep#238
             else
             {
                 itemTrans.OrderedQuantity = 0;
             }
             itemTrans.AllocatedQuantity = System.Convert.ToDouble(drInventoryJournal["AllocatedQuantity"]);
             itemTrans.ChangedDataXML = System.Convert.ToString(drInventoryJournal["ChangedDataXML"]);
             // A direct unboxing cast, so the column must hold a non-null datetime.
             itemTrans.ChangedDate = (DateTime)drInventoryJournal["ChangedDate"];

             if (drInventoryJournal["UserID"] != System.DBNull.Value)
             {
                 itemTrans.UserID = System.Convert.ToString(drInventoryJournal["UserID"]);
             }
             else
             {
                 // A missing user is represented by the string form of Guid.Empty rather than
                 // null.
                 itemTrans.UserID = Guid.Empty.ToString();
             }

             // BranchID, Branch and BinLocation have no else branch; on NULL they keep whatever
             // the new InventoryTransaction holds.
             if (drInventoryJournal["BranchID"] != System.DBNull.Value)
             {
                 itemTrans.BranchID = System.Convert.ToString(drInventoryJournal["BranchID"]);
             }
             if (drInventoryJournal["Branch"] != System.DBNull.Value)
             {
                 itemTrans.Branch = System.Convert.ToString(drInventoryJournal["Branch"]);
             }

             if (drInventoryJournal["BinLocation"] != System.DBNull.Value)
             {
                 itemTrans.BinLocation = System.Convert.ToString(drInventoryJournal["BinLocation"]);
             }
             // These four quantity columns default to 0 on NULL, matching the ordered quantities
             // above.
             if (drInventoryJournal["ReceivedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.ReceivedQuantity = System.Convert.ToDouble(drInventoryJournal["ReceivedQuantity"]);
             }
             else
             {
                 itemTrans.ReceivedQuantity = 0;
             }
             if (drInventoryJournal["WIPQuantity"] != System.DBNull.Value)
             {
                 itemTrans.WIPQuantity = System.Convert.ToDouble(drInventoryJournal["WIPQuantity"]);
             }
             else
             {
                 itemTrans.WIPQuantity = 0;
             }
             if (drInventoryJournal["CommittedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.CommittedQuantity = System.Convert.ToDouble(drInventoryJournal["CommittedQuantity"]);
             }
             else
             {
                 itemTrans.CommittedQuantity = 0;
             }
             if (drInventoryJournal["AvailableQuantity"] != System.DBNull.Value)
             {
                 itemTrans.AvailableQuantity = System.Convert.ToDouble(drInventoryJournal["AvailableQuantity"]);
             }
             else
             {
                 itemTrans.AvailableQuantity = 0;
             }

             if (drInventoryJournal["Reason"] != System.DBNull.Value)
             {
                 itemTrans.Reason = drInventoryJournal["Reason"].ToString();
             }
             else
             {
                 itemTrans.Reason = string.Empty;
             }

             // Scrap quantities, the reorder flag and UserName are only assigned when present;
             // there is no fallback value.
             if (drInventoryJournal["PrevScrapQuantity"] != System.DBNull.Value)
             {
                 itemTrans.PrevScrapQuantity = Convert.ToDouble(drInventoryJournal["PrevScrapQuantity"]);
             }
             if (drInventoryJournal["ScrapQuantity"] != System.DBNull.Value)
             {
                 itemTrans.ScrapQuantity = Convert.ToDouble(drInventoryJournal["ScrapQuantity"]);
             }
             if (drInventoryJournal["BelowOrEqualReorderPoint"] != System.DBNull.Value)
             {
                 itemTrans.BelowOrEqualReorderPoint = Convert.ToBoolean(drInventoryJournal["BelowOrEqualReorderPoint"]);
             }

             if (drInventoryJournal["UserName"] != System.DBNull.Value)
             {
                 itemTrans.UserName = Convert.ToString(drInventoryJournal["UserName"]);
             }

             if (drInventoryJournal["DocumentType"] != System.DBNull.Value)
             {
                 itemTrans.DocumentType = (InventoryTransactionDocType)(int)Convert.ToDouble(drInventoryJournal["DocumentType"]);


                 if (itemTrans.DocumentType != InventoryTransactionDocType.NONE)
                 {
                     switch (itemTrans.DocumentType)
                     {
                         // Only purchase-order rows get extra work; every other document type
                         // falls out of the switch with no effect.
                         case InventoryTransactionDocType.PurchaseOrder:
                             SqlConnection sConn = null;
                             SqlCommand oCommand = null;
                             SqlDataReader oDataReader = null;

                             try
                             {
                                 // Set the DB connection and Command.
                                 sConn = GetFENMEROConn();
                                 // GetFENMEROConn's connection is used straight away by
                                 // ExecuteReader, which requires an open connection, and it is
                                 // closed and disposed in the finally block.
                                 oCommand = new SqlCommand("GetPurchaseOrderAndPartStatus", sConn);
                                 oCommand.CommandType = CommandType.StoredProcedure;
                                 
                                 // Set the Parameters.
                                 CreateParams(ref oCommand, "@PurchaseOrderID",
                                     SqlDbType.Int, Convert.ToInt32(itemTrans.DocumentID));
                                 // The int item ID is passed directly as the @ItemMasterID value.
                                 CreateParams(ref oCommand, "@ItemMasterID",
                                    SqlDbType.Int, ItemID);
                                
                                 // Set the proper timeout setting for the command.
                                 this.SetCommandTimeout(ref oCommand);
                                 
                                 // Execute.
                                 oDataReader = oCommand.ExecuteReader();

                                 // Each qualifying row overwrites DelayedPO, so the last row with
                                 // all three columns non-null decides. Rows with any NULL are
                                 // skipped, and with no such rows DelayedPO keeps its prior value.
                                 while (oDataReader.Read())
                                 {
                                     if ((oDataReader["POStatus"] != System.DBNull.Value) &&
                                         (oDataReader["PPStatus"] != System.DBNull.Value) &&
                                         (oDataReader["ExpectedDate"] != System.DBNull.Value))
                                     {
                                         // Delayed means neither the PO status nor the part status
                                         // is Closed or Canceled, and the expected date is before
                                         // today. Example: both open with an expected date of
                                         // yesterday gives true; the same date with the part
                                         // Closed gives false.
                                         if ((System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                             (System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                             (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                             (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                             (System.Convert.ToDateTime(oDataReader["ExpectedDate"]) < sDate))
                                         {
                                             itemTrans.DelayedPO = true;
                                         }
                                         else
                                         {
                                             itemTrans.DelayedPO = false;
                                         }
                                     }
                                 }

                                 // Setting the reader to null after closing it stops the finally
                                 // block from closing it a second time when the fallback query is
                                 // not run.
                                 oDataReader.Close();
                                 oDataReader = null;

                                 // The fallback looks the order up by the row's part Code instead
                                 // of the item ID and applies the same delay rule.
                                 if (itemTrans.DocumentNumber == string.Empty)
                                 {
                                     // Set the Command.                                     
                                     oCommand = new SqlCommand("GetPurchaseOrderAndPartStatusByPartCode", sConn);
                                     oCommand.CommandType = CommandType.StoredProcedure;

                                     // Set the Parameters.
                                     CreateParams(ref oCommand, "@PurchaseOrderID",
                                         SqlDbType.Int, Convert.ToInt32(itemTrans.DocumentID));
                                     // The row must contain a "Code" column for this lookup.
                                     CreateParams(ref oCommand, "@PartCode",
                                         SqlDbType.VarChar, Convert.ToString(drInventoryJournal["Code"]));

                                     // Set the proper timeout setting for the command.
                                     this.SetCommandTimeout(ref oCommand);

                                     // Execute.
                                     oDataReader = oCommand.ExecuteReader();

                                     while (oDataReader.Read())
                                     {
                                         if ((oDataReader["POStatus"] != System.DBNull.Value) &&
                                                (oDataReader["PPStatus"] != System.DBNull.Value) &&
                                                (oDataReader["ExpectedDate"] != System.DBNull.Value))
                                         {
                                             if ((System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                                 (System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                                 (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                                 (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                                 (System.Convert.ToDateTime(oDataReader["ExpectedDate"]) < Convert.ToDateTime(sDate)))
                                             {
                                                 itemTrans.DelayedPO = true;
                                             }
                                             else
                                             {
                                                 itemTrans.DelayedPO = false;
                                             }
                                         }
                                        
                                     }
                                 }
                             }
                             catch (Exception oEx)
                             {
                                 // Errors are shown in a modal dialog and swallowed, so the
                                 // transaction is still returned with DelayedPO possibly unset.
                                 ZALDETIA.Errorhandler.ErrorHandler oErrH = new ZALDETIA.Errorhandler.ErrorHandler(oEx);
                                 oErrH.ShowDialog();
                                 oErrH.Dispose();
                             }
                             finally
                             {
                                 // Close and dispose everything.
                                 if (oDataReader != null)
                                 {
                                     // This reader is the fallback one when it ran; the first
                                     // reader was already closed and nulled.
                                     oDataReader.Close();
                                     oDataReader.Dispose();
                                 }

                                 if (sConn != null)
                                 {
                                     sConn.Close();
                                     sConn.Dispose();
                                 }
                             }
                             break;                                                    
                     }
                 }
             }

             // These properties are set through the concrete InventoryTransaction created at the
             // top, so the casts cannot fail. Each is assigned only when its column is non-null.
             if (drInventoryJournal["DocumentWorkOrderID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocWOID = System.Convert.ToInt32(drInventoryJournal["DocumentWorkOrderID"]);
             }
             if (drInventoryJournal["DocumentPurchaseOrderID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocPOID = System.Convert.ToInt32(drInventoryJournal["DocumentPurchaseOrderID"]);
             }
             if (drInventoryJournal["DocumentTransferID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocTransferID = System.Convert.ToInt32(drInventoryJournal["DocumentTransferID"]);
             }
             if (drInventoryJournal["DocumentContainerID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocContainerID = System.Convert.ToInt32(drInventoryJournal["DocumentContainerID"]);
             }
             // Unboxed directly, so this column must hold a uniqueidentifier.
             if (drInventoryJournal["DocumentLineItemID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocLIID = (Guid)drInventoryJournal["DocumentLineItemID"];
             }
             if (drInventoryJournal["DocumentItemMasterID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocItemMasterID = System.Convert.ToInt32(drInventoryJournal["DocumentItemMasterID"]);
             }
             if (drInventoryJournal["DocumentAssemblyID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocAssemblyID = System.Convert.ToInt32(drInventoryJournal["DocumentAssemblyID"]);
             }
             if (drInventoryJournal["DocumentAssemblyInstanceID"] != System.DBNull.Value)
             {
                 ((InventoryTransaction)itemTrans).DocAssemblyInstanceID = System.Convert.ToInt32(drInventoryJournal["DocumentAssemblyInstanceID"]);
             }
             // DocumentNumber becomes an empty string on NULL, never null.
             if (drInventoryJournal["DocumentNumber"] != System.DBNull.Value)
             {
                 itemTrans.DocumentNumber = System.Convert.ToString(drInventoryJournal["DocumentNumber"]);
             }
             else
             {
                 itemTrans.DocumentNumber = string.Empty;
             }

            return itemTrans;
        }


        /// <summary>
        /// Same mapping as the int overload, for the Guid-keyed schema, with three differences.
        /// TransactionSource is unboxed directly, the purchase-order check runs inline SQL on the
        /// Scheduler connection string, and DocumentID is copied from the row. This variant has no
        /// try/finally around the queries, so database errors propagate to the caller.
        /// </summary>
        private ITransaction FillItemTransaction(DataRow drInventoryJournal, Guid ItemID, DateTime sDate)
         {
             ITransaction itemTrans = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);

             ///Get Props Needed
             itemTrans.TransactionID = System.Convert.ToString(drInventoryJournal["TransactionID"]);
             itemTrans.ItemID = System.Convert.ToString(drInventoryJournal["ItemID"]);
             // The (int) unboxing only succeeds when the column's runtime type is exactly Int32; a
             // smallint or tinyint column would throw InvalidCastException.
             itemTrans.TransactionSource = (TransactionSources)(int)drInventoryJournal["TransactionSource"];
             itemTrans.PrevOnHandQuantity = System.Convert.ToDouble(drInventoryJournal["PrevOnHandQuantity"]);
             //Ep#238
             if (drInventoryJournal["PrevOrderedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.PrevOrderedQuantity = System.Convert.ToDouble(drInventoryJournal["PrevOrderedQuantity"]);
             }
             //Ep#238
             else
             {
                 itemTrans.PrevOrderedQuantity = 0;
             }

             itemTrans.PrevAllocatedQuantity = System.Convert.ToDouble(drInventoryJournal["PrevAllocatedQuantity"]);
             itemTrans.OnHandQuantity = System.Convert.ToDouble(drInventoryJournal["OnHandQuantity"]);
             //Ep#238
             if (drInventoryJournal["OrderedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.OrderedQuantity = System.Convert.ToDouble(drInventoryJournal["OrderedQuantity"]);
             }
             //Ep#238
             else
             {
                 itemTrans.OrderedQuantity = 0;
             }
             itemTrans.AllocatedQuantity = System.Convert.ToDouble(drInventoryJournal["AllocatedQuantity"]);
             itemTrans.ChangedDataXML = System.Convert.ToString(drInventoryJournal["ChangedDataXML"]);
             itemTrans.ChangedDate = (DateTime)drInventoryJournal["ChangedDate"];

             if (drInventoryJournal["UserID"] != System.DBNull.Value)
             {
                 itemTrans.UserID = System.Convert.ToString(drInventoryJournal["UserID"]);
             }
             else
             {
                 // A missing user is again stored as the string form of Guid.Empty.
                 itemTrans.UserID = Guid.Empty.ToString();
             }

             if (drInventoryJournal["BranchID"] != System.DBNull.Value)
             {
                 itemTrans.BranchID = System.Convert.ToString(drInventoryJournal["BranchID"]);
             }
             if (drInventoryJournal["Branch"] != System.DBNull.Value)
             {
                 itemTrans.Branch = System.Convert.ToString(drInventoryJournal["Branch"]);
             }

             if (drInventoryJournal["BinLocation"] != System.DBNull.Value)
             {
                 itemTrans.BinLocation = System.Convert.ToString(drInventoryJournal["BinLocation"]);
             }
             if (drInventoryJournal["ReceivedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.ReceivedQuantity = System.Convert.ToDouble(drInventoryJournal["ReceivedQuantity"]);
             }
             else
             {
                 itemTrans.ReceivedQuantity = 0;
             }
             if (drInventoryJournal["WIPQuantity"] != System.DBNull.Value)
             {
                 itemTrans.WIPQuantity = System.Convert.ToDouble(drInventoryJournal["WIPQuantity"]);
             }
             else
             {
                 itemTrans.WIPQuantity = 0;
             }
             if (drInventoryJournal["CommittedQuantity"] != System.DBNull.Value)
             {
                 itemTrans.CommittedQuantity = System.Convert.ToDouble(drInventoryJournal["CommittedQuantity"]);
             }
             else
             {
                 itemTrans.CommittedQuantity = 0;
             }
             if (drInventoryJournal["AvailableQuantity"] != System.DBNull.Value)
             {
                 itemTrans.AvailableQuantity = System.Convert.ToDouble(drInventoryJournal["AvailableQuantity"]);
             }
             else
             {
                 itemTrans.AvailableQuantity = 0;
             }

             if (drInventoryJournal["Reason"] != System.DBNull.Value)
             {
                 itemTrans.Reason = drInventoryJournal["Reason"].ToString();
             }
             else
             {
                 itemTrans.Reason = string.Empty;
             }

             if (drInventoryJournal["PrevScrapQuantity"] != System.DBNull.Value)
             {
                 itemTrans.PrevScrapQuantity = Convert.ToDouble(drInventoryJournal["PrevScrapQuantity"]);
             }
             if (drInventoryJournal["ScrapQuantity"] != System.DBNull.Value)
             {
                 itemTrans.ScrapQuantity = Convert.ToDouble(drInventoryJournal["ScrapQuantity"]);
             }
             if (drInventoryJournal["BelowOrEqualReorderPoint"] != System.DBNull.Value)
             {
                 itemTrans.BelowOrEqualReorderPoint = Convert.ToBoolean(drInventoryJournal["BelowOrEqualReorderPoint"]);
             }

             if (drInventoryJournal["UserName"] != System.DBNull.Value)
             {
                 itemTrans.UserName = Convert.ToString(drInventoryJournal["UserName"]);
             }

             if (drInventoryJournal["DocumentType"] != System.DBNull.Value)
             {
                 // Double-then-int conversion as in the int overload, so non-integer numeric
                 // column types still map to the enum.
                 itemTrans.DocumentType = (InventoryTransactionDocType)(int)Convert.ToDouble(drInventoryJournal["DocumentType"]);


                 if (itemTrans.DocumentType != InventoryTransactionDocType.NONE)
                 {
                     switch (itemTrans.DocumentType)
                     {
                         case InventoryTransactionDocType.PurchaseOrder:
                             // The query truncates ExpectedDate to a date with style 101, so
                             // comparing it with sDate (today at midnight) flags only orders due
                             // before today.
                             string sSelect;
                             SqlConnection sConn;
                             SqlCommand oCommand;
                             SqlDataReader oDataReader;

                             // The connection is to stand-alone Scheduler.
                             // Create a Select Statement.
                             sSelect = "SELECT PO.Status AS POStatus, PP.Status AS PPStatus, " +
                                "Convert(DateTime, Convert(varchar, PO.ExpectedDate, 101)) " +
                                "AS ExpectedDate FROM dbo.PurchaseOrder PO WITH(NOLOCK) INNER JOIN " +
                                "dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ON " +
                                "PPG.PurchaseOrderID = PO.PurchaseOrderID INNER JOIN " +
                                "dbo.PurchasedParts PP WITH(NOLOCK) ON " +
                                "PP.PurchasedPartsGroupsID = PPG.PurchasedPartsGroupsID " +
                                "WHERE PO.PurchaseOrderID = @PurchaseOrderID AND PPG.ItemMasterID = @ItemMasterID";

                             // Set the SQL Connection.
                             sConn = new SqlConnection(this.m_sSchedulerConnString);
                             // The connection is opened by hand here because ExecuteReader needs
                             // an open connection, unlike the adapter Fill used in the paging
                             // method.
                             sConn.Open();

                             // Set up the data set for the command object.
                             oCommand = new SqlCommand(sSelect, sConn);
                             // Both IDs travel as VarChar text; the Guid item ID is sent in its
                             // string form.
                             CreateParams(ref oCommand, "@PurchaseOrderID",
                                 SqlDbType.VarChar, itemTrans.DocumentID.ToString());
                             CreateParams(ref oCommand, "@ItemMasterID",
                                 SqlDbType.VarChar, ItemID.ToString());
                             // Set the proper timeout setting for the command.
                             oCommand.CommandTimeout = CommandTimeOut;

                             // Open the data reader.
                             oDataReader = oCommand.ExecuteReader();

                             // As in the int overload, the last row with non-null status and date
                             // columns decides DelayedPO, and rows with any NULL are ignored.
                             while (oDataReader.Read())
                             {
                                 if ((oDataReader["POStatus"] != System.DBNull.Value) &&
                                    (oDataReader["PPStatus"] != System.DBNull.Value) &&
                                    (oDataReader["ExpectedDate"] != System.DBNull.Value))
                                 {
                                     // Delayed only when neither the PO nor the part is Closed or
                                     // Canceled and the expected date is earlier than today.
                                     if ((System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                         (System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                         (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                         (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                         (System.Convert.ToDateTime(oDataReader["ExpectedDate"]) < sDate))
                                     {
                                         itemTrans.DelayedPO = true;
                                     }
                                     else
                                     {
                                         itemTrans.DelayedPO = false;
                                     }
                                 }
                             }

                             // Closing the reader frees the connection before any further command
                             // can run on it.
                             oDataReader.Close();
                             oDataReader = null;

                             // The fallback query joins through PartSequence and Part so it can
                             // match on the row's part Code instead of the item master ID.
                             if (itemTrans.DocumentNumber == string.Empty)
                             {
                                 // Create a Select Statement.
                                 sSelect = "SELECT PO.Status AS POStatus, PP.Status AS PPStatus," +
                                    "Convert(DateTime, CONVERT(VARCHAR, PO.ExpectedDate, 101)) " +
                                    "AS ExpectedDate" +
                                    " FROM dbo.PurchaseOrder PO WITH(NOLOCK) INNER JOIN " +
                                    "dbo.PurchasedPartsGroups PPG WITH(NOLOCK) ON " +
                                    "PPG.PurchaseOrderID = PO.PurchaseOrderID INNER JOIN " +
                                    "dbo.PurchasedParts PP WITH(NOLOCK) ON " +
                                    "PP.PurchasedPartsGroupsID = PPG.PurchasedPartsGroupsID " +
                                    "INNER JOIN dbo.PartSequence PSeq WITH(NOLOCK) ON " +
                                    "PSeq.PartSequenceID = PP.PartSequenceID INNER JOIN " +
                                    "dbo.Part P WITH(NOLOCK) ON P.PartID = PSeq.PartID " +
                                    "WHERE PO.PurchaseOrderID = @PurchaseOrderID AND P.Code = @PartCode";

                                 // Release the previous connection before opening a new one.
                                 sConn.Close();

                                 // Set the SQL Connection.
                                 sConn = new SqlConnection(this.m_sSchedulerConnString);
                                 // A fresh connection is opened for the fallback query; the
                                 // previous one was closed just above.
                                 sConn.Open();

                                 // Set up the data set for the command object.
                                 oCommand = new SqlCommand(sSelect, sConn);
                                 CreateParams(ref oCommand, "@PurchaseOrderID",
                                     SqlDbType.VarChar, itemTrans.DocumentID.ToString());
                                 // Requires a "Code" column in the journal row.
                                 CreateParams(ref oCommand, "@PartCode",
                                     SqlDbType.VarChar, Convert.ToString(drInventoryJournal["Code"]));
                                 // Set the proper timeout setting for the command.
                                 oCommand.CommandTimeout = CommandTimeOut;

                                 // Open the data reader.
                                 oDataReader = oCommand.ExecuteReader();

                                 // Converting a DateTime with Convert.ToDateTime returns the same
                                 // value, so this applies the same delay rule as the first loop.
                                 while (oDataReader.Read())
                                 {
                                     if ((oDataReader["POStatus"] != System.DBNull.Value) &&
                                        (oDataReader["PPStatus"] != System.DBNull.Value) &&
                                        (oDataReader["ExpectedDate"] != System.DBNull.Value))
                                     {
                                         if ((System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                             (System.Convert.ToInt16(oDataReader["POStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                             (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Closed) &&
                                             (System.Convert.ToInt16(oDataReader["PPStatus"]) != (Int16)Scheduler.ClassLibrary.ExpeditingPartStatus.Canceled) &&
                                             (System.Convert.ToDateTime(oDataReader["ExpectedDate"]) < Convert.ToDateTime(sDate)))
                                         {
                                             itemTrans.DelayedPO = true;
                                         }
                                         else
                                         {
                                             itemTrans.DelayedPO = false;
                                         }
                                     }
                                 }

                                 oDataReader.Close();
                             }
                             // Closes the connection in the normal path; the break then leaves the
                             // switch.
                             sConn.Close();
                             break;                                                    
                     }
                 }
             }

             // DocumentID is assigned only when present; on NULL it keeps the object's default.
             if (drInventoryJournal["DocumentID"] != System.DBNull.Value)
                 itemTrans.DocumentID = System.Convert.ToString(drInventoryJournal["DocumentID"]);
             if (drInventoryJournal["DocumentNumber"] != System.DBNull.Value)
             {
                 itemTrans.DocumentNumber = System.Convert.ToString(drInventoryJournal["DocumentNumber"]);
             }
             else
             {
                 itemTrans.DocumentNumber = string.Empty;
             }

            return itemTrans;
        }
        #region MehtodWithOldSQL_Accepts2Params

		//Overloaded one with the new stated StoreProc.
		public ArrayList GetAllJournalEntries(string ItemID, string branchID)
		{
			// Public entry point that fetches all journal entries for an item and branch with no
			// document-type restriction, delegating to the three-argument overload.
			ArrayList transType = new ArrayList();

			// A lone -1 is the sentinel the paged overload above reads as "no document-type
			// filter", since its text form is "-1".
			transType.Add(-1);			

			// Use the secondary version of this method to do the work.
			return GetAllJournalEntries(ItemID, branchID, transType);
		}
        /// <summary>
        /// Runs the caller's SQL text as-is and returns the results in a DataSet table named
        /// "ItemMaster". The connection used depends on the schema setting.
        /// </summary>
        public DataSet SearchForPart(string sSQL)
        {
            // Held for the whole query so this call is serialized with the other methods that lock
            // this instance.
            lock (this)
            {
                DataSet itemDS = new DataSet();
                SqlConnection sConn = null;
                SqlCommand oCommand = null;
                SqlDataAdapter oDataAdapter = null;

                // In the FENMERO path errors are shown in a dialog and swallowed, so the caller
                // may get an empty DataSet.
                if (this.m_oSchedulerConfig.UseFENMEROSchema)
                {
                    try
                    {
                        // Get the DB connection.
                        sConn = GetFENMEROConn();

                        // Set up the data set for the command object.
                        oCommand = new SqlCommand(sSQL, sConn);
                        // CommandType.Text means sSQL is executed as a raw statement, not a
                        // procedure name.
                        oCommand.CommandType = CommandType.Text;
                        // Set the proper timeout setting for the command.
                        this.SetCommandTimeout(ref oCommand);
                        // Get the data adapter.
                        oDataAdapter = new SqlDataAdapter(oCommand);
                        // Fill the dataset.
                        oDataAdapter.Fill(itemDS, "ItemMaster");
                    }
                    catch (Exception oEx)
                    {
                        // The dialog is modal, so this call blocks until the user closes it.
                        ZALDETIA.Errorhandler.ErrorHandler oErrH = new ZALDETIA.Errorhandler.ErrorHandler(oEx);
                        oErrH.ShowDialog();
                        oErrH.Dispose();
                    }
                    finally
                    {
                        // Close and dispose the SqlConnection.
                        if (sConn != null)
                        {
                            sConn.Close();
                            sConn.Dispose();
                        }
                    }
                }
                else
                {
                    // The non-FENMERO path uses the instance's shared m_oConn with no catch block,
                    // so exceptions from here propagate to the caller.
                    OpenConnection();

                    oCommand = new SqlCommand(sSQL, this.m_oConn);
                    oCommand.CommandTimeout = CommandTimeOut;
                    oDataAdapter = new SqlDataAdapter(oCommand);
                    oDataAdapter.Fill(itemDS, "ItemMaster");

                    CloseConnection();
                }

                // Always returns a DataSet, possibly without an "ItemMaster" table if the fill
                // failed.
                return itemDS;
            }
        }

        /// <summary>
        /// Loads every inventory item group, from a stored procedure under the FENMERO schema or
        /// from the InventoryItemGroup table otherwise. It then completes each group with
        /// FillInventoryItemGroup before returning the list.
        /// </summary>
        public ArrayList GetAllInventoryItemGroups()
        {
            lock (this)
            {
                ArrayList itemGroups = new ArrayList();

                // Both branches only read GroupID and Name; the remaining properties are filled in
                // after the list is built.
                if (this.m_oSchedulerConfig.UseFENMEROSchema)
                {
                    SqlConnection sConn = null;
                    SqlCommand oCommand = null;
                    SqlDataReader oReader = null;
                   
                    try
                    {
                        // Get the DB connection.
                        sConn = GetFENMEROConn();

                        // Connection setup, timeout and cleanup follow the same pattern as the
                        // FENMERO branch of SearchForPart.
                        oCommand = new SqlCommand("GetAllInventoryItemGroups", sConn);
                        oCommand.CommandType = CommandType.StoredProcedure;
                        // Set the proper timeout setting for the command.
                        this.SetCommandTimeout(ref oCommand);
                        
                        oReader = oCommand.ExecuteReader();

                        // One InventoryItemGroup is added per result row, in the order the
                        // procedure returns them.
                        while (oReader.Read())
                        {
                            InventoryItemGroup oItemGroup = new InventoryItemGroup();

                            oItemGroup.GroupID = Convert.ToString(oReader["GroupID"]);
                            oItemGroup.Name = Convert.ToString(oReader["Name"]);

                            itemGroups.Add(oItemGroup);
                        }                      
                    }
                    catch (Exception oEx)
                    {
                        // A failure part-way through still returns the groups read so far, after
                        // the dialog is dismissed.
                        ZALDETIA.Errorhandler.ErrorHandler oErrH = new ZALDETIA.Errorhandler.ErrorHandler(oEx);
                        oErrH.ShowDialog();
                        oErrH.Dispose();
                    }
                    finally
                    {
                        // Close and dispose everything.
                        if (oReader != null)
                        {
                            oReader.Close();
                            oReader.Dispose();
                        }

                        if (sConn != null)
                        {
                            sConn.Close();
                            sConn.Dispose();
                        }
                    }
                }
                else
                {
                    // This branch reads through the shared m_oConn and orders groups by Name in
                    // SQL.
                    OpenConnection();

                    // Set up the data set.
                    string sSQL = "SELECT * FROM InventoryItemGroup WITH (NOLOCK) ORDER BY Name";

                    // Grab the results.
                    SqlCommand cmdInv = new SqlCommand(sSQL, this.m_oConn);
                    // Set the proper timeout setting for the command.
                    cmdInv.CommandTimeout = CommandTimeOut;

                    // Open the data set.
                    SqlDataReader drInventory = cmdInv.ExecuteReader();
                    // Same two-column mapping as the FENMERO branch, so both paths yield identical
                    // group objects before enrichment.
                    while (drInventory.Read())
                    {
                        InventoryItemGroup iig = new InventoryItemGroup();
                        iig.GroupID = Convert.ToString(drInventory["GroupID"]);
                        iig.Name = Convert.ToString(drInventory["Name"]);

                        itemGroups.Add(iig);
                    }

                    // Close the data set object.
                    drInventory.Close();
                    CloseConnection();
                }

                // Once the item group list is built, fill in its properties.
                for (int i = 0; i < itemGroups.Count; i++)
                {
                    // Runs outside both branches, so groups from either source are completed the
                    // same way, one call per group.
                    FillInventoryItemGroup((InventoryItemGroup)itemGroups[i]);
                }

                // The list may be empty when the query returned no rows or failed in the FENMERO
                // path.
                return itemGroups;
            }
        }
    
        #endregion 
    
    }
}
