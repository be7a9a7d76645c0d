using System;
using TormeVex;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>What an installer actually did on a line item at an appointment: quantity, charge and
    /// comment.</summary>
    public class LineItemInstallLineModification
    {
        public Guid LineItemID { get; set; }

        public int AppointmentID { get; set; }

        public string AppointmentDisplayName { get; set; }

        public Installer Installer { get; set; }

        public decimal Quantity { get; set; }

        public decimal Charge { get; set; }

        public string Comment { get; set; }
    }
}
