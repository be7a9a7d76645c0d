/*
 * Groups installation charges under a category ID and name for one client and license.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class InstallationCategory
    {
        public int CategoryID { get; set; }
        public string CategoryName { get; set; }
        public Guid ClientID { get; set; }
        public int LicenseID { get; set; }
        public InstallationChargeList Charges { get; set; }

    }
}
