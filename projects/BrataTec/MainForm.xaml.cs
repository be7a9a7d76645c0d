using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using ZALDETIA.ApplicationObject;
using TormeVex.NameValue;
using PrineDex;
using GarbeLia;
using TormeVex.User;

namespace BrataTec
{
    /// <summary>
    /// Interaction logic for MainForm.xaml
    /// </summary>
    public partial class MainForm : Window
    {
        private CommonParameters m_oCommonParameters = null;
        private clsApplicationObject m_oAppObject = null;
        private List<Guid> m_lIDsOfQuotesCreated = null;
        private List<DelayedReleaseSearchResult> m_lockedQuotes;

        /// <summary>
        /// Initializes a new instance of the <see cref="MainForm"/> class.
        /// </summary>
        /// <param name="commonParameters">Params for app.</param>
        public MainForm(CommonParameters commonParameters)
        {
            InitializeComponent();
            m_oCommonParameters = commonParameters;
            if (commonParameters != null)
            {
                m_oAppObject = commonParameters.AppObject;
                this.pgcSearchControl.Initialize(m_oAppObject);
            }
            this.Title = BrataTec.Resources.Strings.DelayedReleaseFormHeader;
            this.pgcSearchControl.OnQuoteSelectionChange += new SearchControl.QuoteSelectionChange(OnQuoteSelectionChange);
            this.pgcReleaseControl.OnLineItemSelectionChange += new ReleaseControl.LineItemSelectionChange(OnLineItemSelectionChange);
            this.pgcSearchControl.OnServiceCommunitySelection += OnServiceCommunitySelection;
        }

        /// <summary>
        /// Gets the IDs of quotes created.
        /// </summary>
        /// <value>The IDs of quotes created.</value>
        public List<Guid> IDsOfQuotesCreated
        {
            get
            {
                if (m_lIDsOfQuotesCreated == null)
                {
                    m_lIDsOfQuotesCreated = new List<Guid>();
                }
                return m_lIDsOfQuotesCreated;
            }

        }

