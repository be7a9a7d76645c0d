// Stand-in for the Microsoft Authentication Library's token result (see PublicClientApplication.cs):
// the stand-in never issues one.
namespace Microsoft.Identity.Client
{
    public class AuthenticationResult
    {
    }
}
