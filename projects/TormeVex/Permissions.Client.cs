namespace TormeVex
{
    /// <summary>The security settings the client checks by name (clsUser.ValidateSecurity).</summary>
    public static class Permissions
    {
        public const string WorkflowAdmin = "WorkflowAdmin";
    }
}
