using System;
using System.ComponentModel;
using PrineDex.Resources;
using TormeVex;

namespace PrineDex
{
    /// <summary>
    /// Used for data manupulation than Quotes and Line Item, mainly used when releasing
    /// </summary>
    public class LineItemReleaseInformation : INotifyPropertyChanged
    {
        private bool m_bIsSelected;
        private int m_iReleaseQuantity;
        private int m_iAvailableQuantity;
        private int m_iTotalQuantity;
        private string m_sNumber;
        private string m_sDescription;
        private Guid m_gLineItemMasterID;
        private int m_iUnitsToActivate;
        private int m_iChildLines;
        /// <summary>
        /// Whether this line item is going to be released
        /// </summary>
        public bool IsSelected
        {
            get { return m_bIsSelected; }
            set
            {
                if (value == m_bIsSelected) return;
                m_bIsSelected = value;
                NotifyPropertyChanged("IsSelected");
                // Raises a change for AllLinesChecked, which this class does not declare, so
                // parent views can recount their checked lines.
                NotifyPropertyChanged("AllLinesChecked");
            }
        }
        private Guid m_gLineItemID;
        /// <summary>
        /// Quantity to be released
        /// </summary>
        public int ReleaseQuantity
        {
            get { return m_iReleaseQuantity; }
            set
            {
                if (value == m_iReleaseQuantity)
                    return;
                
                m_iReleaseQuantity = value;
                
                NotifyPropertyChanged("ReleaseQuantity");
            }
        }
        /// <summary>
        /// Whether to activate additional units to backoffice
        /// </summary>
        public int UnitsToActivate
        {
            get { return m_iUnitsToActivate; }
            set
            {
                if (value == m_iUnitsToActivate)
                    return;

                m_iUnitsToActivate = value;

                NotifyPropertyChanged("UnitsToActivate");
            }
        }
        /// <summary>
        /// Child Lines in a group parent
        /// </summary>
        public int ChildLines
        {
            get { return m_iChildLines; }
            set
            {
                if (value == m_iChildLines)
                    return;

                // ChildLines raises no change notification, and Clone does not copy it.
                m_iChildLines = value;
            }
        }
        /// <summary>
        /// Quantity available for release
        /// </summary>
        public int AvailableQuantity
        {
            get { return m_iAvailableQuantity; }
            set
            {
                if (value == m_iAvailableQuantity)
                    return;

                m_iAvailableQuantity = value;

                // AvailableQuantity raises only the display property, not "AvailableQuantity"
                // itself.
                NotifyPropertyChanged("AvailableQuantityDisplay");
            }
        }
        /// <summary>
        /// TOtal Quantity in backoffice
        /// </summary>
        public int TotalQuantity
        {
            get { return m_iTotalQuantity; }
            set
            {
                if (value == m_iTotalQuantity)
                    return;

                m_iTotalQuantity = value;

                NotifyPropertyChanged("AvailableQuantityDisplay");
            }
        }
        /// <summary>
        ///  Display of Quanity
        /// </summary>
        public string AvailableQuantityDisplay
        {
            get
            {
                // Shows available and total together, using the resource format string. Example: 3
                // and 10 fill its first and second placeholders.
                return string.Format(Strings.AvailableQuantityColumnDisplay, m_iAvailableQuantity, m_iTotalQuantity);
            }
        }
        /// <summary>
        /// Number of Line in backoffce
        /// </summary>
        public string Number
        {
            get { return m_sNumber; }
            set
            {
                if (value == m_sNumber)
                    return;

                m_sNumber = value;

                NotifyPropertyChanged("Number");
            }
        }
        /// <summary>
        /// Wether this is a child line
        /// </summary>
        public bool IsLineItem
        {
            get
            {
                // A row with no LineItemID counts as a non-line row, such as a group header.
                return (m_gLineItemID != Guid.Empty);
            }
        }
        /// <summary>
        /// Line item ID in QOS
        /// </summary>
        public Guid LineItemID
        {
            get { return m_gLineItemID; }
            set { m_gLineItemID = value; }
        }

        /// <summary>
        /// Descripton of line in backoffice
        /// </summary>
        public string Description
        {
            get { return m_sDescription; }
            set
            {
                // Line breaks become spaces so the description fits on one grid row. A null value
                // is kept as null.
                string strClean = value == null ? null : value.Replace(Environment.NewLine, " ").
                    Replace("\r\n", " ").
                    Replace("\n", " ").
                    Replace("\r", " ");
                if (m_sDescription == strClean)
                    return;

                m_sDescription = strClean;
                NotifyPropertyChanged("Description");
            }
        }
        /// <summary>
        /// LineItemMasterID in QOS
        /// </summary>
        public Guid LineItemMasterID
        {
            get { return m_gLineItemMasterID; }
            set { m_gLineItemMasterID = value; }
        }
        /// <summary>
        /// Clone contents
        /// </summary>
        /// <returns>Returns clone of contents</returns>
        public LineItemReleaseInformation Clone()
        {
            // IsSelected is copied and raises events on the new object only, which has no
            // subscribers yet. ChildLines is not copied.
            return new LineItemReleaseInformation
            {
                AvailableQuantity = this.AvailableQuantity,
                Description = this.Description,
                IsSelected = this.IsSelected,
                LineItemMasterID = this.LineItemMasterID,
                Number = this.Number,
                ReleaseQuantity = this.ReleaseQuantity,
                TotalQuantity = this.TotalQuantity,
                UnitsToActivate = this.UnitsToActivate,
                LineItemID = this.LineItemID
            };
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
