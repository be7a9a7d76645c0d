using System.ServiceModel;

namespace ZALDETIA.WCF
{
    /// <summary>
    /// The header a client's WCF calls carry: the session ID its sign-in gave, under this name and
    /// namespace.
    /// </summary>
    public static class ZALDETIAMessageHeaderWCF
    {
        public const string SessionIDHeaderName = "SessionID";
        public const string HeaderNamespace = "http://vendor.example/contract";

        /// <summary>The session ID of the call being served; null outside a call or when the call carries none.</summary>
        public static string GetSessionID()
        {
            OperationContext context = OperationContext.Current;
            if (context == null)
            {
                return null;
            }
            int index = context.IncomingMessageHeaders.FindHeader(SessionIDHeaderName, HeaderNamespace);
            return index < 0 ? null : context.IncomingMessageHeaders.GetHeader<string>(index);
        }
    }
}
