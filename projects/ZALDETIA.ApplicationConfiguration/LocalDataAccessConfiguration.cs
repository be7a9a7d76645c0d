namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// The application settings the local data access reads (ZALDETIA.LocalDataAccess's clsDataAccess m_oAppConfig).
    /// clsApplicationConfiguration is one, read from the configuration files.
    /// </summary>
    public class LocalDataAccessConfiguration
    {
        /// <summary>Projects are kept per opportunity rather than per quote.</summary>
        public bool ProjectLevelDataForOpportunities { get; set; }

        /// <summary>Quotes carry the customer's promotional prices.</summary>
        public bool ShowPromotionalCustomerPricing { get; set; }
    }
}
