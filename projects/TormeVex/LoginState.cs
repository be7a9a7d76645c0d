namespace TormeVex
{
    /// <summary>How the user's sign-in ended.</summary>
    public enum LoginState
    {
        NotAuthenticated,
        Authenticated,
        BadUserNameOrPassword,
        ServerUnavailable
    }
}
