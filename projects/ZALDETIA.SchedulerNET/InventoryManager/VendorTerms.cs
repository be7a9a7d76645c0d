/*
 * Defines VendorTerms, which holds a full set of terms values (code, terms text, abbreviation,
 * discount percentage, discount and invoice days, notes), and VendorTermsLimitedInfo, which holds
 * only the ID and code and shows the code as its display text.
 */
namespace ZALDETIA.InventoryManager
{
    public class VendorTerms
    {
        private int m_gVendorTermsID;
        private string m_sVendorTermsCode;
        private string m_sTerms;
        private string m_sAbbrev;
        private double m_fDiscountPct;
        private int m_nDiscountDay;
        private int m_nInvoiceDay;
        private string m_sNotes;

        /// <summary>
        /// The constructor sets nothing, so strings start null and numbers 0.
        /// </summary>
        public VendorTerms()
        {
        }

        /// <summary>
        /// Returns a typed VendorTerms copy of all eight values rather than implementing
        /// ICloneable, so callers need no cast.
        /// </summary>
        public VendorTerms Clone()
        {
            VendorTerms oClone = new VendorTerms();
            oClone.VendorTermsID = this.VendorTermsID;
            oClone.VendorTermsCode = this.VendorTermsCode;
            oClone.Terms = this.Terms;
            oClone.Abbrev = this.Abbrev;
            oClone.DiscountPct = this.DiscountPct;
            oClone.DiscountDay = this.DiscountDay;
            oClone.InvoiceDay = this.InvoiceDay;
            oClone.Notes = this.Notes;
            return oClone;
        }

        public int VendorTermsID
        {
            get { return m_gVendorTermsID; }
            set { m_gVendorTermsID = value; }
        }

        public string Terms
        {
            get { return m_sTerms; }
                    set { m_sTerms = value; }
        }

        public string VendorTermsCode
        {
            get { return m_sVendorTermsCode; }
                    set { m_sVendorTermsCode = value; }
        }

        public string Abbrev
        {
            get { return m_sAbbrev; }
                    set { m_sAbbrev = value; }
        }

        public double DiscountPct
        {
            get { return m_fDiscountPct; }
                    set { m_fDiscountPct = value; }
        }

        public int DiscountDay
        {
            get { return m_nDiscountDay; }
                    set { m_nDiscountDay = value; }
        }

        public int InvoiceDay
        {
            get { return m_nInvoiceDay; }
                    set { m_nInvoiceDay = value; }
        }

        public string Notes
        {
            get { return m_sNotes; }
                    set { m_sNotes = value; }
        }


    }

    public class VendorTermsLimitedInfo
    {
        private int m_gVendorTermsID;
        private string m_sVendorTermsCode;

        public int VendorTermsID
        {
            get { return m_gVendorTermsID; }
            set { m_gVendorTermsID = value; }
        }

        public string VendorTermsCode
        {
            get { return m_sVendorTermsCode; }
            set { m_sVendorTermsCode = value; }
        }

        /// <summary>
        /// Returns the code for display, which is null until VendorTermsCode is set.
        /// </summary>
        public override string ToString()
        {
            return m_sVendorTermsCode;
        }
    }
}
