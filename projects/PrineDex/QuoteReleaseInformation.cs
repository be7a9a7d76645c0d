/*
 * Represents one quote in the release flow, with its ID, number, name, requested date, note, an
 * optional new name and the line items that may be released under it. Setters notify bound views
 * only when the value changes. Changes to the number or name also notify
 * QuoteSelectionDisplayName, because that text is built from both. LineItems is created on first
 * read, so HasSelectedLines and Clone can enumerate it without a null check. Clone copies the
 * quote values and clones each line into a new collection.
 */
using System;
using System.ComponentModel;
using PrineDex.Resources;
using System.Linq;
using TormeVex;

namespace PrineDex
{
    /// <summary>
    /// Used for data manupulation than Quotes and Line Item, mainly used when releasing
    /// </summary>
    public class QuoteReleaseInformation : INotifyPropertyChanged
    {
        private Guid m_gQuoteID;
        private string m_sQuoteNumber;
        private string m_sQuoteName;
        private DateTime? m_dRequestedDate;
        private LineItemReleaseInformationCollection m_lLineItems;
        private string m_sNote;
        private string m_sNewQuoteName;

        /// <summary>
        /// Quote ID
        /// </summary>
        public Guid QuoteID
        {
            get { return m_gQuoteID; }
            set
            {
                if (m_gQuoteID != value)
                {
                    m_gQuoteID = value;
                    NotifyPropertyChanged("QuoteID");
                }
            }
        }
        /// <summary>
        /// Quote Number
        /// </summary>
        public string QuoteNumber
        {
            get { return m_sQuoteNumber; }
            set
            {
                if (m_sQuoteNumber != value)
                {
                    m_sQuoteNumber = value;
                    NotifyPropertyChanged("QuoteNumber");
                    NotifyPropertyChanged("QuoteSelectionDisplayName");
                }
            }
        }
        /// <summary>
        /// Quote Name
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
                    NotifyPropertyChanged("QuoteSelectionDisplayName");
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
                return m_sNewQuoteName;
            }
            set
            {
                // NewQuoteName is stored without any PropertyChanged, unlike the other editable
                // values.
                m_sNewQuoteName = value;
            }
        }
        /// <summary>
        /// Released Date
        /// </summary>
        public DateTime? RequestedDate
        {
            get { return m_dRequestedDate; }
            set
            {
                // Nullable comparison: null to null counts as no change, while a change between
                // null and a date raises the event.
                if (m_dRequestedDate != value)
                {
                    m_dRequestedDate = value;
                    NotifyPropertyChanged("RequestedDate");
                }
            }
        }
        /// <summary>
        /// Display of Quote Selection
        /// </summary>
        public string QuoteSelectionDisplayName
        {
            // Passes the number as the first format argument and the name as the second to the
            // resource string, so a null part is formatted as empty text.
            get { return string.Format(Strings.QuoteListBoxDisplay, m_sQuoteNumber, m_sQuoteName); }
        }
        /// <summary>
        /// Child Lines in a group parent
        /// </summary>
        public LineItemReleaseInformationCollection LineItems
        {
            get
            {
                // Created lazily, so this getter never returns null, and HasSelectedLines and
                // Clone can iterate it without a check.
                if (m_lLineItems == null)
                    m_lLineItems = new LineItemReleaseInformationCollection();
                return m_lLineItems;
            }
            // Assigning null is allowed; the next read replaces it with a new empty collection.
            set { m_lLineItems = value; }
        }
        /// <summary>
        /// Release Notes
        /// </summary>
        public string Note
        {
            get { return m_sNote; }
            set
            {
                if (m_sNote != value)
                {
                    m_sNote = value;
                    NotifyPropertyChanged("Note");
                }
            }
        }
        /// <summary>
        /// Whether there is child line that is selected
        /// </summary>
        public bool HasSelectedLines
        {
            get
            {
                // Scans every line each time it is read and returns false when there are no lines.
                return LineItems.Where(y => y.IsSelected).Count() > 0;
            }
        }
        /// <summary>
        /// Clone contents
        /// </summary>
        /// <returns>Returns clone of contents</returns>
        public QuoteReleaseInformation Clone()
        {
            // The new instance starts with no PropertyChanged handlers, so the setter calls below
            // notify nobody.
            QuoteReleaseInformation quoteClone = new QuoteReleaseInformation();
            quoteClone.QuoteID = this.QuoteID;
            quoteClone.QuoteName = this.QuoteName;
            quoteClone.QuoteNumber = this.QuoteNumber;
            quoteClone.RequestedDate = this.RequestedDate;
            quoteClone.Note = this.Note;
            quoteClone.NewQuoteName = this.NewQuoteName;
            // Each line is cloned, so changing the selection or quantities on the copy leaves the
            // original lines unchanged.
            foreach (LineItemReleaseInformation line in this.LineItems)
                quoteClone.LineItems.Add(line.Clone());
            return quoteClone;
        }
        /// <summary>
        /// Notification that a property has changed
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
