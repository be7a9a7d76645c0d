namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>User security is kept on the server only: the local store has no settings for the user.</summary>
        public string GetUserSecurity()
        {
            return "";
        }
    }
}
