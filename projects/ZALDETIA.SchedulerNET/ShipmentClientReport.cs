/*
 * Pairs a client Guid with a shipping string. Both default to Guid.Empty and an empty string at
 * declaration, and the constructor assigns the same defaults again.
 */
using System;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class ShipmentClientReport
    {
        private Guid gClientID = Guid.Empty;
        private string gShipping = String.Empty;

        public ShipmentClientReport()
        {
            this.gClientID = Guid.Empty;
            this.gShipping = String.Empty;
        }
        public Guid ClientID
        {
            get { return gClientID; }
            set { gClientID = value; }
        }

        public string Shipping
        {
            get { return gShipping; }
            set { gShipping = value; }
        }
    }
}
