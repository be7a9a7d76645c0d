/*
 * One special-order row for display: its quote, its line and master numbers, the client and users,
 * its statuses, key dates, approval, descriptions and territory.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SpecialOrderDisplay
    {
        /// <summary>
        /// The work status, which is held apart from SpecialOrderStatus and SpecialOrderStatusID.
        /// </summary>
        public Quotation.SpecialOrderWorkStatuses SpecialOrderWorkStatus { get; set; }


        public Guid ClientID { get; set; }
        public Guid LineItemID { get; set; }
        public Guid LineItemMasterID { get; set; }
        public int LineNumber { get; set; }
        public int MasterNumber { get; set; }
        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; }
        /// <summary>
        /// The status as an enum, while SpecialOrderStatusID separately holds an int.
        /// </summary>
        public Quotation.SpecialOrderStatus SpecialOrderStatus { get; set; }
        public Guid UserID { get; set; }
        public int ItemID { get; set; }
        /// <summary>
        /// Dates left unset stay at DateTime.MinValue.
        /// </summary>
        public DateTime FirstSentToEngineeringDate { get; set; }
        public DateTime EngineeringDate { get; set; }
        public DateTime OrderDate { get; set; }
        public Guid AssignedToUserID { get; set; }
        public Guid OwnerUserID { get; set; }
        public string Token { get; set; }
        public int Approval { get; set; }
        public string Description { get; set; }
        public string UserComments { get; set; }
        public bool OrderPending { get; set; }
        public int SpecialOrderStatusID { get; set; }
        /// <summary>
        /// The territory ID is text, unlike the Guid and int IDs.
        /// </summary>
        public string TerritoryID { get; set; }

    }
}
