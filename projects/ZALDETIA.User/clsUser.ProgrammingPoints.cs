using WeltaRia.WebCommon;

namespace ZALDETIA.User
{
    public partial class clsUser
    {
        /// <summary>The user's session with the web services; its SessionID is empty until a sign-in gives one.</summary>
        public SessionCookie SessionCookie { get; set; } = new SessionCookie();
    }
}
