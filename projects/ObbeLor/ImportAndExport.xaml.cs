/*
 * Lets a user export client discount records to a CSV file and hand a chosen CSV file to an import
 * dialog. On Export, a save path is picked, the filter controls are turned into an
 * ExportDiscountFilters, and only if no date text fails to parse does a BackgroundWorker start.
 * Its DoWork queries the rows through CustomRemoteDataAccess and writes the CSV, and
 * RunWorkerCompleted re-enables the buttons and reports the outcome. The Filter and ExportFilePath
 * fields are set on the UI thread before RunWorkerAsync and read by DoWork. For import, Browse
 * fills the path box and Import opens ImportDetails modally with that path.
 */
using GarbeLia;
using PrineDex;
using System;
using System.Data;
using System.Text;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using System.Data.SqlClient;
using Microsoft.Win32;

namespace ObbeLor
{
    /// <summary>
    /// Interaction logic for ImportAndExport.xaml
    /// </summary>
    public partial class ImportAndExport : Window
    {
        #region Properties
        /// <summary>
        /// Created once in the constructor; DoWork runs on a pool thread, while RunWorkerCompleted
        /// is raised back on the UI thread that started it.
        /// </summary>
        private BackgroundWorker oBackWorkerExport;
        /// <summary>
        /// Never read here except to pass it unchanged to ImportDetails; m_bAllowClearLog likewise
        /// goes only to ImportDetailsViewLog.
        /// </summary>
        private bool m_bAllowDelete { get; set; }
        private bool m_bAllowClearLog { get; set; }
        /// <summary>
        /// Replaced with a new instance by GetExportDiscountFilters on every Export click, then
        /// read by DoWork on the worker thread.
        /// </summary>
        private ExportDiscountFilters Filter;
        /// <summary>
        /// Set from the save dialog before the worker starts, used by DoWork to open the output
        /// file, and reset to empty once the run completes.
        /// </summary>
        private string ExportFilePath { get; set; }
        /// <summary>
        /// Used for the export query and passed to ImportDetails; m_gUserID is only passed to
        /// ImportDetails.
        /// </summary>
        private string m_sConnectionString;
        private Guid m_gUserID;
        #endregion Properties

        #region Construction
        public ImportAndExport(string connectionString, Guid userID, bool allowDelete, bool allowClearLog)
        {
            // Must run before InitPriceMethods, which fills cbPriceMethod created here.
            InitializeComponent();
            this.m_sConnectionString = connectionString;
            this.m_gUserID = userID;
            this.m_bAllowDelete = allowDelete;
            this.m_bAllowClearLog = allowClearLog;

            // The field is always null in a new instance, so this block runs on every
            // construction.
            if (this.oBackWorkerExport == null)
            {
                // Init the Back Worker for Export
                this.oBackWorkerExport = new BackgroundWorker();
                // Without this, CancelAsync in btnCancelExport_Click would throw
                // InvalidOperationException.
                this.oBackWorkerExport.WorkerSupportsCancellation = true;
                this.oBackWorkerExport.DoWork += new DoWorkEventHandler(this.BackWorkerExport_DoWork);
                this.oBackWorkerExport.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.BackWorkerExport_RunWorkerCompleted);
            }

            this.InitPriceMethods();
        }

        #endregion

        #region Events
        private void btnCancelExport_Click(object sender, RoutedEventArgs e)
        {
            // Only raises CancellationPending; DoWork polls it after the query, before each row
            // and before writing, so a cancel during the query takes effect only after the query
            // returns.
            this.oBackWorkerExport.CancelAsync();
        }

        private void btnExport_Click(object sender, RoutedEventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Filter = "CSV Files (*.CSV)|*.csv";
            if (dlg.ShowDialog() == true)
            {
                // Buttons are swapped before validation so a second export cannot start while the
                // worker is busy, where RunWorkerAsync would throw; they are swapped back if
                // validation fails.
                btnCancelExport.IsEnabled = true;
                btnExport.IsEnabled = false;
                ExportFilePath = dlg.FileName;
                // A non-empty result holds one line per date text that failed to parse, and the
                // worker is not started.
                string sValidate = this.GetExportDiscountFilters(ref this.Filter);
                if (string.IsNullOrEmpty(sValidate))
                {
                    this.oBackWorkerExport.RunWorkerAsync();
                }
                else
                {
                    btnCancelExport.IsEnabled = false;
                    btnExport.IsEnabled = true;
                    MessageBox.Show(sValidate);
                }
            }
        }

