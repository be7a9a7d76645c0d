namespace TormeVex.Credentials
{
    /// <summary>A user's name and password as a credentials server hands them on.</summary>
    public class UserInfo
    {
        public string UserName = string.Empty;
        public string Password = string.Empty;
    }
}
