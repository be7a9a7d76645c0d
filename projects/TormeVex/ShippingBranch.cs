/*
 * Holds a shipping branch: its name, country, address and contact details, an active flag and a
 * parent branch ID. One constructor leaves every property at its default, and the other hands a
 * ShippingBranches row to ModelData.Fill.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ShippingBranch
    {
        public ShippingBranch()
        {
        }

        /// <summary>A branch from its row of the ShippingBranches table (columns named as the properties).</summary>
        public ShippingBranch(System.Data.DataRow row)
        {
            ModelData.Fill(this, row);
        }

        /// <summary>
        /// Guid.Empty until Fill or a caller sets it.
        /// </summary>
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
