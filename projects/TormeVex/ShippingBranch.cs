using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ShippingBranch
    {
        public Guid ShippingBranchID { get; set; }
        public string Name { get; set; }
        public int CountryID { get; set; }

        public string Address1 { get; set; }
        public string Address2 { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public string Phone { get; set; }
        public string Fax { get; set; }
        public string Email { get; set; }
        public bool IsActive { get; set; }

        public Guid ParentBranchID { get; set; }


    }
}
