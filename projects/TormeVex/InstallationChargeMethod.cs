namespace TormeVex
{
    /// <summary>
    /// This is the calculation method Paradigm uses to pull pricing from the provided Paradigm key.
    /// </summary>
    public enum InstallationChargeMethod
    {
        /// <summary>
        /// Data is stored in manufacturer RatePro
        /// </summary>
        Manufacturer = 0,
        /// <summary>
        /// Data is stored in dealers cpCalc or Braberen
        /// </summary>
        Dealer = 1
    }
}
