using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class QuoteShippingInfo : Quotation.AddressInfo
    {
        /// <summary>Whether any address or contact field is filled.</summary>
        public bool HasShippingFields()
        {
            return ModelData.HasData(this);
        }

        public string MobilePhone { get; set; }
        public string Email { get; set; }

        public string Name { get; set; }
        public string Address1 { get; set; }
        public string Address2 { get; set; }
        public string Address3 { get; set; }
        public string Lot { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Country { get; set; }
        public string PostalCode { get; set; }
        public string County { get; set; }
        public string Phone { get; set; }
        public string Fax { get; set; }
        public Guid ClientShippingRecordID { get; set; }
        public bool AddressOverride { get; set; }
        public string CustomField1 { get; set; }
        public string CustomField2 { get; set; }
        public string CustomField3 { get; set; }

    }
}
