/*
 * Lets a user find quotes whose data has been archived and restore the manufacturing data of the
 * quotes they select. The constructor checks the config and both database connections before it
 * builds any controls, and the Shown handler then fills the summary counts. A search turns the
 * text boxes into wildcard filters, fetches one or both archive lists, wraps each record in
 * ArchivedQuote and binds a sorted list to the grid. A restore first creates a stored procedure,
 * then restores the selected quotes one at a time while reporting progress and collecting
 * failures, and finally reruns the search and the summary. Two cancellation sources, the restore
 * flag and the Restore button's caption are state shared by these handlers and by form closing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.Errorhandler;
using TormeVex;
using System.Data.SqlClient;
using System.Threading;
using System.Globalization;
using System.Threading.Tasks;
using Task = System.Threading.Tasks.Task;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormDataArchive : Form
    {
        /// <summary>
        /// Full result set of the last search. It is kept apart from the binding list so that a
        /// header click can re-sort it and rebuild the binding list from it.
        /// </summary>
        private List<ArchivedQuote> _quotes = new List<ArchivedQuote>();
        private BaseDataAccess _dataAccess;
        private SchedulerConfiguration _config;
        /// <summary>
        /// List bound to the grid. It is replaced on every search and every quote-number sort,
        /// never edited in place.
        /// </summary>
        private SortableBindingList<ArchivedQuote> _quotesBindingSource;
        /// <summary>
        /// Created at the start of each search and cancelled by the Stop button or by closing the
        /// form. After the fetch, RunSearchAsync checks it to decide whether to show or discard the
        /// results.
        /// </summary>
        private CancellationTokenSource _searchCancellationTokenSource;
        /// <summary>
        /// Created for each restore. It is cancelled by clicking the Restore button while it reads
        /// "Stop", or by closing the form.
        /// </summary>
        private CancellationTokenSource _restoreCancellationTokenSource;
        /// <summary>
        /// True from the moment a restore starts until the UI is reset. FormClosing reads it to ask
        /// for confirmation.
        /// </summary>
        private bool _restoreInProgress;
        /// <summary>
        /// Result of the user security check, fixed for the lifetime of the form. SetRestoreEnabled
        /// combines it with every enable request.
        /// </summary>
        private bool _canRestore;
        /// <summary>
        /// Database name that queries run on the FENMERO connection use to reach the archive. It
        /// carries a linked-server prefix when one is configured.
        /// </summary>
        private string _archiveDatabaseNameWithLinkedServer;

        public FormDataArchive(BaseDataAccess dataAccess, SchedulerConfiguration config)
        {
            // All three settings are needed: the summary and search queries use the FENMERO
            // connection, the stored procedure needs the archive connection, and the archive
            // database name builds the table paths.
            if (config == null 
                || string.IsNullOrEmpty(config.FENMEROConnectionString) 
                || string.IsNullOrEmpty(config.ArchiveConnectionString) 
                || string.IsNullOrEmpty(config.ArchiveFENMERODatabaseName))
            {
                throw new Exception("To use the Data Archive form you must define the following config settings:"
                    + Environment.NewLine + "  FENMEROConnectionString"
                    + Environment.NewLine + "  ArchiveConnectionString"
                    + Environment.NewLine + "  ArchiveFENMERODatabaseName");
            }

            _config = config;
            _dataAccess = dataAccess;

            // determine the archive database name that has to be used in queries (sometimes needs to have linked server in the query)
            _archiveDatabaseNameWithLinkedServer = _config.ArchiveFENMERODatabaseName;
            // When a linked server is set, queries run on the FENMERO connection must reach the
            // archive as server.database, so one prefixed name is built and used everywhere.
            if (!string.IsNullOrEmpty(_config.ArchiveLinkedServerName))
            {
                // For example, linked server "LS" and database "ArchDb" give "LS.ArchDb", so the
                // probe below queries LS.ArchDb.dbo.AArchiveNewWorkOrders.
                _archiveDatabaseNameWithLinkedServer = _config.ArchiveLinkedServerName + "." + _config.ArchiveFENMERODatabaseName;
            }

            // check if we can connect to the databsaes
            try
            {
                // work order archive
                using (SqlConnection archiveFENMEROConnection = new SqlConnection(_config.FENMEROConnectionString))
                {
                    archiveFENMEROConnection.Open();

                    // makes sure the table exists (which it always should)
                    string command = $"SELECT TOP 1 1 FROM {_archiveDatabaseNameWithLinkedServer}.dbo.AArchiveNewWorkOrders";
                    // The probe goes through the FENMERO connection on purpose, so it checks the
                    // linked-server path that later count queries use, not just the archive server
                    // itself.
                    using (SqlCommand cmd = new SqlCommand(command, archiveFENMEROConnection))
                    {
                        cmd.CommandTimeout = _config.CommandTimeOut; // set long timeout in case this query takes a while
                        // The returned row is ignored. Only an exception matters here, raised if
                        // the database, linked server or table cannot be reached.
                        cmd.ExecuteNonQuery();
                    }
                }

                // archive DB
                using (SqlConnection archiveConnection = new SqlConnection(_config.ArchiveConnectionString))
                {
                    // Opening and immediately closing the connection is the whole check: it proves
                    // ArchiveConnectionString is usable before restores depend on it.
                    archiveConnection.Open();
                }
            }
            catch (Exception ex)
            {
                // The original exception stays as the inner exception, and its message is appended
                // so the caller sees the cause without unwrapping it.
                throw new Exception("There was a problem connecting to one of the databases, please check the following config settings and reference the error below:"
                    + Environment.NewLine + "  FENMEROConnectionString"
                    + Environment.NewLine + "  ArchiveConnectionString"
                    + Environment.NewLine + "  ArchiveFENMERODatabaseName"
                    + Environment.NewLine
                    + Environment.NewLine + ex.Message, ex);
            }

            // Controls are built only after every check has passed, so a failed check throws
            // before any window exists.
            InitializeComponent();
            // The progress controls stay hidden until a restore starts, and the reset code at the
            // end of btnRestore_Click hides them again.
            restoreProgressBar.Visible = false;
            labelPortionComplete.Visible = false;
            labelRestoringQuote.Visible = false;

            // The permission is read once here. If it is false, the Restore button stays disabled
            // however often SetRestoreEnabled(true) is called.
            _canRestore = BaseDataAccess.GetUserSecurity(_dataAccess.User, "MPDataArchiveRestore");
        }

        private async Task LoadSummaryDataAsync()
        {
            // clear before requerying
            txtNumQuotesInActiveDatabase.Text = "0";
            // Resetting every box first means a box still reads "0" if the connection fails before
            // its own count is written.
            txtNumberOfQuotesFullyArchived.Text = "0";
            txtNumberOfQuotesWithManufacturingDataArchived.Text = "0";
            txtNumberOfWorkOrdersInActiveDatabase.Text = "0";
            txtNumberOfWorkOrdersInArchive.Text = "0";

            // All five counts run one after another on a single open connection, each awaited
            // before the next starts.
            using (SqlConnection connection = new SqlConnection(_config.FENMEROConnectionString))
            {
                await connection.OpenAsync();
                
                txtNumQuotesInActiveDatabase.Text = await GetCountOfRecordsInDbTable("Quotes", connection);

                // this table contains all the quotes that have their manufacturing data archived or fully archived
                string tableName = await ManufacturingDataArchiveLogic.GetSearchTableNameForQuoteArchiving(null, connection);
                // Because the wrapper turns any failure into "Error", one missing table only marks
                // its own box and the remaining counts still load.
                txtNumberOfQuotesFullyArchived.Text = await GetCountOfRecordsInDbTable(tableName, connection);

                // this table will always be ArchiveQuotesForMPData
                txtNumberOfQuotesWithManufacturingDataArchived.Text = await GetCountOfRecordsInDbTable("ArchiveQuotesForMPData", connection);
                
                txtNumberOfWorkOrdersInActiveDatabase.Text = await GetCountOfRecordsInDbTable("WorkOrders", connection);
                // Work orders in the archive are counted through the same FENMERO connection, so
                // this table path needs the linked-server prefix when one is set.
                txtNumberOfWorkOrdersInArchive.Text = await GetCountOfRecordsInDbTable($"{_archiveDatabaseNameWithLinkedServer}.dbo.AArchiveNewWorkOrders", connection);
            }
        }

        private async Task<string> GetCountOfRecordsInDbTable(string tableName, SqlConnection connection)
        {
            try
            {
                // Any exception, including a bad table name or a timeout, is caught below and
                // turned into the text "Error" rather than propagated.
                int result = await _dataAccess.GetCountOfRecordsInDbTable(tableName, connection).ConfigureAwait(false);
                // With the invariant culture, "N0" gives thousands separators and no decimals, for
                // example 12345 becomes "12,345" whatever the user's locale.
                return result.ToString("N0", CultureInfo.InvariantCulture);
            }
            catch
            {
                return "Error";
            }
        }

        private async void toolStripButtonSearch_Click(object sender, EventArgs e)
        {
            // The handler is async void, so any exception that escapes RunSearchAsync is not
            // observed by a caller. RunSearchAsync catches its own errors and shows them.
            await RunSearchAsync().ConfigureAwait(false);
        }

        private async Task RunSearchAsync()
        {
            // clean up before the next search
            this._quotes.Clear();
            // The grid is detached and the total shows "..." while the query runs, so a stale
            // result is never on screen alongside a new search.
            this._quotesBindingSource = new SortableBindingList<ArchivedQuote>();
            this.dgvQuotes.DataSource = null;
            this.labelTotalValue.Text = "...";

            // disable buttons
            this.toolStripButtonSearch.Enabled = false;
            this.toolStripButtonClear.Enabled = false;
            this.toolStripButtonStop.Enabled = true;
            // Search and Clear are disabled and Stop is enabled, so only one search runs at a time
            // and it can be cancelled.
            this.SetRestoreEnabled(false);

            try
            {
                this._searchCancellationTokenSource = new CancellationTokenSource();
                // GetArchivedQuotesAsync reads the filter controls and the token source field, so
                // the token source must be created just before this call.
                this._quotes = await GetArchivedQuotesAsync();

                // Results are shown only if the form still exists and the search was not stopped.
                // A stopped search leaves an empty list, so the total reads 0.
                if (!this.IsDisposed && this._searchCancellationTokenSource != null && !this._searchCancellationTokenSource.IsCancellationRequested)
                {
                    // The first sort is descending, which matches the Descending glyph set below.
                    // A header click toggles from that state.
                    this._quotes.Sort(new QuoteNumberComparer(true));
                    this._quotes.ForEach(ai => { this._quotesBindingSource.Add(ai); });

                    // performance improvements
                    this.dgvQuotes.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
                    this.dgvQuotes.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
                    // AutoGenerateColumns is off because the designer columns bind to
                    // ArchivedQuote properties through DataPropertyName. Without it, extra columns
                    // would appear for every public property.
                    this.dgvQuotes.AutoGenerateColumns = false;

                    // Binding happens with automatic header and row-header resizing off, then the
                    // sizing modes are restored, so sizing is not recomputed row by row as the
                    // list is bound.
                    this.dgvQuotes.DataSource = this._quotesBindingSource;

                    this.dgvQuotes.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
                    this.dgvQuotes.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing;
                    this.colQuoteNumber.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Descending;
                }
                else
                {
                    this._quotes = new List<ArchivedQuote>();
                }
            }
            catch (Exception ex)
            {
                using (ErrorHandler eo = new ErrorHandler(ex))
                {
                    eo.ShowDialog();
                }
            }

            // This runs after both success and failure. On an exception, _quotes keeps whatever it
            // held, which after the Clear above is an empty list unless the fetch assigned a
            // result.
            this.labelTotalValue.Text = this._quotes.Count.ToString("N0", CultureInfo.InvariantCulture);

            // enable buttons
            this.toolStripButtonSearch.Enabled = true;
            this.toolStripButtonClear.Enabled = true;
            this.toolStripButtonStop.Enabled = false;
            // Restore is re-enabled only if the user has permission, because SetRestoreEnabled
            // combines the request with _canRestore.
            this.SetRestoreEnabled(true);
        }

        private async Task<List<ArchivedQuote>> GetArchivedQuotesAsync()
        {
            // Each filter is a field name paired with a pattern. Empty text boxes add nothing, so
            // a search with all boxes blank returns everything that is not excluded.
            List<(string SearchField, string SearchExpression)> inclusionFilters = new List<(string SearchField, string SearchExpression)>();
            List<(string SearchField, string SearchExpression)> exclusionFilters = new List<(string SearchField, string SearchExpression)>();

            if (!string.IsNullOrEmpty(txtQuoteNumber.Text))
            {
                inclusionFilters.Add(("QuoteNumber", txtQuoteNumber.Text));
            }
            if (!string.IsNullOrEmpty(txtQuoteName.Text))
            {
                inclusionFilters.Add(("QuoteName", txtQuoteName.Text));
            }

            if (!string.IsNullOrEmpty(txtProjectName.Text))
            {
                inclusionFilters.Add(("ProjectName", txtProjectName.Text));
            }

            if (!string.IsNullOrEmpty(txtClientName.Text))
            {
                inclusionFilters.Add(("ClientName", txtClientName.Text));
            }

            if (!checkIncludeIntReqs.Checked)
            {
                // Unless internal requisitions are requested, quote numbers matching the wildcard
                // pattern "INT*" are excluded. The * is the wildcard the search label advertises.
                exclusionFilters.Add(("QuoteNumber", "INT*"));
            }

            List<SalesOrder> quotesInManufacturingDataArchive = null;
            // The three radio buttons decide which archive lists are queried. A list that is not
            // wanted becomes empty instead of null, so the concatenation below needs no null
            // checks.
            if (radioShowManufacturingDataArchived.Checked || radioShowBoth.Checked)
            {
                quotesInManufacturingDataArchive = await ManufacturingDataArchiveLogic.GetQuotesWithManufacturingDataArchivedAsync(
                    _searchCancellationTokenSource, 
                    inclusionFilters, 
                    exclusionFilters, 
                    _config.FENMEROConnectionString, 
                    _config.CommandTimeOut);
            }
            else
            {
                quotesInManufacturingDataArchive = new List<SalesOrder>();
            }

            List<SalesOrder> quotesInQuoteArchive = null;
            if (radioShowFullyArchived.Checked || radioShowBoth.Checked)
            {
                quotesInQuoteArchive = await ManufacturingDataArchiveLogic.GetQuotesFullyArchivedAsync(
                    _searchCancellationTokenSource, 
                    inclusionFilters, 
                    exclusionFilters, 
                    _config.FENMEROConnectionString, 
                    _config.CommandTimeOut).ConfigureAwait(false);
            }
            else
            {
                quotesInQuoteArchive = new List<SalesOrder>();
            }

            List<ArchivedQuote> quotes = new List<ArchivedQuote>();
            // The two lists are concatenated, not merged. If a quote came back in both lists,
            // "Show both" would give it two rows, one with each flag set.
            quotes.AddRange(quotesInManufacturingDataArchive.Select(q => new ArchivedQuote { SalesOrder = q, IsInManufacturingDataArchive = true }));
            quotes.AddRange(quotesInQuoteArchive.Select(q => new ArchivedQuote { SalesOrder = q, IsInQuoteArchive = true }));
            return quotes;
        }

        /// <summary>
        /// This cancels only the search token. The restore has its own token and is stopped through
        /// the Restore button instead.
        /// </summary>
        private void toolStripButtonStop_Click(object sender, EventArgs e)
        {
            if (this._searchCancellationTokenSource != null)
            {
                this._searchCancellationTokenSource.Cancel();
            }
            this.toolStripButtonStop.Enabled = false;
        }

        private void toolStripButtonClear_Click(object sender, EventArgs e)
        {
            this.txtQuoteNumber.Text = string.Empty;
            this.txtQuoteName.Text = string.Empty;
            this.txtProjectName.Text = string.Empty;
            this.txtClientName.Text = string.Empty;
            // Clearing also restores the default filter choices: the manufacturing-data-only radio
            // button and excluding internal requisitions.
            this.radioShowManufacturingDataArchived.Checked = true;
            this.checkIncludeIntReqs.Checked = false;
        }

        /// <summary>
        /// The Restore button doubles as the Stop button: its caption reads "Stop" while a restore
        /// runs, and that caption is the state checked here.
        /// </summary>
        private async void btnRestore_Click(object sender, EventArgs e)
        {
            // do we need to stop the restore because the button said "Stop"?
            if (this.btnRestore.Text == "Stop")
            {
                if (this._restoreCancellationTokenSource != null)
                {
                    this.btnRestore.Text = "Stopping";
                    // Disabling the button while it reads "Stopping" prevents a second click. The
                    // reset code re-enables it once the loop has exited and the UI is reset.
                    this.SetRestoreEnabled(false);
                    this._restoreCancellationTokenSource.Cancel();
                }
                return;
            }

            // don't need to check if any rows are selected because this button is disabled if that is the case
            string additionalInfo = "";
            // This sequence is lazy and is enumerated twice below, by Where and by Count(). Both
            // passes read the same selected rows because the grid is not changed in between.
            IEnumerable<ArchivedQuote> quotesSelected = this.dgvQuotes.SelectedRows.OfType<DataGridViewRow>().Select(r => r.DataBoundItem).OfType<ArchivedQuote>();

            // look for quotes that are fully archived
            // can only restore quotes with manufacturing data archived, not fully archived
            List<ArchivedQuote> quotesToRestore = quotesSelected.Where(q => q != null && q.IsInManufacturingDataArchive).ToList();
            // For example, 5 selected rows with 2 fully archived give 3 to restore, and the extra
            // note is appended to the messages that follow.
            if (quotesSelected.Count() > quotesToRestore.Count)
            {
                additionalInfo += Environment.NewLine + Environment.NewLine + "You have selected at least one quote that is fully archived. They cannot be restored here, they can only be restored through the restore workflow in BrabeRen.";
            }

            // need at least one quote to restore
            if (!quotesToRestore.Any())
            {
                // This is reached when every selected row is fully archived. The note explaining
                // why is included in the message.
                MessageBox.Show(this, "Must select a quote that has manufacturing data archived." + additionalInfo);
                return;
            }

            // confirm
            DialogResult confirmResult = MessageBox.Show(
                this,
                $"{quotesToRestore.Count} quotes with archived manufacturing data will be restored. This may take some time.{Environment.NewLine}Continue?" + additionalInfo,
                "",
                MessageBoxButtons.OKCancel,
                MessageBoxIcon.Question);
            if (confirmResult != DialogResult.OK)
            {
                return;
            }

            // disable controls
            this._restoreInProgress = true;
            // The button stays enabled with the "Stop" caption, while search and the grid are
            // disabled so the selection and the list cannot change during the restore.
            this.btnRestore.Text = "Stop";
            this.restoreProgressBar.Value = 0;
            this.restoreProgressBar.Visible = true;
            this.labelPortionComplete.Visible = true;
            this.labelRestoringQuote.Visible = true;
            this.toolStripButtonSearch.Enabled = false;
            this.dgvQuotes.Enabled = false;

            try
            {
                // create stored procedure for restoring
                this._restoreCancellationTokenSource = new CancellationTokenSource();
                // The token source is created first so that a Stop click during procedure creation
                // is honoured before the first quote. A failure here skips all restores and is
                // shown by the catch below.
                await this.CreateRestoreStoredProcedureAsync();
                
                // restore quotes
                Progress<(int Count, string SalesOrderNumber)> progress = new Progress<(int Count, string SalesOrderNumber)>(p =>
                {
                    this.restoreProgressBar.Value = p.Count;
                    this.labelPortionComplete.Text = $"{p.Count} / {quotesToRestore.Count}";
                    this.labelRestoringQuote.Text = $"Restoring Quote {p.SalesOrderNumber}";
                });
                // For example, 3 quotes give a maximum of 4, so the bar reads 3 of 4 after the
                // last report and fills only when it is set to the maximum after the loop returns.
                this.restoreProgressBar.Maximum = quotesToRestore.Count + 1; // give it 1 extra so it doesn't show as being done when it is not
                List<(ArchivedQuote ArchivedQuote, Exception Exception)> errors = await this.RestoreQuotesAsync(quotesToRestore, this._restoreCancellationTokenSource.Token, progress);
                this.restoreProgressBar.Value = this.restoreProgressBar.Maximum;
                
                // If the form was closed during the restore, it has already been disposed by
                // FormClosed, so no result dialogs or control resets are attempted.
                if (this.IsDisposed)
                {
                    return;
                }

                // handle results
                if (errors.Count == 1)
                {
                    // A single failure is shown in full in the error dialog before the completion
                    // message.
                    using (ErrorHandler eo = new ErrorHandler(errors[0].Exception))
                    {
                        eo.ShowDialog();
                    }

                    MessageBox.Show(this, $"Restore complete.", "Restore complete");                        
                }
                else if (errors.Count > 1)
                {
                    // Each handler is created and disposed without showing a dialog. The summary
                    // message below points to the log file instead of opening one dialog per
                    // failure.
                    foreach ((ArchivedQuote ArchivedQuote, Exception Exception) t in errors)
                    {
                        using (ErrorHandler eo = new ErrorHandler(t.Exception))
                        {
                            // autolog the error
                        }
                    }

                    MessageBox.Show(
                        this,
                        $"Restore complete.{Environment.NewLine}{Environment.NewLine}{errors.Count} quotes encountered an error. See the Error.log file in the client folder for details.",
                        "Restore complete with errors",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                }
                else
                {
                    MessageBox.Show(this, $"Restore complete.", "Restore complete");
                }
            }
            catch (Exception ex)
            {
                // This catches failures outside the per-quote restores, such as creating the
                // stored procedure. Per-quote errors never reach here because RestoreQuotesAsync
                // collects them.
                using (ErrorHandler eo = new ErrorHandler(ex))
                {
                    eo.ShowDialog();
                }
            }

            // reset
            this.labelPortionComplete.Text = "";
            this.labelRestoringQuote.Text = "";
            this.restoreProgressBar.Visible = false;
            this.labelPortionComplete.Visible = false;
            this.labelRestoringQuote.Visible = false;
            this.toolStripButtonSearch.Enabled = true;
            this.dgvQuotes.Enabled = true;
            this.btnRestore.Text = "Restore";
            this.SetRestoreEnabled(true);
            // The flag is cleared only after the UI reset, so closing the form before this point
            // still prompts for confirmation.
            this._restoreInProgress = false;

            // re-run the search and archive summary
            Task searchTask = RunSearchAsync();
            Task summaryTask = LoadSummaryDataAsync();
            // The search and the summary run concurrently so that the grid and the counts both
            // reflect the quotes just restored.
            await Task.WhenAll(new Task[] { searchTask, summaryTask }).ConfigureAwait(false);
        }

        private async Task CreateRestoreStoredProcedureAsync()
        {
            try
            {
                // The procedure is built from both connection strings and the archive database and
                // linked-server names, and must exist before any
                // RestoreManufacturingDataForQuoteAsync call.
                await ManufacturingDataArchiveLogic.CreateRestoreManufacturingDataStoredProcedure(
                    _config.FENMEROConnectionString, 
                    _config.ArchiveConnectionString, 
                    _config.ArchiveFENMERODatabaseName, 
                    _config.ArchiveLinkedServerName).ConfigureAwait(false);
            }
            catch (Exception ex)
            {
                // The wrapping message tells the user the failure came from procedure creation and
                // not from restoring a particular quote.
                throw new Exception("Problem creating stored procedure to restore data. See inner exception.", ex);
            }
        }

        private async Task<List<(ArchivedQuote ArchivedQuote, Exception Exception)>> RestoreQuotesAsync(
            List<ArchivedQuote> quotesToRestore, 
            CancellationToken cancellationToken, 
            IProgress<(int Count, string SalesOrderNumber)> progress)
        {
            // Only failures are recorded. An empty list means every quote that was attempted
            // succeeded, not that every selected quote was restored, since cancellation can end
            // the loop early.
            List<(ArchivedQuote ArchivedQuote, Exception Exception)> results = new List<(ArchivedQuote ArchivedQuote, Exception Exception)>();
            int count = 0;
            // This guards against restoring the same QuoteID twice if several selected rows share
            // it.
            HashSet<Guid> quoteIdsRestored = new HashSet<Guid>();

            foreach (ArchivedQuote quote in quotesToRestore)
            {
                // Cancellation and disposal are checked only between quotes, so a quote already
                // being restored runs to completion.
                if (this.IsDisposed || cancellationToken.IsCancellationRequested)
                {
                    break;
                }

                // The count advances even for a skipped duplicate, so the progress label still
                // ends at the number of selected quotes.
                progress.Report((++count, quote.SalesOrderNumber));
                if (quoteIdsRestored.Add(quote.SalesOrder.QuoteID))
                {
                    try
                    {
                        // When no user is set, Guid.Empty is passed for both the user and the
                        // machine instead of failing.
                        await ManufacturingDataArchiveLogic.RestoreManufacturingDataForQuoteAsync(
                            quote.SalesOrder.QuoteID, 
                            quote.SalesOrderNumber,
                            this._dataAccess.User?.UserID ?? Guid.Empty,
                            this._dataAccess.User?.MachineID ?? Guid.Empty,
                            _config.FENMEROConnectionString, 
                            _config.CommandTimeOut).ConfigureAwait(false);
                    }
                    catch (Exception ex)
                    {
                        // Catching per quote lets the loop continue, so one failure does not stop
                        // the remaining restores.
                        results.Add((quote, ex));
                    }
                }
            }

            return results;
        }

        private void SetRestoreEnabled(bool enable)
        {
            // The button is enabled only when the caller asks for it and the user has the restore
            // permission.
            this.btnRestore.Enabled = enable && this._canRestore;
        }

        private void dgvQuotes_SelectionChanged(object sender, EventArgs e)
        {
            // With FullRowSelect, the selected row count equals the number of selected quotes
            // shown in the Selected label.
            int count = this.dgvQuotes.SelectedRows.Count;
            this.labelSelectedValue.Text = count.ToString("N0", CultureInfo.InvariantCulture);
        }

        private void dgvQuotes_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // clicking on any column other than quote number
            DataGridViewColumn clickedColumn = this.dgvQuotes.Columns[e.ColumnIndex];
            // Only the quote-number column has Programmatic sort mode and a custom sort. Clicking
            // any other column only clears this column's glyph, so the next quote-number click
            // sorts ascending.
            if (clickedColumn != this.colQuoteNumber)
            {
                this.colQuoteNumber.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None;
                return;
            }

            // clicking on quote number column, do custom sort
            this.dgvQuotes.DataSource = null;

            // determine which way to sort it, toggle between options (Ascending will be cycle through 0)
            bool descending = clickedColumn.HeaderCell.SortGlyphDirection == System.Windows.Forms.SortOrder.Ascending;
            // Sorting works on _quotes, not on the grid, because the order comes from
            // SalesOrder.CompareQuoteNumbers and not from plain string comparison.
            this._quotes.Sort(new QuoteNumberComparer(descending));

            this._quotesBindingSource = new SortableBindingList<ArchivedQuote>();
            this._quotes.ForEach(ai => { this._quotesBindingSource.Add(ai); });

            // performance improvements
            this.dgvQuotes.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvQuotes.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;

            this.dgvQuotes.DataSource = this._quotesBindingSource;

            this.dgvQuotes.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvQuotes.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing;
            clickedColumn.HeaderCell.SortGlyphDirection = descending ? System.Windows.Forms.SortOrder.Descending : System.Windows.Forms.SortOrder.Ascending;
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private async void FormDataArchive_Shown(object sender, EventArgs e)
        {
            // load summary data on display
            await LoadSummaryDataAsync().ConfigureAwait(false);
        }

        /// <summary>
        /// Cancelling a running restore is allowed only after the user confirms. Answering Cancel
        /// keeps the form open and the restore running.
        /// </summary>
        private void FormDataArchive_FormClosing(object sender, FormClosingEventArgs e)
        {
            // make sure a restore is not running
            if (this._restoreInProgress)
            {
                DialogResult restoreInProgressResult = MessageBox.Show(
                    this, 
                    "Restore is in progress, are you sure you want to close and stop the restore?",
                    "Restore in progress",
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Warning);
                if (restoreInProgressResult != DialogResult.OK)
                {
                    e.Cancel = true;
                    return;
                }
            }

            // Both tokens are cancelled so that pending search and restore work sees the request.
            // The loops also check IsDisposed, because FormClosed disposes the form.
            if (this._searchCancellationTokenSource != null)
            {
                this._searchCancellationTokenSource.Cancel();
            }

            if (this._restoreCancellationTokenSource != null)
            {
                this._restoreCancellationTokenSource.Cancel();
            }
        }

        private void FormDataArchive_FormClosed(object sender, FormClosedEventArgs e)
        {
            // The form disposes itself on close, which is why the async paths check IsDisposed
            // before using their results.
            this.Dispose();
        }

        /// <summary>
        /// Row object for the grid. Its property names match the DataPropertyName values of the
        /// designer columns, and the text properties read straight from SalesOrder.
        /// </summary>
        private class ArchivedQuote
        {
            public SalesOrder SalesOrder { get; set; }
            public string SalesOrderNumber => this.SalesOrder.SalesOrderNumber;
            public string QuoteName => this.SalesOrder.QuoteName;
            public string ProjectName => this.SalesOrder.ProjectName;
            public string ClientName => this.SalesOrder.ClientName;
            public bool IsInManufacturingDataArchive { get; set; }
            public string ManufacturingDataArchived {
                get
                {
                    // The flag is shown as "X" or as an empty cell, which the designer centres in
                    // its column.
                    return this.IsInManufacturingDataArchive ? "X" : "";
                }
            }
            public bool IsInQuoteArchive { get; set; }
            public string QuoteArchived {
                get
                {
                    return this.IsInQuoteArchive ? "X" : "";
                }
            }
        }

        /// <summary>
        /// Orders quotes by SalesOrder.CompareQuoteNumbers applied to SalesOrderNumber, with the
        /// direction fixed when the comparer is created.
        /// </summary>
        private class QuoteNumberComparer : IComparer<ArchivedQuote>
        {
            private bool _descending;

            public QuoteNumberComparer(bool descending)
            {
                this._descending = descending;
            }

            public int Compare(ArchivedQuote x, ArchivedQuote y)
            {
                return SalesOrder.CompareQuoteNumbers(x.SalesOrderNumber, y.SalesOrderNumber, this._descending);
            }
        }
    }
}
