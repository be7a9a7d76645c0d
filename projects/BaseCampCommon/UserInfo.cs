/*
 * Holds one login's user name and password, both empty by default.
 */
namespace BaseCampCommon
{
    public class UserInfo
    {
        public string UserName = string.Empty;
        public string Password = string.Empty;
    }
}
