namespace ZALDETIA.User
{
    /// <summary>Reads a right from a user's security XML without a user object.</summary>
    public static partial class UserSecurityParser
    {
        /// <summary>Whether the security XML grants the setting, as <see cref="clsUser.ValidateSecurity"/> decides.</summary>
        public static bool ValidateSecurity(string securityXML, string securitySetting)
        {
            return new clsUser { SecurityXML = securityXML }.ValidateSecurity(securitySetting);
        }
    }
}
