/*
 * Shipping address of a quote, adding lot, client shipping record, override flag and custom fields
 * to the address inherited from Quotation.AddressInfo.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class QuoteShippingInfo : Quotation.AddressInfo
    {
        /// <summary>Whether any address or contact field is filled.</summary>
        public bool HasShippingFields()
        {
            // Hands this whole object to ModelData.HasData and returns its answer.
            return ModelData.HasData(this);
        }


        public string Lot { get; set; }
        /// <summary>
        /// Kept separate from ClientChangeShippingID, which the other half of the class holds.
        /// </summary>
        public Guid ClientShippingRecordID { get; set; }
        public bool AddressOverride { get; set; }
        public string CustomField1 { get; set; }
        public string CustomField2 { get; set; }
        public string CustomField3 { get; set; }

    }
}
