/*
 * A client's shipping details as plain properties: name, country, state and zip, two tax values
 * held as doubles, a tax ID, five extra text fields and a shipping branch name.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientShippingInfo
    {
        public string Name { get; set; }
        public string Country { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public string TaxID { get; set; }
        public string ExtraField1 { get; set; }
        public string ExtraField2 { get; set; }
        public string ExtraField3 { get; set; }
        public string ExtraField4 { get; set; }
        public string ExtraField5 { get; set; }
        public string ShippingBranchName { get; set; }

    }
}