        /// <summary>
        /// Handles the Click event of the btnNext control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void btnNext_Click(object sender, RoutedEventArgs e)
        {
            if (this.pgcSearchControl.ValidateSelections())
            {
                string message = string.Empty;
                bool success = false;
                try
                {
                    this.Cursor = System.Windows.Input.Cursors.Wait;
                    List<Guid> selectedIDs = this.pgcSearchControl.SelectedQuoteIDs;
                    List<DelayedReleaseSearchResult> failedQuotes = new List<DelayedReleaseSearchResult>();
                    // Snapshot the selection before locking; failed quotes are removed from this
                    // list so that only quotes this user actually locked are later unlocked or
                    // released.
                    UnlockAllQuotes(m_lockedQuotes);
                    m_lockedQuotes = this.pgcSearchControl.SelectedResults.ToList(); ;

                    // Every selected quote is attempted even after a failure, so some may stay
                    // locked when the method returns false; those are unlocked on Back, Cancel or
                    // Close through m_lockedQuotes.
                    if (!LockAllQuotes(this.pgcSearchControl.SelectedResults, out failedQuotes))
                    {
                        StringBuilder messageBuilder = new StringBuilder();
                        messageBuilder.AppendLine("The following quotes were unable to be locked. They will not be able to be released.");
                        foreach (var failedQuote in failedQuotes)
                        {
                            messageBuilder.AppendLine(failedQuote.QuoteDisplayName);
                            m_lockedQuotes.Remove(failedQuote);
                        }
                        message = messageBuilder.ToString();
                    }
                    
                    // Any lock failure leaves a message, so the tool stays on the search step and
                    // shows it instead of loading release information for a partial set.
                    if (string.IsNullOrEmpty(message))
                    {
                        // Quote IDs go to the data access layer as one comma-separated string,
                        // e.g. two quotes become "id1,id2".
                        string quoteIDString = string.Join(",", Array.ConvertAll(m_lockedQuotes.ToArray(), x => x.QuoteID.ToString()));
                        QuoteReleaseInformationCollection quoteReleaseInformationCollection = CustomRemoteDataAccess.GetQuoteReleaseInformation(
                        m_oAppObject.AppConfig.SQLServerConnectionString, quoteIDString, this.pgcSearchControl.SetupChargeType);
                                               
                        //calucalte the units to activate per line item and update
                        foreach (var searchResult in m_lockedQuotes)
                        {
                            foreach (var newQuoteInfo in quoteReleaseInformationCollection)
                            {
                                if (searchResult.QuoteID == newQuoteInfo.QuoteID)
                                {
                                    //updating each line item to calculate unit activate and child lines for each
                                    foreach (var includedItem in newQuoteInfo.LineItems)
                                    {
                                        Guid lineItemMasterId = includedItem.LineItemMasterID;
                                        int childLines = CustomRemoteDataAccess.GetUnitsToActivate(m_oAppObject.AppConfig.SQLServerConnectionString,
                                        newQuoteInfo.QuoteID.ToString(), lineItemMasterId, includedItem.LineItemID, this.pgcSearchControl.SetupChargeType);
                                        includedItem.ChildLines = childLines;
                                        // Units to activate are the release quantity times the
                                        // child line count, e.g. a release quantity of 3 with 4
                                        // child lines gives 12.
                                        includedItem.UnitsToActivate = (includedItem.ReleaseQuantity * childLines);
                                    }
                                    // The quote name is editable in the search grid; a new name is
                                    // carried only when it differs, so an unchanged name leaves
                                    // NewQuoteName unset.
                                    if (newQuoteInfo.QuoteName != searchResult.QuoteName)
                                    {
                                        newQuoteInfo.NewQuoteName = searchResult.QuoteName;
                                    }
                                    newQuoteInfo.RequestedDate = searchResult.RequestedDate;
                                    newQuoteInfo.Note = searchResult.QuoteNotes;
                                    // Each locked quote matches at most one release entry, so the
                                    // inner search stops at the first match.
                                    break;                                
                                }
                            }
                        }
                        this.pgcReleaseControl.UpdateQuoteInformation(quoteReleaseInformationCollection);
                        success = true;
                    }
                    else
                    {
                        MessageBox.Show(message, BrataTec.Resources.Strings.DelayedReleaseFormHeader);
                    }
                }
                catch
                {
                    //Unlock all if error thrown
                    UnlockAllQuotes(this.pgcSearchControl.SelectedResults.ToList());
                    // Locks taken before the failure are released first, then the original
                    // exception is rethrown with its stack intact.
                    throw;
                }
                finally
                {
                    this.Cursor = System.Windows.Input.Cursors.Arrow;
                }
                if (success)
                {
                    // The switch to the release step happens only after the try block completes,
                    // so a failed load keeps the user on the search step.
                    this.ChangeControls(true);
                }
            }
        }

        /// <summary>
        /// Handles the Click event of the btnBack control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void btnBack_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.Cursor = System.Windows.Input.Cursors.Wait;
                // Going back drops the locks, because the next Next click locks the new selection
                // again.
                this.UnlockAllQuotes(this.m_lockedQuotes);
                this.ChangeControls(false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                this.Cursor = System.Windows.Input.Cursors.Arrow;
            }
        }

