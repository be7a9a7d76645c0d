namespace ZALDETIA.CallOldParadigm
{
    public partial class CallConfigurator
    {
        /// <summary>Set by callers that run the configurator without a user, on the server's data (the stock unit update).</summary>
        public bool RemoteMode { get; set; }
    }
}
