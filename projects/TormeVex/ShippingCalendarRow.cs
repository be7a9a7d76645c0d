/*
 * One shipping calendar row: a manufacturing branch's completion, load and shipping dates, linked
 * to its calendar by ShippingCalendarID.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ShippingCalendarRow
    {
        public Guid ShippingCalendarID { get; set; }
        public int ManufacturingBranchID { get; set; }
        public DateTime CompletionDate { get; set; }
        public DateTime LoadDate { get; set; }
        public DateTime ShippingDate { get; set; }

        /// <summary>
        /// Takes its values in property order. The three dates share one type, so swapping two of
        /// them still compiles.
        /// </summary>
        public ShippingCalendarRow(Guid shippingCalendarID, int manufacturingBranchID, DateTime completionDate, DateTime loadDate, DateTime shippingDate)
        {
            ShippingCalendarID = shippingCalendarID;
            ManufacturingBranchID = manufacturingBranchID;
            CompletionDate = completionDate;
            LoadDate = loadDate;
            ShippingDate = shippingDate;
        }

    }
}
