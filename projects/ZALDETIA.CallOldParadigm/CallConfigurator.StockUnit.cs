namespace ZALDETIA.CallOldParadigm
{
    public partial class CallConfigurator
    {
        /// <summary>
        /// Set by callers that run the configurator without a user, on the server's data (the stock unit update):
        /// the data access mode under another name, Remote when set, which the configurator takes as its remote mode.
        /// </summary>
        public bool RemoteMode
        {
            get { return DataAccessMode == WeltaRia.ConfiguratorDataAccessModes.Remote; }
            set { DataAccessMode = value ? WeltaRia.ConfiguratorDataAccessModes.Remote : WeltaRia.ConfiguratorDataAccessModes.Local; }
        }
    }
}
