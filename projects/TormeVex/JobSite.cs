/*
 * Holds one job site record as plain settable properties with no logic. The record covers address,
 * permit and jurisdiction, agent, contractor and owner, notice tracking, shipment dates, tax code
 * and status.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class JobSite
    {
        public JobStatusTypes Status { get; set; }
        /// <summary>
        /// Its enum names no values, so this stays 0 unless a cast value is assigned.
        /// </summary>
        public JobNoticeStatusTypes NoticeStatusCode { get; set; }


        /// <summary>
        /// A Guid, so it reads Guid.Empty until it is assigned.
        /// </summary>
        public Guid JobSiteID { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }
        public string IntegrationID3 { get; set; }
        public string Description { get; set; }
        public string Address1 { get; set; }
        public string Address2 { get; set; }
        public string Address3 { get; set; }
        public string Notes { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public string ProjectID { get; set; }
        public string LotNumber { get; set; }
        public string Building { get; set; }
        public string HouseType { get; set; }
        public string JurisdictionCode { get; set; }
        public string PermitNumber { get; set; }
        /// <summary>
        /// The date properties here are not nullable, so an unset date reads DateTime.MinValue
        /// rather than null.
        /// </summary>
        public DateTime CreationDate { get; set; }
        public DateTime FirstShipmentDate { get; set; }
        public DateTime LastShipmentDate { get; set; }
        public string AgentCode { get; set; }
        public string AgentName { get; set; }
        public string GeneralContractor { get; set; }
        public string PropertyOwner { get; set; }
        public string County { get; set; }
        public string NoticeNumber { get; set; }
        /// <summary>
        /// As with the shipment dates, a notice that was never sent or received shows up as
        /// DateTime.MinValue.
        /// </summary>
        public DateTime NoticeDateSent { get; set; }
        public DateTime NoticeDateReceived { get; set; }
        public string SalesTaxCode { get; set; }

    }
}
