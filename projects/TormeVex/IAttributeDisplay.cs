namespace TormeVex
{
    /// <summary>
    /// Attribute display that can launch a configurator through a handler supplied by the caller.
    /// </summary>
    public interface IAttributeDisplay
    {
        // Public Methods 
        #region Public Methods

        /// <summary>
        /// Sets the allow edit line item file (useful for attribute displays used 
        /// in the side bar of responses)
        /// </summary>
        bool AllowEditLineItem { get; set; }
        
        /// <param name="LaunchDelegate">The launch delegate.</param>
        void SetLaunchConfiguratorHandler(LaunchConfigurator LaunchDelegate);
        #endregion
    }
}
