// Stand-in for the Microsoft Authentication Library's signed-in account (see PublicClientApplication.cs).
namespace Microsoft.Identity.Client
{
    public interface IAccount
    {
    }
}
