using System;

namespace TormeVex
{
    /// <summary>A client found by a search: its ID, name and integration ID.</summary>
    public partial class ClientSearchInformation
    {
        public Guid ClientID { get; set; }
        public string ClientName { get; set; }
        public string IntegrationID { get; set; }
    }
}
