/*
 * The managed accessory code of a line item with two flags: package separately and lock out
 * service.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemManagedAccessoryInformation
    {
        public string ManagedAccessoryCode { get; set; }
        public bool PackageSeparate { get; set; }
        public bool LockOutServiceFlag { get; set; }


    }
}
