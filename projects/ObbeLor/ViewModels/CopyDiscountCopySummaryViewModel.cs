/*
 * Runs the copy step: when the step loads, a BackgroundWorker copies every selected discount to
 * every selected client, and when it finishes it sets Done on the shared CopyDiscountsInfo. Two
 * buffers grow during the run. m_sbCopyStatus holds the readable progress text, which is
 * republished through CopyStatus after each stage. m_sbResults holds one comma-separated row per
 * discount and client, and SaveResults writes it to a file the user picks. CopyDiscountToCustomer
 * does the per-discount work: it reads the target client's existing record and date ranges, merges
 * them into the cloned discount, trims overlapping ranges and saves.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.IO;
using System.Windows;

using Microsoft.Win32;

using TormeVex;
using TormeVex.WPF;

using GarbeLia;

using PrineDex;

namespace ObbeLor.ViewModels
{
    internal class CopyDiscountCopySummaryViewModel : ACopyDiscountViewModelBase
    {
        #region Events and Handlers

        /// <summary>
        /// Runs after DoWork ends. Setting Done and asking WPF to re-query CanExecute lets command
        /// bindings that depend on Done update at once, instead of waiting for the next input
        /// event.
        /// </summary>
        private void backgroundWorker_Completed(object sender, RunWorkerCompletedEventArgs e)
        {
            m_oCopyDiscountsInfo.Done = true;
            System.Windows.Input.CommandManager.InvalidateRequerySuggested();
        }

        private void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = (BackgroundWorker)sender;
            if (e.Cancel == false)
            {
                if ((worker == null) || (worker.CancellationPending == false))
                {
                    // The outer loop runs once per target client. The error collections and the
                    // count are created inside it, so each client's summary reports only that
                    // client's results.
                    foreach (AlveVioClient client in m_oCopyDiscountsInfo.SelectedClients)
                    {
                        // Each append is followed by assigning CopyStatus, so the bound status
                        // text refreshes while the run progresses rather than only at the end.
                        m_sbCopyStatus.AppendLine(string.Format("Copy for <{0} - {1}>", client.ClientName, client.ClientNumber));
                        this.CopyStatus = m_sbCopyStatus.ToString();

                        // errors holds discounts for which CopyDiscountToCustomer returned false.
                        // errorsWithReasons holds discounts whose copy threw, keyed by the
                        // discount, with the exception message as the value. Each discount is
                        // visited once per client and the dictionary is new for each client, so a
                        // key cannot repeat.
                        List<ClientCompanyDiscount> errors = new List<ClientCompanyDiscount>();
                        Dictionary<ClientCompanyDiscount, string> errorsWithReasons = new Dictionary<ClientCompanyDiscount, string>();
                        int count = 0;
                        foreach (SelectableItemWrapper<ClientCompanyDiscount> item in m_oCopyDiscountsInfo.SelectableDiscounts)
                        {
                            // The try sits inside the loop, so an exception on one discount is
                            // recorded as a failure row and the remaining discounts and clients
                            // still run.
                            try
                            {
                                if (item.IsSelected)
                                {
                                    count++;
                                    // Each client gets its own clone of the selected discount. Its
                                    // effective dates are re-pointed at the target client before
                                    // CopyDiscountToCustomer merges and saves them.
                                    ClientCompanyDiscount copyDiscount = item.Item.Clone();
                                    foreach ( ClientDiscountEffectiveDate ed in copyDiscount.EffectiveDates )
                                    {
                                        ed.ClientID = client.ClientID;
                                    }

                                    if (CopyDiscountToCustomer(copyDiscount, client) == false)
                                    {
                                        errors.Add(item.Item);
                                        // Builds a CSV row of client name, client number, discount
                                        // name, outcome and reason. Commas inside values are
                                        // replaced with spaces so the row keeps its columns.
                                        // Success rows have four columns and failure rows have
                                        // five.
                                        m_sbResults.AppendLine(string.Format("{0},{1},{2},{3},{4}",
                                                                                         client.ClientName.Replace(',', ' '),
                                                                                         client.ClientNumber.Replace(',', ' '),
                                                                                         item.Item.SelectedDiscount.DiscountName.Replace(',', ' '),
                                                                                         "Fail",
                                                                                         "Effective date range start and end date values failed validation on target customer."));
                                    }
                                    else
                                    {
                                        m_sbResults.AppendLine(string.Format("{0},{1},{2},{3}",
                                                                                         client.ClientName.Replace(',', ' '),
                                                                                         client.ClientNumber.Replace(',', ' '),
                                                                                         item.Item.SelectedDiscount.DiscountName.Replace(',', ' '),
                                                                                         "Succeed"));

                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                errorsWithReasons.Add(item.Item, ex.Message);
                                m_sbResults.AppendLine(string.Format("{0},{1},{2},{3},{4}",
                                                                                 client.ClientName.Replace(',', ' '),
                                                                                 client.ClientNumber.Replace(',', ' '),
                                                                                 item.Item.SelectedDiscount.DiscountName.Replace(',', ' '),
                                                                                 "Fail",
                                                                                 ex.Message.Replace(',', ' ')));

                            }
                        }

                        // The copied total is the number of selected discounts minus both kinds of
                        // failure. For example, 5 selected discounts with 1 exception report "4
                        // discounts copied" and then "completed with 1 error".
                        m_sbCopyStatus.AppendLine(string.Format("2.) Copy complete. {0} discounts copied.", count - errors.Count - errorsWithReasons.Count));
                        this.CopyStatus = m_sbCopyStatus.ToString();
                        if ((errors.Count == 0) && errorsWithReasons.Count == 0)
                        {
                            m_sbCopyStatus.AppendLine("3.) Copy succeeded.");
                            m_sbCopyStatus.AppendLine("4.) Current discount date range successfully updated.");
                            this.CopyStatus = m_sbCopyStatus.ToString();
                        }

                        else
                        {
                            m_sbCopyStatus.AppendLine(string.Format("3.) Copy completed with {0} error.", (errors.Count + errorsWithReasons.Count).ToString()));
                            this.CopyStatus = m_sbCopyStatus.ToString();
                            m_sbCopyStatus.AppendLine("Error:");
                            foreach (ClientCompanyDiscount error in errors)
                            {
                                m_sbCopyStatus.AppendLine(string.Format("{0} could not be copied. Effective date range start and end date values failed validation on target customer.", error.SelectedDiscount.DiscountName));
                            }

                            foreach (ClientCompanyDiscount error in errorsWithReasons.Keys )
                            {
                                m_sbCopyStatus.AppendLine(string.Format("{0} could not be copied. {1}.", error.SelectedDiscount.DiscountName, errorsWithReasons[error]));
                            }

                            this.CopyStatus = m_sbCopyStatus.ToString();
                        }

                        // The blank line separates one client's block from the next in the status
                        // text.
                        m_sbCopyStatus.AppendLine();
                    }
                }

            }
        }

        #endregion //Events and Handlers

        #region Member Vars

        /// <summary>
        /// Its handlers are attached in the constructor, and the worker is started by LoadStep.
        /// </summary>
        private BackgroundWorker m_oBackGroundWorker = new BackgroundWorker();
        private StringBuilder m_sbCopyStatus = new StringBuilder();
        /// <summary>
        /// Collects the CSV rows across all clients for SaveResults. No header row is written.
        /// </summary>
        private StringBuilder m_sbResults = new StringBuilder();

        #endregion // Member Vars

        private string m_sCopyStatus;

        #region Constructor

        /// <summary>
        /// The worker handlers are attached here, so they are in place before LoadStep can start
        /// the worker.
        /// </summary>
        public CopyDiscountCopySummaryViewModel(CopyDiscountsInfo copyDiscountInfo)
        {
            m_oCopyDiscountsInfo = copyDiscountInfo;
            m_sConnectionString = copyDiscountInfo.ConnectionString;
            m_gUserID = copyDiscountInfo.UserID;
            m_oBackGroundWorker.DoWork += backgroundWorker_DoWork;
            m_oBackGroundWorker.RunWorkerCompleted += backgroundWorker_Completed;
            m_sbCopyStatus.Clear();
            m_sbResults.Clear();
        }

        #endregion // Constructor

        #region Public Overrides

        /// <summary>
        /// Returning false keeps the host from moving on from this step.
        /// </summary>
        public override bool IsValidToAdvance()
        {
            return false;
        }

        public override void LoadStep()
        {
            base.LoadStep();
            // Starts the copy on a background thread. RunWorkerAsync throws
            // InvalidOperationException while the worker is busy, so LoadStep must not run again
            // before the copy completes. After this, only the Save Results and Close buttons stay
            // visible.
            m_oBackGroundWorker.RunWorkerAsync();
            this.SelectCustomerVisibility = Visibility.Collapsed;
            this.CancelVisibility = Visibility.Collapsed;
            this.BackVisibility = Visibility.Collapsed;
            this.CopyDiscountsVisibility = Visibility.Collapsed;
            this.SaveResultsVisibility = Visibility.Visible;
            this.CloseVisibility = Visibility.Visible;
        }

        #endregion // Public Overrides

        #region Public Method

        /// <summary>
        /// Writes the accumulated CSV rows to a file the user chooses. If the dialog is cancelled,
        /// nothing is written.
        /// </summary>
        public void SaveResults()
        {
            // save the current directory so it can be restored afterwards
            string currentPath = System.IO.Directory.GetCurrentDirectory();

            SaveFileDialog saveFileDialog = new SaveFileDialog();

            // Set filter for file extension and default file extension
            saveFileDialog.Filter = "CSV files (*.csv)|*.csv";
            // FilterIndex is 1-based, so this selects the single CSV filter.
            saveFileDialog.FilterIndex = 1;

            saveFileDialog.OverwritePrompt = true;

            // Launch SaveFileDialog by calling ShowDialog method
            Nullable<Boolean> result = saveFileDialog.ShowDialog();
            // ShowDialog returns a nullable bool, and only an explicit true leads to the write.
            if (result == true)
            {
                File.WriteAllText(saveFileDialog.FileName, m_sbResults.ToString());
                System.IO.Directory.SetCurrentDirectory(currentPath);
            }
        }

        #endregion // Public Method

        #region Public Properties

        public override string Header
        {
            get
            {
                return "Copy Summary";
            }
        }

        public override string Title
        {
            get
            {
                return "The selected discounts and effective date ranges will be copied to the selected customers. The status is displayed below.";
            }
        }

        /// <summary>
        /// The setter raises PropertyChanged on every assignment, including repeated text. The
        /// worker assigns it many times during a run.
        /// </summary>
        public string CopyStatus
        {
            get
            {
                return m_sCopyStatus;
            }
            set
            {
                m_sCopyStatus = value;
                OnPropertyChanged("CopyStatus");
            }
        }

        #endregion // Public Properties

        #region Private Method

        /// <summary>
        /// Copy this discount to the selected customer.
        /// </summary>
        /// <param name="discount"></param>
        /// <param name="client"></param>
        /// <returns></returns>
        private bool CopyDiscountToCustomer(ClientCompanyDiscount discount, AlveVioClient client)
        {
            // DoWork treats false as a date-range validation failure and true as success.
            bool bFlag = true;

            // Reads the target client's existing record for the same discount ID. A null result
            // means the target does not have this discount yet.
            ClientDiscountDetail clientDiscount = CustomRemoteDataAccess.GetClientDiscount(client.ClientID, discount.SelectedDiscount.DiscountID, this.m_sConnectionString);


            // When the copy has no current effective date, its own ranges are dropped. The saved
            // discount then holds only the target's existing ranges merged in below, if there are
            // any.
            if (discount.CurrentClientDiscountEffectiveDate == null)
            {
                discount.EffectiveDates.Clear();
            }

            if (clientDiscount == null)
            {
                // Creates a fresh record for a target that lacks the discount, with a percent of 0
                // and the target's client ID.
                clientDiscount = new ClientCompanyDiscount();
                clientDiscount.DiscountPercent = 0;
                clientDiscount.ClientID = client.ClientID;
            }

            else
            {
                // The target's existing ranges are attached to its record and merged into the
                // copy.
                ObservableCollection<ClientDiscountEffectiveDate> ediscounts = CustomRemoteDataAccess.GetClientDiscountEffecitveDates(client.ClientID, discount.SelectedDiscount.DiscountID, this.m_sConnectionString);
                clientDiscount.EffectiveDates = ediscounts;
                if (ediscounts.Count > 0)
                {
                    foreach ( ClientDiscountEffectiveDate ed in ediscounts )
                    {
                        // A target range is added only if no copied range has the same start and
                        // end; for a matching pair, the copied range is kept. For example, copied
                        // days 1–30 with target days 1–30 and 31–60 gives the copied 1–30 plus the
                        // target's 31–60.
                        bool bNew = true;
                        if (discount.EffectiveDates.Count > 0)
                        {
                            foreach (ClientDiscountEffectiveDate discount_ed in discount.EffectiveDates)
                            {
                                if ((discount_ed.StartDate == ed.StartDate) && (discount_ed.EndDate == ed.EndDate))
                                {
                                    bNew = false;
                                }
                            }
                        }

                        if (bNew)
                        {
                            discount.EffectiveDates.Add(ed);
                        }
                    }
                    if (discount.CurrentClientDiscountEffectiveDate != null)
                    {
                        // Works on a list sorted by start date. Each range whose end reaches the
                        // start of a later range is cut to end the day before that start.
                        List<ClientDiscountEffectiveDate> dates = discount.EffectiveDates.OrderBy(d => d.StartDate).ToList();
                        for (int index = 0; index < dates.Count; index++)
                        {
                            var currentDate = dates[index];
                            var currentEnd = currentDate.EndDate;

                            for (int j = index + 1; j < dates.Count; j++)
                            {
                                var checkDate = dates[j];
                                var checkStart = checkDate.StartDate;

                                // Because the list is sorted, a range that overlaps any later
                                // range also overlaps the one right after it, so the first hit is
                                // the nearest next range. For example, days 1–90 followed by days
                                // 60–180 gives the first range a new end of day 59.
                                if (currentEnd >= checkStart)
                                {
                                    currentDate.EndDate = checkDate.StartDate.AddDays(-1);
                                    break;
                                }
                            }
                        }
                    }
                }
            }

            if ( bFlag == true )
            {
                // When a current effective date exists, the preset and percent come from the
                // target's existing record, or 0 for a new one. The copy therefore keeps the
                // target's percent rather than the source's.
                discount.ClientID = client.ClientID;
                if (discount.CurrentClientDiscountEffectiveDate != null)
                {
                    discount.SelectedPresetDiscount = clientDiscount.SelectedPresetDiscount;
                    discount.DiscountPercent = clientDiscount.DiscountPercent;
                }
                // The save receives both the merged copy and the target's existing or new record.
                CustomRemoteDataAccess.SaveClientDiscount(discount, clientDiscount, this.m_gUserID, this.m_sConnectionString);
            }

            return bFlag;
        }

        #endregion // Private Method
    }
}
