using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingVersion
    {
        public int VersionID { get; set; }
        public int VersionNumber { get; set; }
        public DateTime VersionDate { get; set; }

    }
}
