/*
 * Imports client discount effective-date rows from a comma-separated file into a SQL Server
 * database on a background worker, and reports progress through the bound Message property. The
 * constructor stores the connection string, user, delete permission and file path, then starts the
 * worker. DoWork reads the file, resolves client and discount IDs, validates every row and finds
 * duplicates, and stops after logging if any problem is found. Otherwise it opens one connection,
 * deletes flagged rows, runs queued discount-level updates, then hands the remaining rows in
 * batches to ProcessRecords, which merges them with stored ranges and writes inserts, updates and
 * audit records. All text reaches the UI through Dispatcher.Invoke, and m_iSuccess and m_iSkip
 * accumulate across batches for the closing summary.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Windows;
using PrineDex;
using GarbeLia;
using System.IO;
using System.Windows.Controls;

namespace ObbeLor
{
    /// <summary>
    /// Interaction logic for ImportDetails.xaml
    /// </summary>
    public partial class ImportDetails : Window
    {
        #region Public Method

        /// <summary>
        /// DependencyProperty for property 'Message' with <see cref="FrameworkPropertyMetadata"/>.
        /// </summary>
        public static readonly DependencyProperty MessageProperty =
            DependencyProperty.Register("Message", typeof(string), typeof(ImportDetails), new PropertyMetadata(""));

        /// <summary>
        /// Progress message binding value.
        /// </summary>
        public string Message
        {
            // Message is bound through DataContext = this; the worker never touches it directly,
            // only through the Dispatcher-based ShowMessage and GetMessage helpers.
            get { return (string)this.GetValue(MessageProperty); }
            set { this.SetValue(MessageProperty, value); }
        }

        #endregion Public Method        

        #region Constructors

        /// <summary>
        /// Create a new instance of <see cref="ImportDetails" /> class.
        /// </summary>
        public ImportDetails(string connectionString, Guid userID, bool allowDelete, string importFilePath)
        {
            // Must run before the worker starts so that txtMessage exists when ShowMessage scrolls
            // it; worker calls to Dispatcher.Invoke wait until the UI thread is free, which is
            // after this constructor returns.
            InitializeComponent();

            //provide the connectionstring and current user id   
            m_sConnectionString = connectionString;
            // Recorded as UserID on every audit log entry and passed to the batch delete call.
            m_gUserID = userID;

            //allow delete
            m_bAllowDelete = allowDelete;

            //csv file to import
            m_sImportFilePath = importFilePath;

            //bind to current dialog so we can get override the property
            this.DataContext = this;

            //create a background worker for process the import request
            if (oBackWorkerImport == null)
            {
                //create the worker
                oBackWorkerImport = new BackgroundWorker();
                // Without cancellation support, the CancelAsync call in btnCancelImport_Click
                // would throw InvalidOperationException instead of setting CancellationPending.
                oBackWorkerImport.WorkerSupportsCancellation = true;
                oBackWorkerImport.DoWork += new DoWorkEventHandler(this.BackWorkerImport_DoWork);
                oBackWorkerImport.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.BackWorkerImport_RunWorkerCompleted);
                // The import starts as soon as the dialog is constructed; there is no separate
                // start action.
                oBackWorkerImport.RunWorkerAsync();
            }
        }

        #endregion Constructors

        #region Members

        /// <summary>
        /// Background worker to load data
        /// </summary>
        BackgroundWorker oBackWorkerImport;

        /// <summary>
        /// Connection String to AlveVio Database
        /// </summary>
        private String m_sConnectionString;

        /// <summary>
        /// Id of the logged in user
        /// </summary>
        private Guid m_gUserID = Guid.Empty;

        /// <summary>
        /// When false, a single row marked for deletion stops the whole import before any database
        /// work.
        /// </summary>
        private bool m_bAllowDelete
        {
            get;
            set;
        }

        /// <summary>
        /// The first line of this file is treated as a header and skipped by ReadDiscountsFromCSV.
        /// </summary>
        private string m_sImportFilePath
        {
            get;
            set;
        }

        /// <summary>
        /// Used both for date literals in generated SQL and for day-level comparisons: formatting
        /// both sides drops the time of day, so two values on the same day compare equal as
        /// strings.
        /// </summary>
        private string m_sDateFormat = "M/dd/yyyy";

        /// <summary>
        /// Timestamp prefix for both log files; note the two spaces between date and time.
        /// </summary>
        private string m_sDateTimeFormat = "M/dd/yyyy  HH:mm:ss";

        /// <summary>
        /// Counts rows from the file that needed no change, or only an end-date change that leaves
        /// the stored end date as it was; it is subtracted from m_iSuccess in the final summary.
        /// </summary>
        private int m_iSkip = 0;

        /// <summary>
        /// Incremented once for every non-deleted row handed to batching, whether or not it ends up
        /// changing the database.
        /// </summary>
        private int m_iSuccess = 0;

        #endregion  Members

        #region Event Handlers

        private void btnCancelImport_Click(object sender, RoutedEventArgs e)
        {
            // Only sets CancellationPending; DoWork checks it between stages and before each
            // validation row, but not once deletes, updates and inserts have started.
            oBackWorkerImport.CancelAsync();
        }

        // this runs when the background import has finished, was canceled or failed
        private void BackWorkerImport_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Cancelled is also true when DoWork found an empty file, because that path sets
            // e.Cancel as well, so an empty file shows "Process canceled."
            if (e.Cancelled)
            {
                ShowMessage("Process canceled.");
            }
            else if (e.Error != null)
            {
                // Exceptions thrown inside DoWork, such as the wrapped parse error from
                // ReadDiscountsFromCSV or the rethrow in ProcessRecords, arrive here and only
                // their message is shown. A normal finish adds nothing here because DoWork already
                // wrote its own summary.
                ShowMessage(e.Error.Message);
                return;
            }
        }

        // this runs on the background thread; its job is to perform the time-consuming import operation
        private void BackWorkerImport_DoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on the worker thread; every UI update below goes through ShowMessage so that it
            // is marshalled to the dispatcher.
            ShowMessage("Note: The import process may take several minutes to complete." + Environment.NewLine);

            //read the csv file
            ShowMessage("Reading data file…");
            BackgroundWorker worker = sender as BackgroundWorker;
            // A malformed line throws out of this call and ends DoWork, surfacing in
            // RunWorkerCompleted as e.Error.
            List<ImportDiscount> oListToImport = ReadDiscountsFromCSV(m_sImportFilePath);
            ShowMessage("Reading data file is complete." + Environment.NewLine);

            // An empty file is treated the same as a user cancel.
            if (worker.CancellationPending || oListToImport.Count == 0)
            {
                e.Cancel = true;
                return;
            }

            // Without delete permission, any row whose SDeleted value is "1" ends the work with a
            // plain return, so RunWorkerCompleted sees neither Cancelled nor Error and no further
            // message is added.
            if (!m_bAllowDelete)
            {
                if (oListToImport.Exists(d => d.SDeleted == "1"))
                {
                    MessageBox.Show("You do not have permission to delete discounts. Please remove any rows that are set to delete and try again.");
                    return;
                }
            }

            //get clientid from client number
            ShowMessage("Validating data…");

            ShowMessage("    Read clients from database to compare…");
            // Each client number is wrapped in single quotes with embedded quotes doubled, so
            // abc'd becomes 'abc''d'; duplicates are removed before the lookup. The loop below
            // looks up the trimmed, upper-cased number in the returned dictionary.
            Dictionary<string, Guid> dictClients = CustomRemoteDataAccess.GetClientIDs(oListToImport.Select(d => string.Format("'{0}'", d.ClientNumber.Replace("'", "''"))).Distinct().ToList(), m_sConnectionString);
            if (worker.CancellationPending || oListToImport.Count == 0)
            {
                e.Cancel = true;
                return;
            }

            ShowMessage("    Read discounts from database to compare…");
            // Same quoting and de-duplication for discount names; the returned entries supply the
            // DiscountID plus the stored Description, BackOffice and PriceMethod that the loop
            // compares against.
            Dictionary<string, DiscountAddionalInfo> dictDiscounts = CustomRemoteDataAccess.GetDiscountAddionalInfo(oListToImport.Select(d => string.Format("'{0}'", d.DiscountName.Replace("'", "''"))).Distinct().ToList(), m_sConnectionString);
            if (worker.CancellationPending || oListToImport.Count == 0)
            {
                e.Cancel = true;
                return;
            }

            // Sorting puts rows that share a KeyString next to each other in start-date order;
            // duplicate detection below only compares each row with the one before it, so it
            // depends on this order.
            var arrImport = oListToImport.OrderBy(d=>d.KeyString).ThenBy(d=>d.StartDate).ToArray();
            // Maps a discount ID to the SQL statements that bring its discount-level fields in
            // line with the file. Once a discount has an entry, later rows for the same discount
            // are not compared again.
            Dictionary<Guid, List<string>> dictUpdateDiscountFields = new Dictionary<Guid, List<string>>();
            ImportDiscount oLastDiscount = null;
            // Maps a client, discount and start-day key to the row numbers that share it; each
            // entry becomes one line in the error log.
            Dictionary<string, List<int>> dictDuplicateRows = new Dictionary<string, List<int>>();
            foreach (ImportDiscount importItem in arrImport)
            {
                if (worker.CancellationPending || oListToImport.Count == 0)
                {
                    e.Cancel = true;
                    return;
                }

                // An unknown client leaves ClientID at its default value; the recorded error
                // blocks the import later, so that value never reaches the database.
                if (!dictClients.ContainsKey(importItem.ClientNumber.Trim().ToUpper()))
                {
                    //Client number does not exist, record the error.
                    importItem.AddError("Unknown client - " + importItem.ClientNumber);
                }
                else
                {
                    importItem.ClientID = dictClients[importItem.ClientNumber.Trim().ToUpper()];
                }

                //Validate discount name is valid
                var sDudDiscoutKey = importItem.DiscountName.Trim().ToUpper();
                // The key is the trimmed, upper-cased name, matching how client numbers are looked
                // up above.
                if (!dictDiscounts.ContainsKey(sDudDiscoutKey))
                {
                    //discount name does not exist should cause error.
                    importItem.AddError("Unknown discount - " + importItem.DiscountName);
                }
                else
                {
                    //set discount id when found in dictionary
                    importItem.DiscountID = dictDiscounts[sDudDiscoutKey].DiscountID;

                    //check any changed for this discount
                    if (!dictUpdateDiscountFields.ContainsKey(importItem.DiscountID))
                    {
                        //Let's check description and back office whether need to update for compare to AlveVio database.                        
                        List<string> listUpdateDiscountField = new List<string>();

                        // Descriptions are compared after trimming both sides, and the trimmed
                        // file value is written.
                        if (importItem.Description.Trim() != dictDiscounts[sDudDiscoutKey].Description.Trim())
                        {
                            listUpdateDiscountField.Add(string.Format("UPDATE Discounts SET Description='{0}' WHERE DiscountID='{1}';", importItem.Description.Trim().Replace("'", "''"), importItem.DiscountID));
                        }

                        List<string> listFields = new List<string>();
                        // Compared after trimming but written untrimmed, with single quotes
                        // doubled.
                        if (importItem.BackOffice.Trim() != dictDiscounts[sDudDiscoutKey].BackOffice.Trim())
                        {
                            listFields.Add(" BackOffice ='" + importItem.BackOffice.Replace("'", "''") + "'");
                        }

                        // A blank price method leaves the stored value untouched.
                        var sPriceMethod = importItem.SPriceMethod.Trim();
                        if (!string.IsNullOrEmpty(sPriceMethod))
                        {
                            // Compares the file text with the enum member name of the stored
                            // value, so a numeric entry such as 2 never matches and always queues
                            // an update.
                            if (sPriceMethod != dictDiscounts[sDudDiscoutKey].PriceMethod.ToString())
                            {
                                // Enum.Parse accepts a member name or a number and is
                                // case-sensitive here; text that is neither throws
                                // ArgumentException, which ends DoWork with an error.
                                int iMethod = (int)Enum.Parse(typeof(PriceMethods), sPriceMethod);
                                listFields.Add(string.Format(" PriceMethod ='{0}' ", iMethod));
                            }
                        }

                        if (listFields.Count > 0)
                        {
                            string sSet = string.Join(",", listFields);
                            // All changed columns go into one UPDATE, for example " BackOffice
                            // ='X', PriceMethod ='2' ".
                            listUpdateDiscountField.Add(string.Format("UPDATE CNR.AdditionalDiscountFields SET {0} WHERE DiscountID='{1}';", sSet, importItem.DiscountID));
                        }

                        if (listUpdateDiscountField.Count > 0)
                        {
                            // A discount with nothing to change gets no entry, so the next row for
                            // the same discount is compared again and can still queue updates.
                            dictUpdateDiscountFields.Add(importItem.DiscountID, listUpdateDiscountField);
                        }
                    }
                }

                //Validate date range 
                if (importItem.StartDate == DateTime.MinValue)
                {
                    // The reader leaves StartDate at DateTime.MinValue when the cell is empty, so
                    // this value means a blank cell.
                    importItem.AddError("Start date can not blank");
                }

                // A MinValue end date means open-ended and is not range-checked; an equal start
                // and end date is allowed.
                if (importItem.EndDate != DateTime.MinValue)
                {
                    if (importItem.StartDate > importItem.EndDate)
                    {
                        //If Start Date is greater than End Date.                    
                        importItem.AddError("Invalid Date or Date Range");
                    }
                }

                //Validate duplicate
                if (oLastDiscount != null)
                {
                    // Only the previous sorted row is compared, so duplicates are found when they
                    // are adjacent after the sort at the top of the loop.
                    if (oLastDiscount.DiscountID == importItem.DiscountID && oLastDiscount.ClientID == importItem.ClientID && oLastDiscount.StartDate == importItem.StartDate)
                    {
                        // The start date is formatted to the day, so two times on the same day
                        // count as duplicates.
                        var key = oLastDiscount.ClientID.ToString() + oLastDiscount.DiscountID.ToString() + oLastDiscount.StartDate.ToString(m_sDateFormat);
                        // The first match stores [current, previous] and each further match goes
                        // to the front; with stable sorting, rows 4, 7 and 9 give [7, 4] and then
                        // [9, 7, 4].
                        if (dictDuplicateRows.ContainsKey(key))
                        {
                            //If there is duplicate value, get rid of the first one and add the second one.
                            dictDuplicateRows[key].Insert(0, importItem.RowIndex);
                        }
                        else
                        {
                            dictDuplicateRows.Add(key, new List<int>());
                            dictDuplicateRows[key].Add(importItem.RowIndex);
                            dictDuplicateRows[key].Add(oLastDiscount.RowIndex);
                        }
                    }
                }

                // Updated even for rows with errors so that the chain of comparisons is not
                // broken.
                oLastDiscount = importItem;
            }

            // ErrorMessage is filled by AddError calls made during the loop above.
            var listError = oListToImport.Where(d => !string.IsNullOrEmpty(d.ErrorMessage)).ToList();
            if (listError.Count > 0 || dictDuplicateRows.Count > 0)
            {
                // Sorted back into file order so that the log reads top to bottom like the file.
                listError = listError.OrderBy(d => d.RowIndex).ToList();

                StringBuilder sbLog = new StringBuilder();
                foreach (ImportDiscount oError in listError)
                {
                    sbLog.AppendLine(oError.ErrorMessage);
                }

                foreach (var kvp in dictDuplicateRows.Values)
                {
                    sbLog.AppendLine(string.Format("Duplicate Rows For those lines: {0}.", string.Join(", ", kvp)));
                }

                // WriteLog puts this block before any older log content.
                WriteLog(sbLog.ToString());

                string sIs = "is";
                string sRecord = "record has";
                if (listError.Count > 1)
                {
                    sIs = "are";
                    sRecord = "records have";
                }

                // Each duplicate group counts as one, so two bad rows and one duplicate group
                // report 3; the singular or plural wording depends only on listError.Count.
                ShowMessage(string.Format("There {0} {1} {2} errors, View error log for details please.", sIs, listError.Count + dictDuplicateRows.Count, sRecord));
                // Returning here means nothing is written to the database when any row fails
                // validation or is duplicated.
                return;
            }
            ShowMessage("Data validation is complete." + Environment.NewLine);

            // This is the last cancellation check; everything after it runs to completion or
            // fails.
            if (worker.CancellationPending || oListToImport.Count == 0)
            {
                e.Cancel = true;
                return;
            }

            // SDeleted is trimmed by the reader, so only an exact "1" marks a row for deletion;
            // every other value, including blank, is imported.
            List<ImportDiscount> listToDelete = arrImport.Where(d => d.SDeleted == "1").ToList();
            List<ImportDiscount> listToProceed = arrImport.Where(d => d.SDeleted != "1").ToList();
            // The same open connection is passed to every delete, update and insert helper below.
            using (SqlConnection conn = new SqlConnection(m_sConnectionString))
            {
                conn.Open();

                if (listToDelete.Count > 0)
                {
                    //remove records.
                    ShowMessage("Deleting data…");
                    DeleteRecords(listToDelete, conn);
                    ShowMessage("Deleting data is complete." + Environment.NewLine);
                }

                if (dictUpdateDiscountFields.Count > 0)
                {
                    ShowMessage("Updating additional discount fields…");
                    // Saves the current text so the progress overload can rewrite a single counter
                    // line under it instead of adding a new line for every batch.
                    string sOriginMessage = GetMessage();

                    List<string> listDiscountToUpdate = new List<string>();
                    int iIndex = 0;
                    foreach (var kvp in dictUpdateDiscountFields)
                    {
                        iIndex++;

                        listDiscountToUpdate.AddRange(kvp.Value);
                        // Flushes after every 100 discounts and once more at the end, so 250
                        // entries run as 100, 100 and 50.
                        if (iIndex > 0 && iIndex % 100 == 0 || iIndex == dictUpdateDiscountFields.Count)
                        {
                            UpdateDiscountAdditionalFields(listDiscountToUpdate, conn);
                            ShowMessage(sOriginMessage, iIndex, dictUpdateDiscountFields.Count, "updated");
                            listDiscountToUpdate.Clear();
                        }
                    }

                    ShowMessage("Updating additional discount fields is complete." + Environment.NewLine);
                }

                if (listToProceed.Count > 0)
                {
                    List<ImportDiscount> oListToAdd = new List<ImportDiscount>();

                    ShowMessage("Inserting new discount effective dates…");
                    String sOriginMessage = GetMessage();
                    string sAction = "reviewed";

                    // Once a batch holds 100 rows, it is flushed only when the client or discount
                    // changes from the previous row. A contiguous run for one client and discount
                    // therefore stays in a single batch, which ProcessRecords needs to adjust
                    // neighbouring ranges, and a batch can grow beyond 100.
                    for (int i = 0; i < listToProceed.Count; i++)
                    {
                        if (oListToAdd.Count >= 100)
                        {
                            if (listToProceed[i - 1].ClientID != listToProceed[i].ClientID || listToProceed[i - 1].DiscountID != listToProceed[i].DiscountID)
                            {
                                ProcessRecords(oListToAdd, conn);
                                // The counter is i + 1 even though row i goes into the next batch.
                                ShowMessage(sOriginMessage, i + 1, listToProceed.Count, sAction);
                                oListToAdd.Clear();
                            }
                        }

                        oListToAdd.Add(listToProceed[i]);

                        if (i == listToProceed.Count - 1)
                        {
                            // The last row always flushes whatever batch is pending, including a
                            // batch of one.
                            ProcessRecords(oListToAdd, conn);
                            ShowMessage(sOriginMessage, i + 1, listToProceed.Count, sAction);
                        }

                        m_iSuccess++;
                    }

                    ShowMessage("Inserting new discount effective dates is complete." + Environment.NewLine);
                }
            }

            string sManyRecords = "records have";
            string sOnlyRecord = "record has";
            // Imported equals m_iSuccess minus m_iSkip; for example, 10 rows with 2 deletes and 3
            // unchanged give 8 successes and report 5 imported, 10 - 8 - 2 = 0 failed and 2
            // deleted.
            string sManyOrOnly = m_iSuccess - m_iSkip > 1 ? sManyRecords : sOnlyRecord;

            int iFailCount = oListToImport.Count - m_iSuccess - listToDelete.Count;
            string sManyOrOnlyFail = iFailCount > 1 ? sManyRecords : sOnlyRecord;
            string sManyOrOnlyDel = listToDelete.Count > 1 ? sManyRecords : sOnlyRecord;
            // The log hint is added only when more than one row failed.
            string sViewLogMessage = iFailCount > 1 ? "View error log for details, please." : string.Empty;
            this.ShowMessage(string.Format("{0} {1} been imported, {2} {3} failed the import, and {4} {5} been deleted. {6}", m_iSuccess - m_iSkip, sManyOrOnly, iFailCount, sManyOrOnlyFail, listToDelete.Count, sManyOrOnlyDel, sViewLogMessage));
            ShowMessage("The import is complete.");
        }

        /// <summary>
        /// Bulk delete records
        /// </summary>
        /// <param name="listToDelete">The list to delete.</param>
        private void DeleteRecords(List<ImportDiscount> listToDelete, SqlConnection conn)
        {
            if (listToDelete.Count > 0)
            {
                List<ImportDiscount> oListToUpdate = new List<ImportDiscount>();
                string sOriginMessage = GetMessage();

                for (int i = 0; i < listToDelete.Count; i++)
                {
                    oListToUpdate.Add(listToDelete[i]);

                    if (oListToUpdate.Count == 100 || i == listToDelete.Count - 1)
                    {
                        CustomRemoteDataAccess.DeleteClientDiscountEffectiveDatesForImport(m_gUserID, oListToUpdate, conn);
                        ShowMessage(sOriginMessage, i + 1, listToDelete.Count, "deleted");
                        oListToUpdate.Clear();
                    }
                }
            }
        }

        /// <summary>
        /// Joins all queued statements with newlines and runs them as one command over the shared
        /// connection; an empty list runs nothing.
        /// </summary>
        private void UpdateDiscountAdditionalFields(List<string> listDiscountToUpdate, SqlConnection conn)
        {
            if (listDiscountToUpdate.Count > 0)
            {
                CustomRemoteDataAccess.RunSQLInsertAndUpdateCommand(string.Join(Environment.NewLine, listDiscountToUpdate), conn);
            }
        }

        /// <summary>
        /// Merges one batch of file rows with the effective dates already stored for the same
        /// client and discount pairs. It closes any range that overlaps the next one, then sorts
        /// each row into inserts, updates or no change. Finally it writes pair rows, inserts,
        /// updates, client flags and audit logs, in that order. Rows read from the file have
        /// RowIndex of at least 2, so RowIndex below 1 marks rows that came from the stored data.
        /// </summary>
        private void ProcessRecords(List<ImportDiscount> oListToUpdate, SqlConnection conn)
        {
            List<Guid> listNeedToUpdateUserLastUpdatedFlag = new List<Guid>();
            List<DiscountEditorAuditLog> listToInsertAuditLog = new List<DiscountEditorAuditLog>();
            List<string> listSqlInsert = new List<string>();
            List<string> listSqlUpdate = new List<string>();
            List<string> listSqlUpdateEndDate = new List<string>();
            List<string> listSqlInsertClientDiscountPair = new List<string>();

            if (oListToUpdate.Count > 0)
            {
                // KeyString de-duplicates the pairs sent to the two lookups, so each pair is
                // queried once per batch.
                List<string> listUniqueList = new List<string>();
                List<ClientIDAndDiscountIDPair> listClientDiscountPairs = new List<ClientIDAndDiscountIDPair>();
                foreach (ImportDiscount oDiscount in oListToUpdate)
                {
                    if (!listUniqueList.Contains(oDiscount.KeyString))
                    {
                        listUniqueList.Add(oDiscount.KeyString);
                        listClientDiscountPairs.Add(new ClientIDAndDiscountIDPair(oDiscount.ClientID, oDiscount.DiscountID));
                    }
                }

                //Get existing effective dates for selected list
                List<ImportDiscount> oListToCompare = CustomRemoteDataAccess.GetImportDiscounts(listClientDiscountPairs, conn);
                // Pairs that already exist here do not get a new Discounts2Clients row before
                // their effective dates are inserted.
                List<ClientIDAndDiscountIDPair> oClientIDAndDiscountIDPairInAlveVio = CustomRemoteDataAccess.GetDiscounts2Clients(listClientDiscountPairs, conn);

                //Deal with all date range disappears in alvevio realm
                List<ImportDiscount> oListToAdd = new List<ImportDiscount>();
                // Stored ranges that the batch does not mention by start day are added next to the
                // file rows so the overlap pass below can close or shorten them too.
                oListToAdd.AddRange(oListToUpdate);
                foreach (ImportDiscount oDiscount in oListToCompare)
                {
                    // Matching is done to the day through m_sDateFormat, ignoring the time of day.
                    bool bItemMatched = oListToAdd.Any(d => d.ClientID == oDiscount.ClientID && d.DiscountID == oDiscount.DiscountID && d.StartDate.ToString(m_sDateFormat) == oDiscount.StartDate.ToString(m_sDateFormat));
                    if (!bItemMatched)
                    {
                        oListToAdd.Add(oDiscount.Clone() as ImportDiscount);
                    };
                }
                // After this sort, ranges for the same client and discount are adjacent and
                // ordered by start, which the overlap pass relies on.
                oListToAdd = oListToAdd.OrderBy(d => d.ClientID).ThenBy(d => d.DiscountID).ThenBy(d => d.StartDate).ToList();

                //Deal with date range updates when a new effective date is added.
                ImportDiscount oLastRecord = null;
                foreach (ImportDiscount oDiscount in oListToAdd)
                {
                    // Each range is compared only with the next one for the same client and
                    // discount. If the earlier range is open-ended, or ends on or after the next
                    // start, its end becomes the day before that start; a range from day 1 to day
                    // 20 followed by one starting on day 10 is cut to end on day 9.
                    if (oLastRecord == null)
                    {
                        oLastRecord = oDiscount;
                    }
                    else
                    {
                        if (oLastRecord.ClientID == oDiscount.ClientID && oLastRecord.DiscountID == oDiscount.DiscountID)
                        {
                            //Only update the range when the clientid and discountid are the same
                            if (oLastRecord.EndDate == DateTime.MinValue || oDiscount.StartDate <= oLastRecord.EndDate)
                            {
                                //Need to update end date
                                oLastRecord.IsEndDateUpdateByCode = true;
                                // The end date from before the adjustment is kept so that the skip
                                // count below can tell whether the adjusted range differs from
                                // what is stored.
                                oLastRecord.EndDateBeforeUpdateByCode = oLastRecord.EndDate;
                                // This changes the objects themselves, including file rows taken
                                // from arrImport, so an end date given in the file can be
                                // shortened here.
                                oLastRecord.EndDate = oDiscount.StartDate.AddDays(-1);
                            }
                        }

                        oLastRecord = oDiscount;
                    }
                }

                List<string> listPair = new List<string>();
                for (int i = 0; i < oListToAdd.Count; i++)
                {
                    ImportDiscount oDiscount = oListToAdd[i];

                    //search the record from data access.
                    ImportDiscount oCompareDiscount = oListToCompare.Where(d => d.ClientID == oDiscount.ClientID && d.DiscountID == oDiscount.DiscountID && d.StartDate.ToString(m_sDateFormat) == oDiscount.StartDate.ToString(m_sDateFormat)).FirstOrDefault();
                    if (oCompareDiscount == null)
                    {
                        //not found, insert.
                        string sPair = oDiscount.ClientID.ToString().ToUpper() + oDiscount.DiscountID.ToString().ToUpper();
                        if (!oClientIDAndDiscountIDPairInAlveVio.Any(d => d.ClientID == oDiscount.ClientID && d.DiscountID == oDiscount.DiscountID))
                        {
                            if (!listPair.Contains(sPair))
                            {
                                listPair.Add(sPair);
                                //found alveVio does not contain the pair and not in the pair list in the import file, add these pair first.
                                listSqlInsertClientDiscountPair.Add(string.Format(" ('{0}','{1}','0',GETDATE(),GETDATE()) ", oDiscount.ClientID, oDiscount.DiscountID));
                            }
                        }

                        // An open-ended range is written as SQL NULL rather than as a formatted
                        // DateTime.MinValue.
                        string sEndDate = "NULL";
                        if (oDiscount.EndDate != DateTime.MinValue)
                        {
                            sEndDate = string.Format("'{0}'", oDiscount.EndDate.ToString(m_sDateFormat));
                        }

                        // Rounded to 4 places away from zero, so 0.12345 becomes 0.1235; ToString
                        // uses the current culture.
                        var value = Math.Round(oDiscount.Value, 4, MidpointRounding.AwayFromZero).ToString();
                        listSqlInsert.Add(string.Format(" ('{0}','{1}','{2}',{3},'{4}',GETDATE()) ", oDiscount.ClientID, oDiscount.DiscountID, oDiscount.StartDate.ToString(m_sDateFormat), sEndDate, value));


                        // One Add audit entry per inserted range; an open end shows as an empty
                        // string after the dash.
                        DiscountEditorAuditLog oRecord = new DiscountEditorAuditLog()
                        {
                            Action = AuditLogStatus.Add,
                            UserID = this.m_gUserID,
                            ClientID = oDiscount.ClientID,
                            DiscountID = oDiscount.DiscountID,
                            Description = string.Format("Record Added, {0}: {1} - {2}", value, oDiscount.StartDate.ToString(m_sDateFormat), oDiscount.EndDate == DateTime.MinValue ? "" : oDiscount.EndDate.ToString(m_sDateFormat))
                        };
                        listToInsertAuditLog.Add(oRecord);
                    }
                    else
                    {
                        //found, compare value, compare end date, if not the same, update.
                        List<string> listSet = new List<string>();
                        // Values are compared after rounding to 4 places, so 0.12341 and 0.12344
                        // both give 0.1234 and count as unchanged.
                        if (Math.Round(oDiscount.Value, 4, MidpointRounding.AwayFromZero).ToString() != Math.Round(oCompareDiscount.Value, 4, MidpointRounding.AwayFromZero).ToString())
                        {
                            DiscountEditorAuditLog oRecord = new DiscountEditorAuditLog()
                            {
                                Action = AuditLogStatus.Update,
                                UserID = this.m_gUserID,
                                ClientID = oDiscount.ClientID,
                                DiscountID = oDiscount.DiscountID,
                                Description = "Value Changed",
                                BeforeValue = Math.Round(oCompareDiscount.Value, 4, MidpointRounding.AwayFromZero).ToString(),
                                AfterValue = Math.Round(oDiscount.Value, 4, MidpointRounding.AwayFromZero).ToString()
                            };

                            listToInsertAuditLog.Add(oRecord);
                            // The SET clause writes oDiscount.Value unrounded, while the audit
                            // entry shows the rounded values.
                            listSet.Add(string.Format(" Value = '{0}' ", oDiscount.Value));
                        }

                        // Both sides are formatted to the day; two open-ended ranges format
                        // DateTime.MinValue identically and so count as unchanged.
                        if (oDiscount.EndDate.ToString(m_sDateFormat) != oCompareDiscount.EndDate.ToString(m_sDateFormat))
                        {
                            //Build Log record
                            DiscountEditorAuditLog oLogRecord = new DiscountEditorAuditLog()
                            {
                                Action = AuditLogStatus.Update,
                                UserID = this.m_gUserID,
                                ClientID = oDiscount.ClientID,
                                DiscountID = oDiscount.DiscountID,
                                Description = "End Date Changed",
                                AfterValue = oDiscount.EndDate.ToString(m_sDateFormat)
                            };

                            // BeforeValue stays unset when the stored range had no end date.
                            if (oCompareDiscount.EndDate != DateTime.MinValue)
                            {
                                oLogRecord.BeforeValue = oCompareDiscount.EndDate.ToString(m_sDateFormat);
                            }

                            listToInsertAuditLog.Add(oLogRecord);

                            //Build sql
                            string sEndDate = "NULL";
                            if (oDiscount.EndDate != DateTime.MinValue)
                            {
                                sEndDate = string.Format("'{0}'", oDiscount.EndDate.ToString(m_sDateFormat));
                            }

                            if (oDiscount.IsEndDateUpdateByCode)
                            {
                                // When the stored end date equals the end date before the overlap
                                // adjustment and the value is unchanged, file rows are counted as
                                // skipped in the summary; the EndDate statement below is still
                                // queued.
                                if (oDiscount.EndDateBeforeUpdateByCode.ToString(m_sDateFormat) == oCompareDiscount.EndDate.ToString(m_sDateFormat) && listSet.Count == 0)
                                {
                                    //Do not waste to update when the date is the same and no value changed. 
                                    if (oDiscount.RowIndex > 1)
                                    {
                                        //Record it if RowIndex>1, which means this is a update by the process.
                                        m_iSkip += 1;
                                    }
                                }
                            }

                            listSet.Add(" EndDate = " + sEndDate + " ");
                        }

                        if (listSet.Count > 0)
                        {
                            string sSet = string.Join(",", listSet);

                            string sql = string.Format("UPDATE ClientDiscountEffectiveDates SET {0} WHERE ClientID='{1}' AND DiscountID='{2}' AND StartDate='{3}'; ", sSet, oDiscount.ClientID, oDiscount.DiscountID, oDiscount.StartDate.ToString(m_sDateFormat));
                            // Updates for stored-only ranges go in a separate list and run after
                            // the updates for file rows.
                            if (oDiscount.RowIndex < 1)
                            {
                                listSqlUpdateEndDate.Add(sql);
                            }
                            else
                            {
                                listSqlUpdate.Add(sql);
                            }
                        }
                        else
                        {
                            // A file row that matches its stored range in both value and end date
                            // is counted as skipped and produces no SQL.
                            if (oDiscount.RowIndex > 1)
                            {
                                m_iSkip += 1;
                            }
                        }
                    }

                    // Each distinct ClientID in the batch is passed once to UpdateUserLastUpdated
                    // after the writes.
                    if (!listNeedToUpdateUserLastUpdatedFlag.Contains(oDiscount.ClientID))
                    {
                        listNeedToUpdateUserLastUpdatedFlag.Add(oDiscount.ClientID);
                    }
                }

                try
                {
                    // One builder is reused and cleared before each statement group.
                    StringBuilder sbSQL = new StringBuilder();

                    // Pair rows are inserted first, so Discounts2Clients holds each pair before
                    // the effective-date rows for it are inserted.
                    if (listSqlInsertClientDiscountPair.Count > 0)
                    {
                        // All missing pairs go in one multi-row VALUES insert; DiscountPercent is
                        // '0' and both timestamps use GETDATE().
                        sbSQL.AppendLine("INSERT INTO Discounts2Clients (ClientID, DiscountID,DiscountPercent,FENMEROLastUpdate,LastUpdate) VALUES ");
                        sbSQL.AppendLine(string.Join(",", listSqlInsertClientDiscountPair));
                        CustomRemoteDataAccess.RunSQLInsertAndUpdateCommand(sbSQL.ToString(), conn);
                    }

                    if (listSqlInsert.Count > 0)
                    {
                        sbSQL.Clear();
                        sbSQL.AppendLine("INSERT INTO ClientDiscountEffectiveDates (ClientID, DiscountID,StartDate,EndDate,Value,LastUpdated) VALUES ");
                        sbSQL.AppendLine(string.Join(",", listSqlInsert));
                        CustomRemoteDataAccess.RunSQLInsertAndUpdateCommand(sbSQL.ToString(), conn);
                    }

                    if (listSqlUpdate.Count > 0)
                    {
                        sbSQL.Clear();
                        sbSQL.AppendLine(string.Join(Environment.NewLine, listSqlUpdate));
                        CustomRemoteDataAccess.RunSQLInsertAndUpdateCommand(sbSQL.ToString(), conn);
                    }

                    if (listSqlUpdateEndDate.Count > 0)
                    {
                        sbSQL.Clear();
                        sbSQL.AppendLine(string.Join(Environment.NewLine, listSqlUpdateEndDate));
                        CustomRemoteDataAccess.RunSQLInsertAndUpdateCommand(sbSQL.ToString(), conn);
                    }

                    //Set user lastupdated flag
                    foreach (Guid userID in listNeedToUpdateUserLastUpdatedFlag)
                    {
                        // Runs once per ClientID collected above.
                        CustomRemoteDataAccess.UpdateUserLastUpdated(userID, conn);
                    }

                    //insert audit log into database
                    CustomRemoteDataAccess.SaveDiscountEditorAuditLogs(listToInsertAuditLog, conn);
                }
                catch (Exception ex)
                {
                    // Logs the message to both files and rethrows; the exception leaves DoWork and
                    // reaches RunWorkerCompleted as e.Error.
                    WriteLog(ex.Message);
                    WriteErrorLog(ex.Message + ex.StackTrace);
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Expects a header line followed by lines of at least ten comma-separated fields: client
        /// name, client number, description, back office, price method, discount name, start date,
        /// end date, value and delete flag. The split does not handle quotes, so a comma inside a
        /// field shifts the columns, and a short line throws IndexOutOfRangeException, which is
        /// caught below.
        /// </summary>
        private List<ImportDiscount> ReadDiscountsFromCSV(string filePath)
        {
            List<ImportDiscount> oListDiscounts = new List<ImportDiscount>();
            using (StreamReader sr = new StreamReader(filePath))
            {
                int iIndex = 0;
                string sLine = "";
                string[] arrValues = null;

                try
                {
                    while ((sLine = sr.ReadLine()) != null)
                    {
                        // Blank lines are skipped but still counted, so iIndex + 1 stays equal to
                        // the 1-based file line number. With a header, a blank line and then data,
                        // the data row gets RowIndex 3.
                        if (iIndex == 0 || string.IsNullOrEmpty(sLine))
                        {
                            //skip first line
                            iIndex++;
                            continue;
                        }

                        arrValues = sLine.Split(',');

                        ImportDiscount oDiscount = new ImportDiscount();

                        oDiscount.ClientName = arrValues[0];

                        if (!string.IsNullOrEmpty(arrValues[1]) && arrValues[1].ToLower().StartsWith("client:"))
                        {
                            // A "client:" prefix is removed case-insensitively (its 7 characters),
                            // so "Client:123" gives "123".
                            oDiscount.ClientNumber = arrValues[1].Substring(7);
                        }
                        else
                        {
                            oDiscount.ClientNumber = arrValues[1];
                        }

                        oDiscount.Description = arrValues[2];
                        oDiscount.BackOffice = arrValues[3];
                        oDiscount.SPriceMethod = arrValues[4];
                        oDiscount.DiscountName = arrValues[5];

                        if (!string.IsNullOrEmpty(arrValues[6]))
                        {
                            // DateTime.Parse uses the current culture, and an unparseable date
                            // throws into the catch below.
                            oDiscount.StartDate = DateTime.Parse(arrValues[6]);
                        }

                        if (!string.IsNullOrEmpty(arrValues[7]))
                        {
                            oDiscount.EndDate = DateTime.Parse(arrValues[7]);
                        }

                        if (!string.IsNullOrEmpty(arrValues[8]))
                        {
                            // An empty value cell leaves Value at its default; Convert.ToDecimal
                            // also follows the current culture.
                            oDiscount.Value = Convert.ToDecimal(arrValues[8]);
                        }

                        oDiscount.SDeleted = arrValues[9].Trim();

                        // The file line number; validation errors and duplicate groups are
                        // reported with it.
                        oDiscount.RowIndex = iIndex + 1;

                        oListDiscounts.Add(oDiscount);

                        iIndex++;
                    }
                }
                catch (Exception ex)
                {
                    // iIndex + 1 is the file line being parsed when the exception occurred.
                    string sMessage = string.Format("There is an error when try to read line {0}:{1}.", iIndex + 1, ex.Message);
                    WriteLog(sMessage);
                    WriteErrorLog(sMessage + Environment.NewLine + ex.StackTrace);
                    // Wrapping keeps the original exception as InnerException while giving
                    // RunWorkerCompleted a message that includes the line number.
                    throw new Exception(sMessage, ex);
                }
            }

            return oListDiscounts;
        }

        /// <summary>
        /// Keeps the log newest-first: it reads the whole existing file, rewrites it with the new
        /// timestamped entry, then appends the old content. The relative name resolves against the
        /// process working directory.
        /// </summary>
        private void WriteLog(string message)
        {
            string sOriginto = string.Empty;

            //Write pre log
            string fileName = "DiscountImportLog.txt";
            if(File.Exists(fileName))
            {
                using (StreamReader sr = new StreamReader(fileName))
                {
                    sOriginto = sr.ReadToEnd();
                }
            }

            using (StreamWriter sw = new StreamWriter(fileName,false))
            {
                sw.WriteLine(string.Format("[{0}]",DateTime.Now.ToString(m_sDateTimeFormat)));
                sw.Write(message);
                sw.WriteLine();

                if(!string.IsNullOrEmpty(sOriginto))
                {
                    sw.Write(sOriginto);
                }

                sw.Flush();
            }
        }

        /// <summary>
        /// Unlike WriteLog, this appends, so the error log reads oldest-first.
        /// </summary>
        private void WriteErrorLog(string message)
        {
            using (StreamWriter sw = new StreamWriter("DiscountImportErrorLog.txt", true))
            {
                sw.Write(string.Format("[{0}] {1}", DateTime.Now.ToString(m_sDateTimeFormat), message));
                sw.WriteLine();
                sw.Flush();
            }
        }

        private void ShowMessage(string message)
        {
            // Invoke blocks the worker until the UI thread has appended the line, which keeps
            // messages in call order.
            this.Dispatcher.Invoke(new Action(() =>
            {
                Message = Message + Environment.NewLine + message;
                txtMessage.ScrollToEnd();
            }));
        }

        /// <summary>
        /// Replaces the whole text with the saved text plus one counter line, such as "    200 out
        /// of 250 records have been deleted.", so repeated calls update that line instead of adding
        /// more.
        /// </summary>
        private void ShowMessage(string message, int currentCount, int totalCount, string action)
        {
            string sRecords = totalCount > 1 ? "records have been" : "record has beeen";
            this.Dispatcher.Invoke(new Action(() =>
            {
                Message = message + Environment.NewLine + string.Format("    {0} out of {1} {2} {3}.", currentCount, totalCount, sRecords, action);
                txtMessage.ScrollToEnd();
            }));
        }

        /// <summary>
        /// The dependency property can only be read on the dispatcher thread, so the read is
        /// marshalled there and the result is copied out through the captured variable.
        /// </summary>
        private string GetMessage()
        {
            string sMessage = string.Empty;
            this.Dispatcher.Invoke(new Action(() =>
            {
                sMessage = Message;
            }));

            return sMessage;
        }
        #endregion Event Handlers
    }
}
