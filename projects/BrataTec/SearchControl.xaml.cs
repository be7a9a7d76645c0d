/*
 * Lets the user choose a service type, run a search for service charges and tick result rows in a
 * grid, then exposes the ticked rows, their quote IDs and the setup charge type that produced
 * them. Initialize stores the application object, limits the length of the notes column and fills
 * the service type box; choosing a type enables Search. Search builds parameters from the text
 * boxes, runs the query and passes the rows to UpdateSearchResults, which binds the grid and keeps
 * the collection in m_oResults. That field is the shared state: the selection properties,
 * ValidateSelections and the select buttons all read it. Each checkbox or select button click
 * raises OnQuoteSelectionChange with whether any row is ticked.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZALDETIA.ApplicationObject;
using PrineDex;
using GarbeLia;
using TormeVex.NameValue;
using TormeVex.Purchasing;
using Microsoft.Windows.Controls;


namespace BrataTec
{
    /// <summary>
    /// Interaction logic for SearchControl.xaml
    /// </summary>
    public partial class SearchControl : UserControl
    {
        /// <summary>
        /// Supplies the connection string and the quote note settings. It is set by the second
        /// constructor or by Initialize and must be set before a search runs.
        /// </summary>
        private clsApplicationObject m_oAppObject = null;
        /// <summary>
        /// Rows now bound to the grid. It is null until the first search or reset, and every
        /// selection query filters this collection.
        /// </summary>
        private DelayedReleaseSearchResultCollection m_oResults = null;
        /// <summary>
        /// Captured when the search runs, not read from the combo box later. SetupChargeType
        /// therefore matches the rows shown even if the user changes the box after searching.
        /// </summary>
        private SetupChargeTypeCode m_eSetupChargeUsedForSearch;
        /// <summary>
        /// These are display positions, not column identities. If the columns are reordered, these
        /// numbers point at other columns.
        /// </summary>
        private const int DateRequestedDisplayIndex = 1;
        private const int NotesDisplayIndex = 5;
        /// <summary>
        /// Generates a QuoteSelectionChange delegate
        /// </summary>
        /// <param name="hasQuoteSelected"></param>
        public delegate void QuoteSelectionChange(bool hasQuoteSelected);
        /// <summary>
        /// Creates the event to evaluate the Quote selection and change the enabled status of the back button
        /// </summary>
        public event QuoteSelectionChange OnQuoteSelectionChange;

        /// <summary>
        /// Generates a ServiceCommunitySelected Line selected.
        /// </summary>
        /// <param name="IsServiceCommunitySelected"></param>
        public delegate void ServiceCommunitySelected(bool IsServiceCommunitySelected);
        /// <summary>
        /// Creates the event to evaluate the Service Community selection and change the enabled status of the NEXT button
        /// </summary>
        public event ServiceCommunitySelected OnServiceCommunitySelection;

        /// <summary>
        /// Leaves the application object null and the service type box empty, so Initialize must be
        /// called before the control is used.
        /// </summary>
        public SearchControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Loads the service types but does not apply the notes length limit that Initialize sets.
        /// </summary>
        public SearchControl(clsApplicationObject AppObject)
        {
            InitializeComponent();
            m_oAppObject = AppObject;
            LoadServiceTypes();
        }

        /// <summary>
        /// Only the first entry of QuoteNoteConfigs is read, so that list must hold at least one
        /// entry. A maximum of zero or less leaves the notes unlimited.
        /// </summary>
        public void Initialize(clsApplicationObject AppObject)
        {
            m_oAppObject = AppObject;
            // Set max length for text boxes in general notes column
            if(m_oAppObject.AppConfig.QuoteNoteConfigs[0].MaxCharactersForGeneralNotes > 0)
            {
                // Used as EditingElementStyle, so the limit applies only to the TextBox shown
                // while a notes cell is being edited.
                Style style = new Style(typeof(TextBox));
                // Set MaxLength
                style.Setters.Add(new Setter(TextBox.MaxLengthProperty,
                                        m_oAppObject.AppConfig.QuoteNoteConfigs[0].MaxCharactersForGeneralNotes));

                // The cast needs the column at NotesDisplayIndex to be a DataGridTextColumn. Any
                // other column type throws InvalidCastException.
                Microsoft.Windows.Controls.DataGridTextColumn columnNotes = (Microsoft.Windows.Controls.DataGridTextColumn)this.dgResults.ColumnFromDisplayIndex(NotesDisplayIndex);

                // Apply style to column
                columnNotes.EditingElementStyle = style;
            }
            // Each call adds the service types to the box again without clearing the existing
            // items.
            LoadServiceTypes();
        }

        /// <summary>
        /// Updates the search results
        /// </summary>
        /// <param name="results"></param>
        public void UpdateSearchResults(DelayedReleaseSearchResultCollection results)
        {
            // Results must not be null, because Count is read. Zero rows shows the no results
            // label and more than zero hides it.
            this.dgResults.ItemsSource = results;
            m_oResults = results;
            if (m_oResults.Count == 0)
            {
                this.lblNoResults.Visibility = Visibility.Visible;
            }
            else
            {
                this.lblNoResults.Visibility = Visibility.Collapsed;               
            }
        }

        /// <summary>
        /// Validates the selections, makes sure the data can be released.
        /// Shows a message listing the problems found
        /// </summary>
        /// <returns></returns>
        public bool ValidateSelections()
        {
            // The checks run in order: no results at all, then nothing ticked, then each ticked
            // row without a requested date. Only the first failing check among the first two sets
            // the message, and it is shown once at the end.
            bool valid = true;
            string message = string.Empty;
            if (m_oResults == null || m_oResults.Count == 0)
            {
                message = "You must search and select quotes before continuing";
                 valid = false;
            }
            else if(m_oResults.Where(x => x.IsSelected == true).Count() == 0)
            {
                message = "You must select at least one record to release";
                valid = false;
            }
            else
            {
                string noRequestedDateString = string.Empty;
                string serviceCommString = string.Empty;
                // Example: Q1 is ticked with a date, Q2 is ticked without one and Q3 is not
                // ticked. Only Q2 is listed, the message is shown and the method returns false.
                foreach (DelayedReleaseSearchResult result in m_oResults)
                {
                    if (result.IsSelected)
                    {
                        if (!result.RequestedDate.HasValue)
                        {
                            noRequestedDateString += result.QuoteNumber + Environment.NewLine;
                        }
                    }
                }
                if (!string.IsNullOrEmpty(noRequestedDateString))
                {
                    message = "The following quotes are missing a requested date: " + Environment.NewLine + noRequestedDateString;
                    valid = false;
                }
                if (!string.IsNullOrEmpty(serviceCommString))
                {
                    message = message + Environment.NewLine + "The following quotes are missing a Service Community: " + Environment.NewLine + serviceCommString;
                    valid = false;
                }
            }
            if (!string.IsNullOrEmpty(message))
            {
                MessageBox.Show(message, BrataTec.Resources.Strings.DelayedReleaseFormHeader);
            }
            return valid;
        }
        /// <summary>
        /// Determines whether any quote is selected
        /// </summary>
        /// <returns></returns>
        public bool HasQuoteSelected()
        {
            // Goes through SelectedResults, so m_oResults must already be set by a search or a
            // reset.
            return SelectedResults.Count > 0;
        }

        /// <summary>
        /// Returns the selected search results
        /// </summary>
        public DelayedReleaseSearchResultCollection SelectedResults
        {
            get
            {
                // Builds a new collection on each read from the rows whose IsSelected is true.
                // Adding or removing entries in the result does not change m_oResults.
                return new DelayedReleaseSearchResultCollection(m_oResults.Where(x => x.IsSelected == true).ToList());
            }
        }

        /// <summary>
        /// Selected Quote IDs
        /// </summary>
        public List<Guid> SelectedQuoteIDs
        {
            get
            {
                List<Guid> selectedQuotes = new List<Guid>();
                // Each read filters again, and the order of the IDs follows the order of the rows
                // in m_oResults.
                foreach (DelayedReleaseSearchResult result in SelectedResults)
                {
                    selectedQuotes.Add(result.QuoteID);
                }
                return selectedQuotes;
            }
        }

        /// <summary>
        /// Determine if records returns are from setup charges or bin charges.
        /// </summary>
        public SetupChargeTypeCode SetupChargeType
        {
            get { return m_eSetupChargeUsedForSearch; }
        }


        private void cbServiceType_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectedIndex is -1 when nothing is chosen, which includes right after ResetForm, so
            // Search stays disabled until a type is picked.
            if (cbServiceType.SelectedIndex > -1)
            {
                this.btnSearch.IsEnabled = true;
            }
            else
            {
                this.btnSearch.IsEnabled = false;
            }
        }

        private void btnSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.Cursor = System.Windows.Input.Cursors.Wait;
                DelayedReleaseSearchResultCollection results = new DelayedReleaseSearchResultCollection();

                // With no value path set, SelectedValue is the clsNameValue item itself. Its Value
                // holds the enum's integer as text, which Enum.Parse accepts, so a Value of "3"
                // gives the member whose value is 3.
                clsNameValue selectedValue = (clsNameValue)this.cbServiceType.SelectedValue;
                DelayedReleaseSearchParameters searchParameters = new DelayedReleaseSearchParameters((SetupChargeTypeCode)Enum.Parse(typeof(SetupChargeTypeCode), selectedValue.Value));
                m_eSetupChargeUsedForSearch = searchParameters.SetupChargeType;
                // Empty text boxes pass empty strings, not null.
                searchParameters.ClientName = this.txtClient.Text;
                searchParameters.Address = this.tbSoldToAddress.Text;
                searchParameters.City = this.tbSoldToCity.Text;
                searchParameters.State = this.tbSoldToState.Text;
                searchParameters.PostalCode = this.tbSoldToPostalCode.Text;
                searchParameters.QuoteNum = this.tbQuoteNum.Text;
                                
                results = CustomRemoteDataAccess.SearchForServiceCharges(m_oAppObject.AppConfig.SQLServerConnectionString, 
                    searchParameters);

                if (results.Count > 0)
                {
                    List<Guid> quoteIds = new List<Guid>();
                    foreach (var result in results)
                    {
                        quoteIds.Add(result.QuoteID);
                    }
                }
                // The new rows always replace the previous ones, even when there are none, so
                // ticks from an earlier search are dropped.
                this.UpdateSearchResults(results);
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

        private void btnSelectAll_Click(object sender, RoutedEventArgs e)
        {
            // m_oResults is null before the first search, so the button does nothing then.
            if (m_oResults != null)
            {
                foreach (DelayedReleaseSearchResult oResult in m_oResults)
                {
                    oResult.IsSelected = true;
                }
                // Setting IsSelected from code does not go through chkQuote_Click, so the event is
                // raised here to keep the Next button in step.
                QuoteSelectionChanged();
            }
        }

        private void btnSelectNone_Click(object sender, RoutedEventArgs e)
        {
            if (m_oResults != null)
            {
                foreach (DelayedReleaseSearchResult oResult in m_oResults)
                {
                    oResult.IsSelected = false;
                }
                QuoteSelectionChanged();
            }
        }

        /// <summary>
        /// Handles the BeginningEdit event of the dgResults control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="Microsoft.Windows.Controls.DataGridBeginningEditEventArgs"/> instance containing the event data.</param>
        private void dgResults_BeginningEdit(object sender, Microsoft.Windows.Controls.DataGridBeginningEditEventArgs e)
        {
            // The requested date and notes cells can be edited only on ticked rows. Edits to other
            // columns are not checked here.
            if (e.Column.DisplayIndex == DateRequestedDisplayIndex || e.Column.DisplayIndex == NotesDisplayIndex)
            {
                if (e.Row.Item != null)
                {
                    if (e.Row.Item is DelayedReleaseSearchResult)
                    {
                        if (!((DelayedReleaseSearchResult)e.Row.Item).IsSelected)
                        {
                            e.Cancel = true;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Clear Form and reset grid.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnClear_Click(object sender, RoutedEventArgs e)
        {
            this.ResetForm();
        }

        private void chkQuote_Click(object sender, RoutedEventArgs e)
        {
            this.QuoteSelectionChanged();
        }

        private void LoadServiceTypes()
        {
            // Every enum value is walked, but only InitialSetupChargeOnly is added, so the box
            // holds one entry. Its text is the enum description and its value is the integer as
            // text, which btnSearch_Click parses back.
            foreach (SetupChargeTypeCode value in Enum.GetValues(typeof(SetupChargeTypeCode)))
            {
                if (value == SetupChargeTypeCode.InitialSetupChargeOnly)
                {
                    this.cbServiceType.Items.Add(new clsNameValue(ZALDETIA.SchedulerNET.LandedCostLib.GetEnumDescription(value), ((int)value).ToString()));
                }
            }
        }

        /// <summary>
        /// Resets the screen
        /// </summary>
        private void ResetForm()
        {
            // Setting the index to -1 fires SelectionChanged, which disables Search until a type
            // is chosen again.
            this.cbServiceType.SelectedIndex = -1;
            this.txtClient.Text = string.Empty;
            this.tbSoldToAddress.Text = string.Empty;
            this.tbSoldToCity.Text = string.Empty;
            this.tbSoldToState.Text = string.Empty;
            this.tbSoldToPostalCode.Text = string.Empty;
            this.tbQuoteNum.Text = string.Empty;
            this.lblNoResults.Visibility = Visibility.Collapsed;
            // An empty collection rather than null, so ValidateSelections reports that a search is
            // needed and the selection properties still work.
            m_oResults = new DelayedReleaseSearchResultCollection();
            this.dgResults.ItemsSource = new DelayedReleaseSearchResultCollection();
        }

        private void QuoteSelectionChanged()
        {
            bool hasQuoteSelected = this.HasQuoteSelected();
            // The event is null when no one has subscribed, such as when the control is used
            // without MainForm.
            if (OnQuoteSelectionChange != null)
            {
                OnQuoteSelectionChange(hasQuoteSelected);
            }
        }

    }
}
