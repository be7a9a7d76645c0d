/*
 * Mutable invoice record that implements IPrintableInvoice, so invoice printing code can consume
 * it. The constructor and the field initializers set the starting state, and every property then
 * reads and writes one backing field with no checks. Guid.Empty and DateTime.MinValue are the "not
 * yet set" values for the IDs and dates. ToString exposes the invoice number so that list controls
 * show it.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
    public class InvoiceInfo : TormeVex.Invoicing.IPrintableInvoice
    {
        /// <summary>
        /// The constructor leaves InvoiceNumber null, while Fax, Email and QuoteName start as empty
        /// strings. InvoiceMethod starts at 0, and the meaning of that value is decided by whatever
        /// reads it.
        /// </summary>
        public InvoiceInfo()
        {
            // Guid.Empty here and for ClientID is the "no invoice or client assigned" value. A
            // caller that checks for null will not see it, because Guid is a value type.
            m_gInvoiceID = System.Guid.Empty;
            m_sInvoiceNumber = null;
            m_bPrinted = false;
            // DateTime.MinValue stands in for "never updated", because DateTime cannot be null.
            m_dtLastUpdate = System.DateTime.MinValue;
            m_bIsCreditOnly = false;
            m_sFax = string.Empty;
            m_sEmail = string.Empty;
            m_iInvoiceMethod = 0;
            m_sQuoteName = string.Empty;
            m_gClientID = System.Guid.Empty;
        }

        #region Members
        public System.Guid InvoiceID
        {
            get { return m_gInvoiceID; }
            set { m_gInvoiceID = value; }
        }

        public string InvoiceNumber
        {
            get { return m_sInvoiceNumber; }
            set { m_sInvoiceNumber = value; }
        }

        public bool Printed
        {
            get { return m_bPrinted; }
            set { m_bPrinted = value; }
        }

        public string Fax
        {
            get { return m_sFax; }
            set { m_sFax = value; }
        }

        public string Email
        {
            get { return m_sEmail; }
            set { m_sEmail = value; }
        }

        public int InvoiceMethod
        {
            get { return m_iInvoiceMethod; }
            set { m_iInvoiceMethod = value; }
        }

        public string QuoteName
        {
            get { return m_sQuoteName; }
            set { m_sQuoteName = value; }
        }

        public System.DateTime LastUpdate
        {
            get { return m_dtLastUpdate; }
            set { m_dtLastUpdate = value; }
        }

        public bool IsCreditOnly
        {
            get { return m_bIsCreditOnly; }
            set { m_bIsCreditOnly = value; }
        }

        public System.Guid ClientID
        {
            get { return m_gClientID; }
            set { m_gClientID = value; }
        }

        public string ClientName
        {
            get { return m_sClientName; }
            set { m_sClientName = value; }
        }

        public string ClientNumber
        {
            get { return m_sClientNumber; }
            set { m_sClientNumber = value; }
        }

        public string SalesOrderNumber
        {
            get { return m_sSalesOrderNumber; }
            set { m_sSalesOrderNumber = value; }
        }

        public string QuoteType
        {
            get { return m_sQuoteType; }
            set { m_sQuoteType = value; }
        }

        public string InvoiceEDIAssembly
        {
            get { return m_sInvoiceEDIAssembly; }
            set { m_sInvoiceEDIAssembly = value; }
        }

        public string InvoiceEDIClass
        {
            get { return m_sInvoiceEDIClass; }
            set { m_sInvoiceEDIClass = value; }
        }

        public string InvoiceEDIPath
        {
            get { return m_sInvoiceEDIPath; }
            set { m_sInvoiceEDIPath = value; }
        }

        public Guid QuoteID
        {
            get { return m_gQuoteID; }
            set { m_gQuoteID = value; }
        }

        public DateTime InvoiceDate
        {
            get { return m_dtInvoiceDate; }
            set { m_dtInvoiceDate = value; }
        }

        /// <summary>
        /// A freshly constructed instance returns null here until InvoiceNumber is set, and a
        /// control that displays the item shows it as blank.
        /// </summary>
        public override string ToString()
        {
            return m_sInvoiceNumber;
        }

        #endregion		

        #region Variables
        private System.Guid m_gInvoiceID;
        private string m_sInvoiceNumber;
        private bool m_bPrinted;
        private System.DateTime m_dtLastUpdate;
        private bool m_bIsCreditOnly;
        private string m_sFax;
        private string m_sEmail;
        private int m_iInvoiceMethod;
        private string m_sQuoteName;
        private System.Guid m_gClientID;
        /// <summary>
        /// Field initializers run before the constructor body, so these four strings start as empty
        /// rather than null.
        /// </summary>
        private string m_sClientName = "";
        private string m_sClientNumber = "";
        private string m_sSalesOrderNumber = "";
        private string m_sQuoteType = "";
        /// <summary>
        /// The three EDI strings have no initializer and are not set in the constructor, so they
        /// stay null until assigned.
        /// </summary>
        private string m_sInvoiceEDIAssembly;
        private string m_sInvoiceEDIClass;
        private string m_sInvoiceEDIPath;
        /// <summary>
        /// QuoteID and InvoiceDate get their "unset" defaults here instead of in the constructor.
        /// The effect is the same as the constructor defaults above.
        /// </summary>
        private System.Guid m_gQuoteID = System.Guid.Empty;
        private System.DateTime m_dtInvoiceDate = DateTime.MinValue;
        #endregion
    }
}
