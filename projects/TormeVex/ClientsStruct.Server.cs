using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ClientsStruct
    {
        public List<Guid> ClientIDs { get; set; }
        public float MarginPctPreference { get; set; }
        public float MarginAmtPreference { get; set; }
        public double Tax1Preference { get; set; }
        public double Tax2Preference { get; set; }
        public float FreightPctPreference { get; set; }
        public float FreightAmtPreference { get; set; }
        public float LaborAmtPreference { get; set; }
        public float LaborPctPreference { get; set; }
        public bool LaborTaxablePreference { get; set; }
        public bool FreightTaxablePreference { get; set; }
        public Quotation.MarkupTypes MarkupType { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public bool CreditHold { get; set; }
        public int ClientDisclaimerID { get; set; }
        public string ShipPhoneCountryCode { get; set; }
        public int ShipPhoneAreaCode { get; set; }
        public int ShipPhoneNumber { get; set; }
        public string ShipPhoneExtension { get; set; }
        public string ShipFaxCountryCode { get; set; }
        public int ShipFaxAreaCode { get; set; }
        public int ShipFaxNumber { get; set; }
        public string ShipFaxExtension { get; set; }
        public string BillPhoneCountryCode { get; set; }
        public int BillPhoneAreaCode { get; set; }
        public int BillPhoneNumber { get; set; }
        public string BillPhoneExtension { get; set; }
        public string BillFaxCountryCode { get; set; }
        public int BillFaxAreaCode { get; set; }
        public int BillFaxNumber { get; set; }
        public string BillFaxExtension { get; set; }
        public StatusTypes Status { get; set; }
        public string ContactExtraField1 { get; set; }
        public string ContactExtraField2 { get; set; }
        public string ContactExtraField3 { get; set; }
        public bool HaveShippingName { get; set; }
    }
}
