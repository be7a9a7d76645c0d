/*
 * Holds one vendor's editable settings as plain properties, with every string starting empty
 * rather than null. Clone makes a memberwise copy. Every property is a string, number, bool,
 * decimal or nullable int, so the copy shares no mutable state, and editing the clone leaves the
 * original unchanged.
 */
namespace TormeVex.Inventory
{
    /// <summary>A vendor as the inventory manager's vendor set-up edits it: its address, payables address, terms, integration and auto purchase order defaults.</summary>
    public class Vendor
    {
        public int ID { get; set; }
        public string VendorNumber { get; set; } = string.Empty;
        public string Name { get; set; } = string.Empty;
        public string ContactName { get; set; } = string.Empty;
        public string Address1 { get; set; } = string.Empty;
        public string Address2 { get; set; } = string.Empty;
        public string City { get; set; } = string.Empty;
        public string State { get; set; } = string.Empty;
        public string Zip { get; set; } = string.Empty;
        public string Country { get; set; } = string.Empty;
        public string Phone { get; set; } = string.Empty;
        public string Fax { get; set; } = string.Empty;
        public string Email { get; set; } = string.Empty;
        /// <summary>
        /// These are plain int codes that stay 0 until set, because they have no initializer.
        /// </summary>
        public int POFaxEmailMethod { get; set; }
        public string VendorTermsCode { get; set; } = string.Empty;
        public int CurrencyID { get; set; }
        /// <summary>
        /// The AP fields are a separate payables name and address with no link to the main address
        /// fields, so keeping the two in step is up to callers.
        /// </summary>
        public string APVendorNumber { get; set; } = string.Empty;
        public string APVendorName { get; set; } = string.Empty;
        public string APAddress1 { get; set; } = string.Empty;
        public string APAddress2 { get; set; } = string.Empty;
        public string APCity { get; set; } = string.Empty;
        public string APState { get; set; } = string.Empty;
        public string APZip { get; set; } = string.Empty;
        public string APCountry { get; set; } = string.Empty;
        public string APPhone { get; set; } = string.Empty;
        public string APFax { get; set; } = string.Empty;
        /// <summary>
        /// The integration fields are stored only as text; nothing here loads or checks the named
        /// assembly, class or file path.
        /// </summary>
        public string IntegrationGroup { get; set; } = string.Empty;
        public string IntegrationAssembly { get; set; } = string.Empty;
        public string IntegrationClass { get; set; } = string.Empty;
        public string IntegrationFilePath { get; set; } = string.Empty;
        /// <summary>decimal.MaxValue: no limit.</summary>
        public decimal MaxTotalPOCost { get; set; } = decimal.MaxValue;
        public bool AutoCreatePTOPurchaseOrders { get; set; }
        public bool SendAutoPTOPurchaseOrders { get; set; }
        public bool SeparateAutoPTOPurchaseOrdersBySalesOrder { get; set; }
        /// <summary>
        /// These are nullable, so an auto purchase order default can be left unset, while the other
        /// int properties here cannot be null and start at 0.
        /// </summary>
        public int? AutoPTOPurchaseOrderShippingMethodID { get; set; }
        public int? AutoPTOPurchaseOrderFreightOnBoardID { get; set; }
        public int? AutoPTOPurchaseOrderReportID { get; set; }

        public Vendor Clone()
        {
            return (Vendor)MemberwiseClone();
        }
    }
}
