/*
 * Holds per-quote state: the ID, status, ship date, location, series names, a dirty-lines flag, a
 * pending discount action and the header data.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;

namespace CydeTro
{
    public class clsQuoteData
    {
        public enum DiscountStatusEnum
        {
            None,
            Remove,
            Apply
        }

        public DiscountStatusEnum DiscountStatus { get; set; }
        public Guid QuoteID { get; set; }

        public bool HasDirtyLines { get; set; }
        public DateTime ShipDate { get; set; }
        public string Location { get; set; }
        public List<String> QuoteSeries { get; set; }
        public QuoteStatus Status { get; set; }

        /// <summary>
        /// The defaults give an empty series list and a non-null header object, so callers can add
        /// to either without a null check. Status starts as NotSpecified and the discount action as
        /// None.
        /// </summary>
        public clsQuoteData()
        {
            HasDirtyLines = false;
            Location = "Bradedor";
            this.QuoteHeaderData = new clsQuoteHeaderData();
            this.Status = QuoteStatus.NotSpecified;
            this.QuoteSeries = new List<string>();
            DiscountStatus = DiscountStatusEnum.None;
        }

        #region Objects

        public clsQuoteHeaderData QuoteHeaderData { get; set; }

        #endregion Objects
    }
}
