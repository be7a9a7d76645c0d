namespace TormeVex
{
    public partial class ClientInfo
    {
        /// <summary>The client's number in the accounting integration.</summary>
        public string ClientIntegrationID { get; set; } = string.Empty;
        /// <summary>The total of the client's credit memos that may be issued.</summary>
        public double IssueableCredits { get; set; }
    }
}
