/*
 * Holds an order's verification and installation data: dates, the verifier, an incident, statuses,
 * and the install duration and crew. Statuses and duration are free text, and any date left unset
 * stays at DateTime.MinValue.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class OrderVerificationFields
    {
        public DateTime VerificationDate { get; set; }
        public DateTime VerificationCompleteDate { get; set; }
        public string VerifierName { get; set; }
        public DateTime VerificationCompleteEmailDate { get; set; }
        public int IncidentID { get; set; }
        public string IncidentNumber { get; set; }
        public string VerificationStatus { get; set; }
        public DateTime InstallationStartDate { get; set; }
        public DateTime InstallationEndDate { get; set; }
        public string InstallationStatus { get; set; }
        public string InstallDuration { get; set; }
        public string InstallCrew { get; set; }



    }
}
