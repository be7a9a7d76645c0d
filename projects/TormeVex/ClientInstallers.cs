/*
 * Links a client to an installer, with overall, customer and manufacturer charges and the
 * installation line type.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientInstallers
    {
        public Guid ClientID { get; set; }
        public Guid InstallerID { get; set; }
        public double Charge { get; set; }
        public double CustomerCharge { get; set; }
        public double ManufacturerCharge { get; set; }
        public InstallationLineType InstallerType { get; set; }

    }
}
