/*
 * Holds the user's server-side record as plain auto-properties with no checks or logic of their
 * own: markup bounds and display type, two-step markup, name and company contact fields, default
 * client, store and segment IDs, password data and a remote SQL server ID. Every member keeps its
 * type's default until it is set: null for strings and arrays, Guid.Empty, DateTime.MinValue, 0
 * and false.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.User
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsUser
    {
        /// <summary>
        /// Until it is set, this holds the enum's zero value.
        /// </summary>
        public TormeVex.MarkupDisplayTypes MarkupDisplayType { get; set; }


        public string QuoteHeaderConfigXML { get; set; }
        public string ProjectsXML { get; set; }
        public DateTime LastUpdate { get; set; }
        /// <summary>
        /// Each of the four markup bounds is a float that stays 0 until the server data access sets
        /// it.
        /// </summary>
        public float MinMarkupPct { get; set; }
        public float MaxMarkupPct { get; set; }
        public float MinMarkupAmt { get; set; }
        public float MaxMarkupAmt { get; set; }
        public DateTime PasswordExpirationDate { get; set; }
        public bool Engineer { get; set; }
        public string UserFirstName { get; set; }
        public string UserLastName { get; set; }
        public bool TwoStep { get; set; }
        public string Email { get; set; }
        public string ConfiguratorSecurityXML { get; set; }
        public float TwoStepMarkupAmt { get; set; }
        public float TwoStepMarkupPct { get; set; }
        public Guid SalesRepID { get; set; }
        public Guid GroupID { get; set; }
        public string CompanyAddress1 { get; set; }
        public string CompanyAddress2 { get; set; }
        public string CompanyAddress3 { get; set; }
        public string CompanyCity { get; set; }
        public string CompanyEmail { get; set; }
        public string CompanyFax { get; set; }
        public string CompanyName { get; set; }
        public string CompanyPhone { get; set; }
        public string CompanyState { get; set; }
        public string CompanyZip { get; set; }
        public Guid ClientDefaultID { get; set; }
        public int WindowStoreDefaultID { get; set; }
        public int BusinessSegmentDefaultID { get; set; }
        public string Custom6 { get; set; }
        public string IntegrationID { get; set; }
        public bool ManufacturerRestrictedClients { get; set; }
        /// <summary>
        /// The hashed password and its salt are stored as the arrays passed in and are null until
        /// set; nothing in this class hashes or compares them.
        /// </summary>
        public byte[] HashedPassword { get; set; }
        public byte[] Salt { get; set; }
        public string PerformanceProfile { get; set; }
        public int RemoteSQLServerID { get; set; }
        public string CellPhoneNumber { get; set; }
    }
}
