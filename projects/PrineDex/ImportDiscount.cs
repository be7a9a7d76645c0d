using System;
using System.Collections.Generic;

namespace PrineDex
{
    /// <summary>
    /// A class used for dislaying Discounts during import
    /// </summary>
    public class ImportDiscount : ICloneable
    {
        /// <summary>
        /// Name of the Client
        /// </summary>
        public string ClientName { get; set; }

        /// <summary>
        /// name of discount
        /// </summary>
        public string DiscountName { get; set; }

        /// <summary>
        /// Discount Description
        /// </summary>
        public string Description { get; set; } = string.Empty;

        /// <summary>
        /// Discount Back Office
        /// </summary>
        public string BackOffice { get; set; } = string.Empty;

        /// <summary>
        /// Starting date for this discount
        /// </summary>
        public DateTime StartDate { get; set; }

        /// <summary>
        /// End date for this discount
        /// </summary>
        public DateTime EndDate { get; set; }

        /// <summary>
        /// Percent value of discount
        /// </summary>
        public decimal Value { get; set; }

        /// <summary>
        /// Price Method used for importing
        /// </summary>
        public string SPriceMethod { get; set; } = string.Empty;

        /// <summary>
        /// Mainly for determining of this value is deleted
        /// </summary>
        public string SDeleted { get; set; }

        /// <summary>
        /// for determining the index of row 
        /// </summary>
        public int RowIndex { get; set; }

        /// <summary>
        /// A key that will unify all details when importing such as Client Number and Discount Name
        /// </summary>
        public string KeyString
        {
            get
            {
                // The key is a plain join with no separator, so client "12" with discount "3A" and
                // client "123" with discount "A" both give "123A".
                return this.ClientNumber + this.DiscountName;
            }
        }
        /// <summary>
        /// Client Number
        /// </summary>
        public string ClientNumber { get; set; }

        /// <summary>
        /// Client ID
        /// </summary>
        public Guid ClientID { get; set; }

        /// <summary>
        /// DiscounID
        /// </summary>
        public Guid DiscountID { get; set; }

        public bool IsEndDateUpdateByCode { get; set; }
        public DateTime EndDateBeforeUpdateByCode { get; set; }

        /// <summary>
        /// Errors pile up per row and are never cleared, so one row can report several problems at
        /// once.
        /// </summary>
        private List<string> m_Errors = new List<string>();

        public void AddError(string message)
        {
            m_Errors.Add(message);
        }

        /// <summary>
        /// The clone gets its own copy of m_Errors, so errors added to a clone do not show
        /// on the original.
        /// </summary>
        public object Clone()
        {
            var copy = (ImportDiscount)MemberwiseClone();
            copy.m_Errors = new List<string>(m_Errors);
            return copy;
        }

        /// <summary>
        /// a peropety that displays text if Error exist and can be used for generating error report
        /// </summary>
        public string ErrorMessage
        {
            get
            {
                // An empty string means the row has no errors, so callers can test for
                // string.Empty.
                if (m_Errors.Count == 0)
                    return string.Empty;
                else
                    return string.Format("There are errors for Row {0}: {1}.", RowIndex, string.Join("; ", m_Errors));
            }
        }
    }
}
