using System;
using TormeVex;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>The criteria of a search for quotes to service or scheduled quote tasks; a null or
    /// empty criterion is not applied.</summary>
    public class AppointmentSearchFilter
    {
        /// <summary>How far a quote's service is scheduled and done.</summary>
        public enum QuoteAppointmentStatus
        {
            Completed,
            IncompleteAppt,
            IncompleteTime,
            PartialSchedule,
            PartialTime,
            Unscheduled,
            UnconfirmedAppt
        }

        public string ClientName { get; set; }

        public string ClientIntegration { get; set; }

        public string QuoteNumber { get; set; }

        public AppointmentType? AppointmentType { get; set; }

        public QuoteAppointmentStatus? QuoteApptStatus { get; set; }

        public QuoteTaskStatuses? QuoteTaskStatus { get; set; }

        public DateTime? ShipFrom { get; set; }

        public DateTime? ShipTo { get; set; }

        public DateTime? AppointmentFrom { get; set; }

        public DateTime? AppointmentTo { get; set; }

        public Guid? UserID { get; set; }

        public int? UserContext { get; set; }

        public Guid ShippingBranchID { get; set; }

        public Guid ShippingZoneID { get; set; }

        public int? TouchTimeComponentID { get; set; }

        public int? TouchTimeProblemID { get; set; }

        public int? TouchTimeRateTypeID { get; set; }

        public int? TouchTimeServiceID { get; set; }
    }
}