        private void chkCustom_CheckedChange(object sender, RoutedEventArgs e)
        {
            // IsChecked is a nullable bool, so null is treated as unchecked.
            if (chkCustom.IsChecked != null && chkCustom.IsChecked == true)
            {
                this.tbStartDate.Visibility = System.Windows.Visibility.Visible;
                this.tbEndDate.Visibility = System.Windows.Visibility.Visible;
                this.spStartDate.Visibility = System.Windows.Visibility.Visible;
                this.spEndDate.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.tbStartDate.Visibility = System.Windows.Visibility.Collapsed;
                this.tbEndDate.Visibility = System.Windows.Visibility.Collapsed;
                this.spStartDate.Visibility = System.Windows.Visibility.Collapsed;
                this.spEndDate.Visibility = System.Windows.Visibility.Collapsed;

                // Emptying the date boxes means GetExportDiscountFilters leaves every date bound
                // unset once Custom is unchecked.
                this.txtStartDate1.Text = string.Empty;
                this.txtStartDate2.Text = string.Empty;
                this.txtEndDate1.Text = string.Empty;
                this.txtEndDate2.Text = string.Empty;
            }
        }

        private void BackWorkerExport_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            btnCancelExport.IsEnabled = false;
            btnExport.IsEnabled = true;
            ExportFilePath = string.Empty;

