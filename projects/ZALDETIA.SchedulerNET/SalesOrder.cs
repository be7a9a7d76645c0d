/*
 * Sales order record with plain get/set properties, plus a static comparer for quote number
 * strings that can back any sort. The comparer orders in tiers: nulls, then an "INT" prefix, then
 * a full 64-bit numeric value, then leading digits, and finally culture-sensitive text. Every
 * result is multiplied by one sign, so the descending flag reverses all tiers, nulls and INT
 * values included.
 */
using System;
using System.Linq;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    public class SalesOrder
    {
        /// <summary>
        /// ClientIntegrationID and ClientName start as null while BillName and ShipmentNumbers
        /// start empty. IsCompletelyBillable is not set here and so defaults to false.
        /// </summary>
        public SalesOrder()
        {
            m_gQuoteID = System.Guid.Empty;
            m_sSONumber = null;
            m_sPONumber = null;
            m_gClientID = System.Guid.Empty;
            m_sClientIntegrationID = null;
            m_sClientName = null;
            m_sBillName = string.Empty;
            m_sShipmentNumbers = string.Empty;
            m_IsOnQueue = false;
        }

        #region Members
        public System.Guid QuoteID
        {
            get { return m_gQuoteID; }
            set { m_gQuoteID = value; }
        }

        public string SalesOrderNumber
        {
            get { return m_sSONumber; }
            set { m_sSONumber = value; }
        }

        public string PurchaseOrderNumber
        {
            get { return m_sPONumber; }
            set { m_sPONumber = value; }
        }

        public System.Guid ClientID
        {
            get { return m_gClientID; }
            set { m_gClientID = value; }
        }

        public string ClientIntegrationID  //ERP integration ID
        {
            get { return m_sClientIntegrationID; }
            set { m_sClientIntegrationID = value; }
        }

        public string ClientName
        {
            get { return m_sClientName; }
            set { m_sClientName = value; }
        }

        public string BillName
        {
            get { return m_sBillName; }
            set { m_sBillName = value; }
        }

        public string ShipmentNumbers
        {
            get { return m_sShipmentNumbers; }
            set { m_sShipmentNumbers = value; }
        }

        public bool IsOnQueue
        {
            get { return m_IsOnQueue; }
            set { m_IsOnQueue = value; }
        }

        public bool IsCompletelyBillable
        {
            get { return m_IsCompletelyBillable; }
            set { m_IsCompletelyBillable = value; }
        }

        public string QuoteName { get; set; }
        public string ProjectName { get; set; }

        /// <summary>
        /// With descending false, x is 1, so a null first argument returns 1 and nulls sort after
        /// non-null values. With descending true, every result flips and nulls come first.
        /// </summary>
        public static int CompareQuoteNumbers(string quoteString1, string quoteString2, bool descending)
        {
            int x = descending ? -1 : 1;

            if (quoteString1 == null && quoteString2 == null) { return 0; }
            if (quoteString1 == null) { return x; }
            if (quoteString2 == null) { return -1 * x; }  

            string s1 = quoteString1;
            string s2 = quoteString2;

            // StartsWith(string) compares using the current culture, so the prefix test is
            // case-sensitive and "int5" is not treated as internal.
            bool isInternal1 = s1.StartsWith("INT");
            bool isInternal2 = s2.StartsWith("INT");

            // A value that is "INT" only on one side is placed after the other in ascending order;
            // INT90 sorts after 500.
            if (isInternal1 && !isInternal2) { return x; }
            if (!isInternal1 && isInternal2) { return -1 * x; };

            if (isInternal1 && isInternal2)
            {
                // Replace removes every "INT", not just the prefix. For example, "INT12INT3"
                // becomes "123" before it is parsed.
                s1 = s1.Replace("INT", "");
                s2 = s2.Replace("INT", "");
            }

            long i1, i2;
            // TryParse with default settings accepts surrounding whitespace and a leading sign,
            // and ignores leading zeros. "0012" and "12" therefore compare as equal and return 0.
            bool isInt1 = Int64.TryParse(s1, out i1);
            bool isInt2 = Int64.TryParse(s2, out i2);

            if (isInt1 && isInt2)
            {
                return i1.CompareTo(i2) * x;
            }

            // Only the leading digit run is kept. "12A" gives "12", while "A12" gives "", which
            // fails to parse and sends the pair to the text comparison. A run longer than Int64
            // can hold also fails to parse and falls through.
            string n1 = new string(s1.TakeWhile(System.Char.IsDigit).ToArray());
            string n2 = new string(s2.TakeWhile(System.Char.IsDigit).ToArray());
            isInt1 = Int64.TryParse(n1, out i1);
            isInt2 = Int64.TryParse(n2, out i2);

            // Two values with equal leading digits, such as "12A" and "12B", fall through to the
            // text comparison.
            if (isInt1 && isInt2 && i1 != i2)
            {
                // Example: "9B" against "10A" gives leading numbers 9 and 10, so the result is -1
                // ascending even though the text comparison would put "10A" first.
                return i1.CompareTo(i2) * x;
            }

            // Culture-sensitive string comparison, used when either value has no leading digits
            // or both have equal leading digits.
            return s1.CompareTo(s2) * x;
        }

        #endregion

        #region Variables
        private System.Guid m_gQuoteID;
        private string m_sSONumber;
        private string m_sPONumber;
        private System.Guid m_gClientID;
        private string m_sClientIntegrationID;
        private string m_sClientName;
        private string m_sBillName;
        private string m_sShipmentNumbers;
        private bool m_IsOnQueue;
        private bool m_IsCompletelyBillable;

        #endregion
    }
}
