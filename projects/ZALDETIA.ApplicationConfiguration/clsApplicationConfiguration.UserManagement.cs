namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The members the user management data access (ZALDETIA.UserManagement) reads.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Length of the dealer prefix of user names; 0: no prefix.</summary>
        public int EnableDealerPrefix { get; set; }
        public bool UseWindowStoreFunctionality { get; set; }
        public bool CanAssignSameGroupSecurityLevel { get; set; }
    }
}