            // DoWork also sets Cancel when the query returns no rows, so this one message covers
            // both an empty result and a user cancel.
            if (e.Cancelled)
            {
                MessageBox.Show("There is no discount to export for current filters or the user canceled.");
            }
            else if (e.Error != null)
            {
                // Any exception thrown in DoWork, from the query, Enum.Parse or the file write,
                // arrives here instead of crashing the worker.
                MessageBox.Show(e.Error.Message + Environment.NewLine + e.Error.StackTrace);
            }
            else
            {
                MessageBox.Show("Discounts Export Success!");
            }
        }

        private void BackWorkerExport_DoWork(object sender, DoWorkEventArgs e)
        {
            // The query runs before any cancellation check, so it cannot be interrupted.
            DataTable dtDiscounts = GarbeLia.CustomRemoteDataAccess.GetExportClientDiscountEffectiveDates(this.Filter, this.m_sConnectionString);

            BackgroundWorker worker = sender as BackgroundWorker;
            // Zero rows end the run as cancelled before the StreamWriter is created, so no file is
            // written or overwritten.
            if (worker.CancellationPending || dtDiscounts.Rows.Count == 0)
            {
                e.Cancel = true;
                return;
            }

            StringBuilder sbCSV = new StringBuilder();

            // Ten header columns, matching the ten values written per row below.
            sbCSV.AppendLine("ClientName,ClientNumber,Description,BackOffice, PriceMethod,DiscountName,StartDate,EndDate,Value,Delete");
            string sClientNumber;
            string sClientName;
            string sDescription;
            string sBackOffice;
            string sPriceMethod;
            string sDiscountName;
            string sStartDate;
            string sEndDate;
            string sValue;

            foreach (DataRowView row in dtDiscounts.DefaultView)
            {
                if (worker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                // Fields are written without quotes, so commas in free text are turned into
                // periods to keep columns aligned, e.g. "Smith, Inc" becomes "Smith. Inc";
                // IntegrationID and BackOffice are written as they are.
                sClientName = row["ClientName"].ToString().Replace(",", ".");
                sClientNumber = row["IntegrationID"].ToString();
                sDescription = row["Description"].ToString().Replace(",", ".");
                sBackOffice = row["BackOffice"].ToString();
                sPriceMethod = string.Empty;
                PriceMethods PriceMethod = PriceMethods.None;
                // Enum.Parse accepts a member name or a numeric string and throws on unknown text,
                // which fails the whole export through e.Error; None is written as an empty cell.
                if (row["PriceMethod"] != DBNull.Value && !string.IsNullOrEmpty(row["PriceMethod"].ToString()))
                {
                    PriceMethod = (PriceMethods)Enum.Parse(typeof(PriceMethods), row["PriceMethod"].ToString());
                    if (PriceMethod != PriceMethods.None)
                    {
                        sPriceMethod = PriceMethod.ToString();
                    }
                }

                sDiscountName = row["DiscountName"].ToString().Replace(",", ".");
                sStartDate = string.Empty;
                sEndDate = string.Empty;
                sValue = string.Empty;

                if (row["StartDate"] != DBNull.Value)
                {
                    // "M/dd/yyyy" gives a month without a leading zero, a two-digit day and a
                    // four-digit year, and "/" is replaced by the current culture's date
                    // separator.
                    sStartDate = Convert.ToDateTime(row["StartDate"]).ToString("M/dd/yyyy");
                }
                if (row["EndDate"] != DBNull.Value)
                {
                    sEndDate = Convert.ToDateTime(row["EndDate"]).ToString("M/dd/yyyy");
                }

                if (row["Value"] != DBNull.Value)
                {
                    // Value takes precedence over DiscountPercent; either is rounded to four
                    // places with halves away from zero, e.g. 12.34565 becomes 12.3457. If both
                    // are null the cell stays empty.
                    sValue = Math.Round(Convert.ToDecimal(row["Value"]), 4, MidpointRounding.AwayFromZero).ToString();
                }
                else if (row["DiscountPercent"] != DBNull.Value)
                {
                    sValue = Math.Round(Convert.ToDecimal(row["DiscountPercent"]), 4, MidpointRounding.AwayFromZero).ToString();
                }

                // The client number is prefixed, e.g. IntegrationID 1042 becomes "Client:1042",
                // and the Delete column is always 0.
                string csvRow = string.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8},0",
                               sClientName, "Client:"+sClientNumber, sDescription, sBackOffice, sPriceMethod, sDiscountName, sStartDate, sEndDate, sValue);
                sbCSV.AppendLine(csvRow);
            }

            // Catches a cancel requested during the last row so the file is not written.
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            // Creates the file or overwrites an existing one, writing the whole buffered CSV at
            // once.
            using (StreamWriter swOutputFile = new StreamWriter(this.ExportFilePath))
            {
                swOutputFile.Write(sbCSV.ToString());
                swOutputFile.Flush();
            }
        }

        private string GetExportDiscountFilters(ref ExportDiscountFilters filter)
        {
            // Errors are collected rather than returned early so all bad dates are reported
            // together; each failing box calls Focus, so the last failing one keeps focus.
            StringBuilder sbErrors = new StringBuilder();
            // A fresh instance ensures values from a previous export do not carry over when a box
            // is now empty.
            filter = new ExportDiscountFilters();
            if (!string.IsNullOrEmpty(this.txtClientName.Text))
            {
                filter.ClientName = this.txtClientName.Text;
            }
            if (!string.IsNullOrEmpty(this.txtClientNumber.Text))
            {
                filter.ClientNumber = this.txtClientNumber.Text;
            }
            if (!string.IsNullOrEmpty(this.txtDiscountName.Text))
            {
                filter.DiscountName = this.txtDiscountName.Text;
            }
            if (!string.IsNullOrEmpty(this.txtDescription.Text))
            {
                filter.Description = this.txtDescription.Text;
            }
            if (!string.IsNullOrEmpty(this.txtBackOffice.Text))
            {
                filter.BackOffice = this.txtBackOffice.Text;
            }
            // Index 0 holds the empty entry added for PriceMethods.None, so selecting it leaves
            // the price method filter unset.
            if (this.cbPriceMethod.SelectedIndex > 0)
            {
                filter.PriceMethod = (PriceMethods)Enum.Parse(typeof(PriceMethods), this.cbPriceMethod.SelectedItem.ToString());
            }

            // The four flags are copied whether or not any date text is given.
            filter.Inactive = this.chkInactive.IsChecked.Value;
            filter.Current = this.chkCurrent.IsChecked.Value;
            filter.Future = this.chkFuture.IsChecked.Value;
            filter.Custom = this.chkCustom.IsChecked.Value;

            // Each date box is optional; an empty box leaves that bound at its default.
            DateTime dTemp = DateTime.MinValue;
            if (!string.IsNullOrEmpty(this.txtStartDate1.Text))
            {
                if (DateTime.TryParse(this.txtStartDate1.Text, out dTemp))
                {
                    filter.StartDate1 = dTemp;
                }
                else
                {
                    txtStartDate1.Focus();
                    sbErrors.AppendLine("Input a correct date format for start date please.");
                }
            }
            if (!string.IsNullOrEmpty(this.txtStartDate2.Text))
            {
                dTemp = DateTime.MinValue;
                if (DateTime.TryParse(this.txtStartDate2.Text, out dTemp))
                {
                    filter.StartDate2 = dTemp;
                    // StartDate2 is an upper bound, moved to one second before the next midnight
                    // so the whole day counts, e.g. a date parsed as midnight becomes 23:59:59
                    // that day; a typed time is shifted forward by the same amount.
                    filter.StartDate2 = filter.StartDate2.AddDays(1).AddSeconds(-1);
                }
                else
                {
                    txtStartDate2.Focus();
                    sbErrors.AppendLine("Input a correct date format for start date please.");
                }
            }

            if (!string.IsNullOrEmpty(this.txtEndDate1.Text))
            {
                dTemp = DateTime.MinValue;
                if (DateTime.TryParse(this.txtEndDate1.Text, out dTemp))
                {
                    filter.EndDate1 = dTemp;
                }
                else
                {
                    txtEndDate1.Focus();
                    sbErrors.AppendLine("Input a correct date format for end date please.");
                }
            }
            if (!string.IsNullOrEmpty(this.txtEndDate2.Text))
            {
                dTemp = DateTime.MinValue;
                if (DateTime.TryParse(this.txtEndDate2.Text, out dTemp))
                {
                    filter.EndDate2 = dTemp;
                    // Same end-of-day extension as StartDate2, applied to the upper end-date
                    // bound.
                    filter.EndDate2 = filter.EndDate2.AddDays(1).AddSeconds(-1);
                }
                else
                {
                    txtEndDate2.Focus();
                    sbErrors.AppendLine("Input a correct date format for end date please.");
                }
            }

            return sbErrors.ToString();
        }

        private void InitPriceMethods()
        {
            foreach (PriceMethods method in Enum.GetValues(typeof(PriceMethods)))
            {
                if (method == PriceMethods.None)
                {
                    // None is shown as an empty entry so that it sits at index 0 and acts as "no
                    // filter".
                    this.cbPriceMethod.Items.Add(string.Empty);
                }
                else
                {
                    // Items follow the order Enum.GetValues returns, which is by underlying value,
                    // and hold member names so Enum.Parse in GetExportDiscountFilters can read
                    // them back.
                    this.cbPriceMethod.Items.Add(method.ToString());
                }
            }

            this.cbPriceMethod.SelectedIndex = 0;
        }
        #endregion

        #region Import
        private void btnBrowse_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "CSV Files (*.CSV)|*.csv";
            if (dlg.ShowDialog() == true)
            {
                // Only fills the box; nothing is read until Import is clicked.
                this.txtFilePath.Text = dlg.FileName;
            }
        }

        private void btnImport_Click(object sender, RoutedEventArgs e)
        {
            // An empty path does nothing and shows no message.
            if (!string.IsNullOrEmpty(this.txtFilePath.Text))
            {
                ImportDetails dlgImportDetails = new ImportDetails(this.m_sConnectionString, this.m_gUserID, this.m_bAllowDelete, this.txtFilePath.Text);
                dlgImportDetails.Owner = this;
                // Blocks until the dialog closes, after which the path is cleared whatever the
                // dialog did.
                dlgImportDetails.ShowDialog();

                this.Clear();
            }
        }

        private void btnCancelImport_Click(object sender, RoutedEventArgs e)
        {
            this.Clear();
        }

        private void btnViewLog_Click(object sender, RoutedEventArgs e)
        {
            // Only the clear-log permission is passed on.
            ImportDetailsViewLog dlgImportDetailsView = new ImportDetailsViewLog(m_bAllowClearLog);
            dlgImportDetailsView.Owner = this;
            dlgImportDetailsView.ShowDialog();
        }

        private void Clear()
        {
            // Shared by Import and Cancel so both leave the path box empty.
            this.txtFilePath.Text = string.Empty;
        }
        #endregion
    }
}
