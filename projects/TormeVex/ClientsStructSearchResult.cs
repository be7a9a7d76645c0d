/*
 * One contact found by a search, identified by ContactID, with flat text copies of its shipping
 * and billing name, address lines, city, state, postal code, phone and fax; only the shipping side
 * also carries first and last names. The values are plain properties with no checks.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientsStructSearchResult
    {
        public Guid ContactID { get; set; }
        public string ShipName { get; set; }
        public string ShipFirstName { get; set; }
        public string ShipLastName { get; set; }
        public string ShipAddress1 { get; set; }
        public string ShipAddress2 { get; set; }
        public string ShipCity { get; set; }
        public string ShipState { get; set; }
        public string ShipPotalCode { get; set; }
        public string ShipPhone { get; set; }
        public string ShipFax { get; set; }
        public string BillName { get; set; }
        public string BillAddress1 { get; set; }
        public string BillAddress2 { get; set; }
        public string BillCity { get; set; }
        public string BillState { get; set; }
        public string BillPotalCode { get; set; }
        public string BillPhone { get; set; }
        public string BillFax { get; set; }

    }
}
