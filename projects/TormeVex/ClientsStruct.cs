using System;

namespace TormeVex
{
    /// <summary>A contact: shipping and billing details, preferences and account.</summary>
    public class ClientsStruct
    {
        public Guid ClientID;
        public string IntegrationID;
        public string ShipName, ShipFirstName, ShipLastName, ShipEmail, ShipAddr1, ShipAddr2, ShipCity, ShipCounty, ShipZip, ShipState, ShipCountry, ShipPhone, ShipFax, ShipCustomerInfo, ShipPaymentTerm;
        public float ShipDiscount;
        public BrandDiscountList ShipBrandDiscounts = new BrandDiscountList();
        public string BillName, BillAddr1, BillAddr2, BillCity, BillCounty, BillZip, BillState, BillCountry, BillPhone, BillFax, BillCustomerInfo;
        public bool BillingSameAsShipping;
        public bool HavePreferences;
        public string DisclaimerPreference;
        public string Lot;
        public int CustAccountID;

        /// <summary>The name, phone and e-mail shown for the contact.</summary>
        public string ContactName, ContactPhone, ContactEmail;

        /// <summary>Fills the contact's shown details from its shipping details.</summary>
        public void ShippingToContact()
        {
            string fullName = ((ShipFirstName ?? "") + " " + (ShipLastName ?? "")).Trim();
            ContactName = fullName.Length > 0 ? fullName : ShipName;
            ContactPhone = ShipPhone;
            ContactEmail = ShipEmail;
        }
    }
}