        /// <summary>
        /// Handles the Click event of the btnCancel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.UnlockAllQuotes(this.m_lockedQuotes);
            this.Close();
        }

        /// <summary>
        /// Handles the Click event of the btnRelease control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void btnRelease_Click(object sender, RoutedEventArgs e)
        {
            if (this.pgcReleaseControl.ValidateSelections())
            {
                if (MessageBox.Show(BrataTec.Resources.Strings.TheReleaseProcessCannotBeStoppedOnceItBeginsDoYouWantTProceedWithTheRelese, BrataTec.Resources.Strings.DelayedReleaseFormHeader,
                    MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.No)
                {
                    return;
                }
                // The release form works on a clone, so changes it makes do not alter the
                // collection shown in the release control if the user returns.
                QuoteReleaseInformationCollection quoteReleaseInformationCollection = this.pgcReleaseControl.QuoteInformation.Clone();
                CreateServiceOrderForm createServiceOrderForm = new CreateServiceOrderForm(m_oCommonParameters, quoteReleaseInformationCollection, this.pgcSearchControl.SetupChargeType);
                createServiceOrderForm.ShowDialog();
                // DialogResult is a nullable bool; only an explicit true counts as a completed
                // release, and any other result keeps the window open with its locks.
                if(createServiceOrderForm.DialogResult.HasValue && createServiceOrderForm.DialogResult.Value)
                {
                    this.IDsOfQuotesCreated.AddRange(createServiceOrderForm.IDsOfQuotesCreated);
                    this.UnlockAllQuotes(this.m_lockedQuotes);
                    this.Close();
                }
            }
        }

        /// <summary>
        /// Handles the Closing event of the Window control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Closing can be reached from several paths, so quotes may be unlocked more than once;
            // any window close releases whatever is still held.
            this.UnlockAllQuotes(this.m_lockedQuotes);
        }
        /// <summary>
        /// Changes which grids and buttons are visible.
        /// </summary>
        /// <param name="toReleaseControl">if set to <c>true</c> [to release control].</param>
        private void ChangeControls(bool toReleaseControl)
        {
            if (toReleaseControl)
            {
                this.pgcReleaseControl.Visibility = Visibility.Visible;
                this.pgcSearchControl.Visibility = Visibility.Collapsed;
                this.btnBack.Visibility = Visibility.Visible;
                this.btnNext.Visibility = Visibility.Collapsed;
                // The Release button state is read from the release control here because selection
                // events from it may not fire when the step is first shown.
                this.btnRelease.IsEnabled = this.pgcReleaseControl.HasLineItemSelected();
            }
            else
            {
                this.pgcReleaseControl.Visibility = Visibility.Collapsed;
                this.pgcSearchControl.Visibility = Visibility.Visible;
                this.btnBack.Visibility = Visibility.Collapsed;
                this.btnNext.Visibility = Visibility.Visible;
                this.btnRelease.IsEnabled = false;
            }
        }

        /// <summary>
        /// Tries to take an exclusive lock on every quote for the current user; failures are
        /// collected in unlockedQuotes, and the method returns true only when none failed.
        /// </summary>
        private bool LockAllQuotes(DelayedReleaseSearchResultCollection oQuotes, out List<DelayedReleaseSearchResult> unlockedQuotes)
        {
            bool success = true;
            unlockedQuotes = new List<DelayedReleaseSearchResult>();
            foreach (DelayedReleaseSearchResult oQuote in oQuotes)
            {                
                if (!m_oAppObject.RemoteDataAccessSQL.LockQuoteExclusive(oQuote.QuoteID, m_oAppObject.User.UserID))
                {
                    success = false;
                    unlockedQuotes.Add(oQuote);
                }
            }

            return success;
        }

        /// <summary>
        /// Unlock all selected quotes
        /// </summary>
        /// <param name="quotesToUnlock">Quotes to unlock</param>
        private void UnlockAllQuotes(List<DelayedReleaseSearchResult> quotesToUnlock)
        {
            // m_lockedQuotes is null until Next is first clicked, so Cancel or Close before that
            // does nothing.
            if (quotesToUnlock != null && quotesToUnlock.Count > 0)
            {
                foreach (DelayedReleaseSearchResult result in quotesToUnlock)
                {
                    m_oAppObject.RemoteDataAccessSQL.UnlockQuote(result.QuoteID, m_oAppObject.User.UserID);
                }
            }
        }

        /// <summary>
        /// Called when [quote selection change].
        /// </summary>
        /// <param name="hasQuoteSelected">if set to <c>true</c> [has quote selected].</param>
        private void OnQuoteSelectionChange(bool hasQuoteSelected)
        {
            this.btnNext.IsEnabled = hasQuoteSelected;
        }

        /// <summary>
        /// Called when [line item selection change].
        /// </summary>
        /// <param name="hasLineItemSelected">if set to <c>true</c> [has line item selected].</param>
        private void OnLineItemSelectionChange(bool hasLineItemSelected)
        {
            this.btnRelease.IsEnabled = hasLineItemSelected;
        }

        /// <summary>
        /// Called when [Service Community selection has changed].
        /// </summary>
        /// <param name="IsServiceCommSelected">if set to <c>true</c> [Service Community has quote selected].</param>
        private void OnServiceCommunitySelection(bool IsServiceCommSelected)
        {
            this.btnNext.IsEnabled = IsServiceCommSelected;
        }

        private void pgcSearchControl_Loaded(object sender, RoutedEventArgs e)
        {

        }
    }
}
