namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the stock unit update (ZALDETIA.StockUnitManagement) reads.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Warnings from rerunning the configurator on a stock unit do not stop its update.</summary>
        public bool BypassSKUUpdateWarnings { get; private set; }

        private void ProcessStockUnitSetting(string Name, string sValue, bool bValue)
        {
            if (Name == "BypassSKUUpdateWarnings")
                BypassSKUUpdateWarnings = bValue;
            else
                ProcessUpdatePKSetting(Name, sValue, bValue);
        }
    }
}
