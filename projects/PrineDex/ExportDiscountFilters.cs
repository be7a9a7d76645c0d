/*
 * Holds the filter values for exporting discounts: client, discount, description and back-office
 * text, two start dates, two end dates, a price method and flags for inactive, current, future and
 * custom discounts. Unset dates stay at DateTime.MinValue and unset flags stay false.
 */
using System;

namespace PrineDex
{
    /// <summary>
    ///  Used when Exporting discounts in the discount manager
    /// </summary>
    public class ExportDiscountFilters
    {
        public string ClientName { get; set; }
        public string DiscountName { get; set; }
        public DateTime StartDate1 { get; set; }
        public DateTime StartDate2 { get; set; }
        public DateTime EndDate1 { get; set; }
        public DateTime EndDate2 { get; set; }
        public string ClientNumber { get; set; }
        public string Description { get; set; }
        public string BackOffice { get; set; }
        public PriceMethods PriceMethod { get; set; }
        public bool Inactive { get; set; }
        public bool Current { get; set; }
        public bool Future { get; set; }
        public bool Custom { get; set; }
    }
}
