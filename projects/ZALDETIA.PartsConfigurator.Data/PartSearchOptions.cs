/*
 * Holds the filters a part search takes: six text fields, a full-text flag, three optional dates,
 * an optional client ID and a stock choice.
 */
using System;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>What the user entered for a part search; empty values don't restrict it.</summary>
    public class PartSearchOptions
    {
        public string Brand { get; set; }
        public string Catalog { get; set; }
        public string Product { get; set; }
        public string StyleShape { get; set; }
        public string PartNumber { get; set; }
        public string Description { get; set; }
        public bool FullTextSearch { get; set; }
        public DateTime? AvailableDate { get; set; }
        public DateTime? EndMfgDate { get; set; }
        public DateTime? ObsoleteDate { get; set; }
        public Guid? ClientID { get; set; }
        /// <summary>
        /// Left unset, it is All, which is the first member of StockItemSearchOption and so the
        /// enum's default value.
        /// </summary>
        public StockItemSearchOption StockOption { get; set; }
    }
}
