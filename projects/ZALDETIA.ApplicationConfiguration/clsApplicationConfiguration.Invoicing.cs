namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the scheduler's invoicing (ZALDETIA.SchedulerNET) reads.</summary>
    public partial class clsApplicationConfiguration
    {
        public bool AllowQuoteDiscounts { get; private set; }
        public bool InsuranceCharges { get; private set; }
        /// <summary>What the system calls cash deposits, and a tax exemption.</summary>
        public string CashDepositsDisplayNamePlural { get; private set; } = string.Empty;
        public string TaxExemptDisplayName { get; private set; } = string.Empty;
        /// <summary>What the system calls one favorite (the configuration session's messages name it); the Strings name it when no file does.</summary>
        public string MyFavoritesNameSingular { get; private set; } = Strings.MyFavoritesNameSingular;

        private void ProcessInvoicingSetting(string Name, string sValue, bool bValue)
        {
            switch (Name)
            {
                case "AllowQuoteDiscounts": AllowQuoteDiscounts = bValue; break;
                case "InsuranceCharges": InsuranceCharges = bValue; break;
                case "CashDepositsDisplayNamePlural": CashDepositsDisplayNamePlural = sValue; break;
                case "TaxExemptDisplayName": TaxExemptDisplayName = sValue; break;
                case "MyFavoritesNameSingular": MyFavoritesNameSingular = sValue; break;
                case "ShowAssemblyDescription": ShowAssemblyDescription = bValue; break;
                case "ShowAggregateQuoteStatuses": ShowAggregateQuoteStatuses = bValue; break;
                default: ProcessConfiguratorSetting(Name, sValue, bValue); break;
            }
        }
    }
}
