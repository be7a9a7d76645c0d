/*
 * Carries one credit memo's identity, order numbers, type name, description, amount and entry
 * details, with the strings starting empty rather than null.
 */
using System;

namespace TormeVex.Invoicing
{
    /// <summary>A credit memo applied to (or available for) an invoice.</summary>
    public class CreditMemoItem
    {
        public int CreditMemoID { get; set; }
        public string OrderNumber { get; set; } = string.Empty;
        public Guid ClientID { get; set; }
        public string SalesOrderNumber { get; set; } = string.Empty;
        public string CreditMemoTypeName { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        /// <summary>
        /// Amount is a double, and Invoice.GenerateXML writes it with the "N" format.
        /// </summary>
        public double Amount { get; set; }
        public DateTime DateEntered { get; set; }
        public string EnteredByName { get; set; } = string.Empty;
    }
}
