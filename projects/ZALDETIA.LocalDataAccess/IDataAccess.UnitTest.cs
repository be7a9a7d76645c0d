namespace ZALDETIA.IDataAccess
{
    /// <summary>What PreloadedUserClientQuote asks of the quote store: the user's security settings.</summary>
    public partial interface IDataAccess
    {
        string GetUserSecurity();
    }
}
