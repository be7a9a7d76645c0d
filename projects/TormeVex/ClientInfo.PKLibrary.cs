using System;

namespace TormeVex
{
    public partial class ClientInfo
    {
        /// <summary>
        /// Whether this is the client a PK rule names: by its ID, or by either integration ID the
        /// rule gives (a rule without one passes null).
        /// </summary>
        public bool IsClient(Guid ID, string IntegrationID, string IntegrationID2)
        {
            return ClientID == ID
                || (IntegrationID != null && IntegrationID == this.IntegrationID)
                || (IntegrationID2 != null && IntegrationID2 == this.IntegrationID2);
        }
    }
}
