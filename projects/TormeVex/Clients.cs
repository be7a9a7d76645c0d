using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Clients
    {
        public Guid ClientID { get; set; }
        public bool TaxExempt { get; set; }
        public Guid DefaultSalesRep { get; set; }
        public string ClientName { get; set; }
        public string BillName { get; set; }
        public string BillAddress1 { get; set; }
        public string BillAddress2 { get; set; }
        public string BillAddress3 { get; set; }
        public string BillCity { get; set; }
        public string BillCounty { get; set; }
        public string BillState { get; set; }
        public string BillZip { get; set; }
        public string BillPhone { get; set; }
        public string BillMobilePhone { get; set; }
        public string BillFax { get; set; }
        public string Tax1 { get; set; }
        public string Tax2 { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }
        public string IntegrationID3 { get; set; }
        public string ExtraData { get; set; }
        public string Comment { get; set; }
        public string ClientTerms { get; set; }
        public bool CreditHold { get; set; }
        public double CreditLimit { get; set; }
        public bool HasCreditLimit { get; set; }
        public int ProductionPriority { get; set; }
        public string Email { get; set; }
        public double QuoteClientMarkupSetupCharge { get; set; }
        public CurrencyCodeTypes CurrencyCode { get; set; }
        public int Status { get; set; }

    }
}
