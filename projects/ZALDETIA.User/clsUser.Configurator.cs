namespace ZALDETIA.User
{
    public partial class clsUser
    {
        /// <summary>Whether the user works on the local database only (a manufacturer's user then does not reach the server's).</summary>
        public bool LocalMode { get; set; }
    }
}
