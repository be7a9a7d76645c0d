/*
 * Carries what the appointment screens show for one quote line: identity, description and
 * quantity, product and pricing data, planned installer, manufacturing status and the installers'
 * recorded work.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Quotation;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>A line item of a serviced quote, as the appointment screens list it.</summary>
    public class LineItemInformation
    {
        public Guid LineItemID { get; set; }

        public string LineItemNumber { get; set; }

        public string Description { get; set; }

        public decimal Quantity { get; set; }

        /// <summary>
        /// Nullable, so a line item can carry no service type at all, as distinct from Generic (0).
        /// </summary>
        public AppointmentType? ServiceType { get; set; }

        public int UserContext { get; set; }

        public string ProductCode { get; set; }

        public bool ProductCodeLocked { get; set; }

        public Installable Installable { get; set; }

        public decimal DealerPrice { get; set; }

        public Guid PlannedInstallerID { get; set; }

        public string PlannedInstallerName { get; set; }

        public ScheduledStatus ManufacturingStatus { get; set; }

        public double Weight { get; set; }

        public string LineNotes { get; set; }

        /// <summary>
        /// No constructor creates this list, so it is null until assigned.
        /// </summary>
        public List<LineItemInstallLineModification> LineItemInstallLineModificationList { get; set; }
    }
}
