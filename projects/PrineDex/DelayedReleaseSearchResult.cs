/*
 * Holds one quote row for the delayed-release search, with its sold-to and job-site address parts,
 * notes, a selection flag and a requested date, and raises PropertyChanged so bound views refresh.
 * SetAddress takes the search parameters, uses StringHelper.WildcardMatch to decide which of the
 * two addresses matched, and stores a combined text that the Address getter then returns. If
 * nothing has been stored, Address builds its own text from the sold-to parts.
 * RequestedDateDisplay depends on both the date and IsSelected, so both setters notify it. The
 * collection class fills an observable collection from any sequence of results.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using PrineDex.Resources;
using TormeVex;

namespace PrineDex
{
    /// <summary>
    /// Used for data manupulation than Quotes and Line Item, mainly used when releasing
    /// </summary>
    public class DelayedReleaseSearchResult : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing fields for the notifying properties below; each one starts as null until its
        /// property is set.
        /// </summary>
        private string m_sQuoteNumber;
        private string m_sProjectName;
        private string m_sQuoteName;
        private string m_sClientName;
        private string m_sSoldToAddress1;
        private string m_sSoldToAddress2;
        private string m_sSoldToCity;
        private string m_sSoldToState;
        private string m_sSoldToPostalCode;
        private string m_sJobInfoAddress1;
        private string m_sJobInfoAddress2;
        private string m_sJobInfoCity;
        private string m_sJobInfoState;
        private string m_sJobInfoPostalCode;
        private string m_sQuoteNotes;
        /// <summary>
        /// Release Quote Id
        /// </summary>
        public Guid QuoteID;
        /// <summary>
        /// Quote Number
        /// </summary>
        public string QuoteNumber
        {
            get { return m_sQuoteNumber; }
            set
            {
                // The ordinal string comparison means that setting the same text again raises no
                // event, while a change from null to an empty string does raise one.
                if (m_sQuoteNumber != value)
                {
                    m_sQuoteNumber = value;
                    NotifyPropertyChanged("QuoteNumber");
                }
            }
        }
        /// <summary>
        /// Quote Project Name
        /// </summary>
        public string ProjectName
        {
            get { return m_sProjectName; }
            set
            {
                if (m_sProjectName != value)
                {
                    m_sProjectName = value;
                    NotifyPropertyChanged("ProjectName");
                }
            }
        }
        /// <summary>
        /// Quote name of a certain Quote
        /// </summary>
        public string QuoteName
        {
            get { return m_sQuoteName; }
            set
            {
                if (m_sQuoteName != value)
                {
                    m_sQuoteName = value;
                    NotifyPropertyChanged("QuoteName");
                }
            }
        }
        /// <summary>
        /// New Quote name
        /// </summary>
        public string NewQuoteName
        { 
            get
            {
                // NewQuoteName raises no PropertyChanged, so a view bound to it is not told when
                // it changes.
                return m_sNewQuoteName;
            }
            set
            {
                m_sNewQuoteName = value;
            }
        }
        /// <summary>
        /// Client name
        /// </summary>
        public string ClientName
        {
            get { return m_sClientName; }
            set
            {
                if (m_sClientName != value)
                {
                    m_sClientName = value;
                    NotifyPropertyChanged("ClientName");
                }
            }
        }
        /// <summary>
        /// Sold To Address 1
        /// </summary>
        public string SoldToAddress1
        {
            get { return m_sSoldToAddress1; }
            set
            {
                if (m_sSoldToAddress1 != value)
                {
                    m_sSoldToAddress1 = value;
                    NotifyPropertyChanged("SoldToAddress1");
                }
            }
        }
        /// <summary>
        /// Sold To Address 2
        /// </summary>
        public string SoldToAddress2
        {
            get { return m_sSoldToAddress2; }
            set
            {
                if (m_sSoldToAddress2 != value)
                {
                    m_sSoldToAddress2 = value;
                    NotifyPropertyChanged("SoldToAddress2");
                }
            }
        }
        /// <summary>
        /// Sold To City
        /// </summary>
        public string SoldToCity
        {
            get { return m_sSoldToCity; }
            set
            {
                if (m_sSoldToCity != value)
                {
                    m_sSoldToCity = value;
                    NotifyPropertyChanged("SoldToCity");
                }
            }
        }
        /// <summary>
        /// Sold To State
        /// </summary>
        public string SoldToState
        {
            get { return m_sSoldToState; }
            set
            {
                if (m_sSoldToState != value)
                {
                    m_sSoldToState = value;
                    NotifyPropertyChanged("SoldToState");
                }
            }
        }
        /// <summary>
        /// Sold To Postal Code
        /// </summary>
        public string SoldToPostalCode
        {
            get { return m_sSoldToPostalCode; }
            set
            {
                if (m_sSoldToPostalCode != value)
                {
                    m_sSoldToPostalCode = value;
                    NotifyPropertyChanged("SoldToPostalCode");
                }
            }
        }
        /// <summary>
        /// Job Address
        /// </summary>
        public string JobInfoAddress1
        {
            get { return m_sJobInfoAddress1; }
            set
            {
                if (m_sJobInfoAddress1 != value)
                {
                    m_sJobInfoAddress1 = value;
                    NotifyPropertyChanged("JobInfoAddress1");
                }
            }
        }
        /// <summary>
        /// Job Address 2
        /// </summary>
        public string JobInfoAddress2
        {
            get { return m_sJobInfoAddress2; }
            set
            {
                if (m_sJobInfoAddress2 != value)
                {
                    m_sJobInfoAddress2 = value;
                    NotifyPropertyChanged("JobInfoAddress2");
                }
            }
        }
        /// <summary>
        /// Job City
        /// </summary>
        public string JobInfoCity
        {
            get { return m_sJobInfoCity; }
            set
            {
                if (m_sJobInfoCity != value)
                {
                    m_sJobInfoCity = value;
                    NotifyPropertyChanged("JobInfoCity");
                }
            }
        }
        /// <summary>
        /// Job State
        /// </summary>
        public string JobInfoState
        {
            get { return m_sJobInfoState; }
            set
            {
                if (m_sJobInfoState != value)
                {
                    m_sJobInfoState = value;
                    NotifyPropertyChanged("JobInfoState");
                }
            }
        }
        /// <summary>
        /// Job Postal Code
        /// </summary>
        public string JobInfoPostalCode
        {
            get { return m_sJobInfoPostalCode; }
            set
            {
                if (m_sJobInfoPostalCode != value)
                {
                    m_sJobInfoPostalCode = value;
                    NotifyPropertyChanged("JobInfoPostalCode");
                }
            }
        }
        /// <summary>
        /// Quote Notes
        /// </summary>
        public string QuoteNotes
        {
            get { return m_sQuoteNotes; }
            set
            {
                if (m_sQuoteNotes != value)
                {
                    m_sQuoteNotes = value;
                    NotifyPropertyChanged("QuoteNotes");
                }
            }
        }
        /// <summary>
        /// Besides its own property, IsSelected feeds RequestedDateDisplay, which shows an editing
        /// hint only for selected rows.
        /// </summary>
        private bool m_bIsSelected;
        /// <summary>
        /// Whether to include this lien in release list
        /// </summary>
        public bool IsSelected
        {
            get { return m_bIsSelected; }
            set
            {
                if (m_bIsSelected != value)
                {
                    m_bIsSelected = value;
                    NotifyPropertyChanged("IsSelected");
                    // The display text changes with selection when no date is set, so bindings on
                    // RequestedDateDisplay must hear of it too.
                    NotifyPropertyChanged("RequestedDateDisplay");
                }
            }
        }
        /// <summary>
        /// DateTime.MinValue, the default value, stands for no requested date in both RequestedDate
        /// and RequestedDateDisplay.
        /// </summary>
        private DateTime m_dtRequestedDate;
        /// <summary>
        /// Requested Date
        /// </summary>
        public DateTime? RequestedDate
        {
            get
            {
                // Converts the no-date marker to null, so an explicit DateTime.MinValue reads back
                // as null as well.
                if (m_dtRequestedDate == DateTime.MinValue)
                    return null;
                else
                    return new DateTime?(m_dtRequestedDate);
            }
            set
            {
                // A null value is ignored and the stored date stays as it was, so once a date is
                // set, this property cannot reset it to no date. Setting the same date again
                // raises no event.
                if (value.HasValue && m_dtRequestedDate != value.Value)
                {
                    m_dtRequestedDate = value.Value;
                    NotifyPropertyChanged("RequestedDate");
                    NotifyPropertyChanged("RequestedDateDisplay");
                }
            }
        }
        /// <summary>
        /// Displayed Requestded Date
        /// </summary>
        public string RequestedDateDisplay
        {
            get
            {
                // With a date set, it is shown in the current culture's short date pattern. With
                // no date, a selected row shows the double-click hint and an unselected row shows
                // an empty string.
                if (m_dtRequestedDate != DateTime.MinValue)
                    return m_dtRequestedDate.ToString("d");
                else if (m_bIsSelected)
                    return "Double-click to edit";
                else
                    return string.Empty;
            }
        }
        /// <summary>
        /// Set by SetAddress, or filled lazily by the Address getter when still empty.
        /// </summary>
        private string m_sAddress;

        public string Address
        {
            get
            {
                // Builds the text only when nothing is stored yet and SoldToAddress1 has text. For
                // example, with "1 Main St", "Springfield", "IL" and "62701" it gives "1 Main St,
                // Springfield, IL, 62701". A null city still leaves its ", " in place. Once built,
                // the value is kept, and later changes to the sold-to fields do not alter it.
                if (string.IsNullOrEmpty(m_sAddress) && !string.IsNullOrEmpty(SoldToAddress1))
                {
                    m_sAddress = SoldToAddress1 + ", " + SoldToCity + ", " + SoldToState + ", " + SoldToPostalCode;
                }
                return m_sAddress;
            }
        }

        /// <summary>
        /// The display name for this quote
        /// </summary>
        public string QuoteDisplayName
        {
            // A null number or name simply drops out of the concatenation, leaving " - " and the
            // other part.
            get { return QuoteNumber + " - " + QuoteName; }
        }


        /// <summary>
        /// Sets the address value based on the passed in search criteria
        /// </summary>
        /// <param name="parameters">Search criteria</param>
        public void SetAddress(DelayedReleaseSearchParameters parameters)
        {
            // parameters must not be null, since its fields are read directly. Each flag is set
            // only when every non-empty search field matches the corresponding part of that
            // address.
            bool bSoldToMatch = false;
            bool bJobInfoMatch = false;
            //Check to see if the quote matches our search
            if (string.IsNullOrEmpty(parameters.Address)
                || StringHelper.WildcardMatch(this.SoldToAddress1, parameters.Address)
                || StringHelper.WildcardMatch(this.SoldToAddress2, parameters.Address))
            {
                if (string.IsNullOrEmpty(parameters.City) || StringHelper.WildcardMatch(this.SoldToCity, parameters.City))
                {
                    if (string.IsNullOrEmpty(parameters.State) || StringHelper.WildcardMatch(this.SoldToState, parameters.State))
                    {
                        if (string.IsNullOrEmpty(parameters.PostalCode) || StringHelper.WildcardMatch(this.SoldToPostalCode, parameters.PostalCode))
                        {
                            bSoldToMatch = true;
                        }
                    }
                }
            }

            // The same check as above, run on the job-site fields. When all search fields are
            // empty, both flags end up true.
            if (string.IsNullOrEmpty(parameters.Address)
                || StringHelper.WildcardMatch(this.JobInfoAddress1, parameters.Address)
                || StringHelper.WildcardMatch(this.JobInfoAddress2, parameters.Address))
            {
                if (string.IsNullOrEmpty(parameters.City) || StringHelper.WildcardMatch(this.JobInfoCity, parameters.City))
                {
                    if (string.IsNullOrEmpty(parameters.State) || StringHelper.WildcardMatch(this.JobInfoState, parameters.State))
                    {
                        if (string.IsNullOrEmpty(parameters.PostalCode) || StringHelper.WildcardMatch(this.JobInfoPostalCode, parameters.PostalCode))
                        {
                            bJobInfoMatch = true;
                        }
                    }
                }
            }

            string strSoldTo = string.Empty;
            // Joins only the non-empty sold-to parts with a bare comma and no space; bPrinted
            // stops a comma from appearing before the first part. If every part is empty,
            // strSoldTo stays empty.
            if (!string.IsNullOrEmpty(SoldToAddress1) || !string.IsNullOrEmpty(SoldToAddress2) || !string.IsNullOrEmpty(SoldToCity) || !string.IsNullOrEmpty(SoldToState) || !string.IsNullOrEmpty(SoldToPostalCode))
            {
                bool bPrinted = false;
                strSoldTo = string.Empty;
                if (!string.IsNullOrEmpty(SoldToAddress1))
                {
                    strSoldTo += SoldToAddress1;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(SoldToAddress2))
                {
                    if (bPrinted)
                    {
                        // A comma is added only after text already written, so a missing Address1
                        // does not leave a leading comma.
                        strSoldTo += ",";
                    }

                    strSoldTo += SoldToAddress2;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(SoldToCity))
                {
                    if (bPrinted)
                    {
                        strSoldTo += ",";
                    }

                    strSoldTo += SoldToCity;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(SoldToState))
                {
                    if (bPrinted)
                    {
                        strSoldTo += ",";
                    }

                    strSoldTo += SoldToState;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(SoldToPostalCode))
                {
                    if (bPrinted)
                    {
                        strSoldTo += ",";
                    }

                    strSoldTo += SoldToPostalCode;
                }
            }

            string strJobInfo = string.Empty;
            // Builds the job-site text the same way, from the job-info parts.
            if (!string.IsNullOrEmpty(JobInfoAddress1) || !string.IsNullOrEmpty(JobInfoAddress2) || !string.IsNullOrEmpty(JobInfoCity) || !string.IsNullOrEmpty(JobInfoState) || !string.IsNullOrEmpty(JobInfoPostalCode))
            {
                bool bPrinted = false;
                strJobInfo = string.Empty;
                if (!string.IsNullOrEmpty(JobInfoAddress1))
                {
                    strJobInfo += JobInfoAddress1;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(JobInfoAddress2))
                {
                    if (bPrinted)
                    {
                        strJobInfo += ",";
                    }

                    strJobInfo += JobInfoAddress2;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(JobInfoCity))
                {
                    if (bPrinted)
                    {
                        strJobInfo += ",";
                    }

                    strJobInfo += JobInfoCity;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(JobInfoState))
                {
                    if (bPrinted)
                    {
                        strJobInfo += ",";
                    }

                    strJobInfo += JobInfoState;
                    bPrinted = true;
                }
                if (!string.IsNullOrEmpty(JobInfoPostalCode))
                {
                    if (bPrinted)
                    {
                        strJobInfo += ",";
                    }

                    strJobInfo += JobInfoPostalCode;
                }
            }

            //Set Address value
            if (bSoldToMatch && bJobInfoMatch && !string.IsNullOrEmpty(strSoldTo))
            {
                // With both matching and sold-to text present, the job text is appended after ",
                // ". For example, "1 Main St,Springfield,IL,62701" and "5 Oak Rd,Dover,DE,19901"
                // give "1 Main St,Springfield,IL,62701, 5 Oak Rd,Dover,DE,19901". If the job text
                // is empty, only the sold-to text is kept.
                m_sAddress = string.IsNullOrEmpty(strJobInfo) ? strSoldTo : strSoldTo + ", " + strJobInfo;
            }
            else if (bJobInfoMatch)
            {
                // Reached when only the job address matched, or when both matched but the sold-to
                // text is empty. The result may itself be empty.
                m_sAddress = strJobInfo;
            }
            else
            {
                // Used when only the sold-to address matched and also when neither matched, so a
                // row that fails both checks still shows its sold-to text.
                m_sAddress = strSoldTo;
            }
        }
        /// <summary>
        /// Backing field for NewQuoteName, which is set and read without notification.
        /// </summary>
        private string m_sNewQuoteName;
        /// <summary>
        /// Notification for name change
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        private void NotifyPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
    /// <summary>
    /// Collection of type DelayedReleaseSearchResult
    /// </summary>
    public class DelayedReleaseSearchResultCollection : ObservableCollection<DelayedReleaseSearchResult>
    {
        /// <summary>
        /// Initializes a new instance of the &lt;DelayedReleaseSearchResultCollection&gt; class.
        /// </summary>
        public DelayedReleaseSearchResultCollection()
        {
            //No code required
        }
        /// <summary>
        /// Initializes a new instance of the &lt;DelayedReleaseSearchResultCollection&gt; class.
        /// </summary>
        /// <param name="inList">List to initialize the new collection with</param>
        public DelayedReleaseSearchResultCollection(System.Collections.Generic.IEnumerable<DelayedReleaseSearchResult> inList)
        {
            // Items are added one at a time, in the order the sequence gives them.
            foreach (DelayedReleaseSearchResult c in inList)
            {
                this.Add(c);
            }
        }
    }
}
