/*
 * One accessory management record as plain properties. Deleted is an int rather than a bool, and
 * LastUpdated is a DateTime.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AccessoryManagementInformation
    {
        public int AccessoryManagementID { get; set; }
        public string Code { get; set; }
        public string Description { get; set; }
        public int OrderBy { get; set; }
        public string Security { get; set; }
        public DateTime LastUpdated { get; set; }
        public int Deleted { get; set; }

    }
}
