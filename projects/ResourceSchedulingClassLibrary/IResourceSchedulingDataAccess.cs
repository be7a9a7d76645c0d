using System;
using System.Data;
using TormeVex;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>The scheduling data the appointment screens read and write (ResourceSchedulingDataAccess
    /// reads it from the server); the members are those the screens call.</summary>
    public interface IResourceSchedulingDataAccess
    {
        DataTable GetLineItemInstallationChargesForQuote(Guid QuoteID, UserContexts userContext);

        DataTable GetSchedulableHeldItemsForQuote(Guid gQuoteID);

        void UpdateSchedulableHeldItemsForQuote(DataTable oData);

        /// <summary>Saves the appointment as cancelled, with its cancellation record, and unlinks its
        /// held items.</summary>
        void CancelAppointment(AppointmentObject oAppointment, int UserContext);
    }
}
