// Stand-in for the Microsoft Authentication Library's "user interaction required" error
// (see PublicClientApplication.cs).
using System;

namespace Microsoft.Identity.Client
{
    public class MsalUiRequiredException : Exception
    {
        public MsalUiRequiredException(string message) : base(message)
        {
        }
    }
}
