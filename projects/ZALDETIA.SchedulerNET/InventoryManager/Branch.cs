/*
 * A branch record whose Name property reads and writes BranchName, so both names always hold the
 * same value. String fields start empty and IsActive starts true. Clone is a shallow
 * MemberwiseClone copy. Equals and GetHashCode use only BranchID, so two instances with the same
 * ID but different names count as equal in lists, Contains calls and hashed collections.
 */
using System;

namespace ZALDETIA.InventoryManager
{
    /// <summary>A branch (location) of the company that stocks items.</summary>
    public class Branch : ICloneable
    {
        public int BranchID { get; set; }
        public int CompanyID { get; set; }
        public int ParentBranchID { get; set; }
        public string BranchName { get; set; } = string.Empty;
        public string Name { get { return BranchName; } set { BranchName = value; } }
        public string Address1 { get; set; } = string.Empty;
        public string Address2 { get; set; } = string.Empty;
        public string City { get; set; } = string.Empty;
        public string State { get; set; } = string.Empty;
        public string Zip { get; set; } = string.Empty;
        public int CountryID { get; set; }
        public string Phone { get; set; } = string.Empty;
        public string Fax { get; set; } = string.Empty;
        public string Email { get; set; } = string.Empty;
        public bool IsActive { get; set; } = true;

        public object Clone()
        {
            return MemberwiseClone();
        }

        public override string ToString()
        {
            // Lets list and combo controls show the branch by its name.
            return BranchName;
        }

        /// <summary>Branches are the same branch by their ID (the container form selects the branch it reads again in its list).</summary>
        public override bool Equals(object obj)
        {
            Branch other = obj as Branch;
            return other != null && other.BranchID == BranchID;
        }

        public override int GetHashCode()
        {
            // Returning the ID keeps the hash consistent with Equals.
            return BranchID;
        }
    }
}
