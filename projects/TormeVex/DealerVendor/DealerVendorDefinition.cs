using System;
using System.Collections.Generic;
namespace TormeVex.DealerVendor
{
    public class DealerVendorDefinition
    {
        public DealerVendorStatus Status { get; set; }
        public DealerVendorType Type { get; set; }


        public int ID { get; set; }
        public string Name { get; set; }
        public byte[] IconComp { get; set; }
        public bool LoginRemotely { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string InstallLocation { get; set; }
        public bool EnableCaching { get; set; }
        public int CachePriority { get; set; }

    }
}
