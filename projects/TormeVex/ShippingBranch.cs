using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ShippingBranch
    {
        public Guid ParentBranchID { get; set; }


    }
}
