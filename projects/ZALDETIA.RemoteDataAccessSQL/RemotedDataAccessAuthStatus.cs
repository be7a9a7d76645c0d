/*
 * Lists two failed-authentication outcomes: wrong credentials or invalid token.
 */
namespace ZALDETIA.IDataAccess
{
    public enum RemotedDataAccessAuthStatus
    {
        IncorrectCredentials,
        InvalidToken,

    }
}
