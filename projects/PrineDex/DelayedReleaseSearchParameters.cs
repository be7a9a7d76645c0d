namespace PrineDex
{
    /// <summary>
    /// Used for releasing Quotes/Line Items to backoffice
    /// </summary>
    public class DelayedReleaseSearchParameters
    {
        /// <summary>
        /// Type of Set Up Charge
        /// </summary>
        public SetupChargeTypeCode SetupChargeType;
        /// <summary>
        /// Client name
        /// </summary>
        public string ClientName;
        /// <summary>
        /// Address
        /// </summary>
        public string Address;
        /// <summary>
        /// City
        /// </summary>
        public string City;
        /// <summary>
        /// State
        /// </summary>
        public string State;
        /// <summary>
        /// Postal Code
        /// </summary>
        public string PostalCode;
        /// <summary>
        /// Quote Number
        /// </summary>
        public string QuoteNum;

        /// <summary>
        /// Type of Set Up Charge
        /// </summary>
        /// <param name="SetupChargeType"></param>
        public DelayedReleaseSearchParameters(SetupChargeTypeCode SetupChargeType)
        {
            // Only the setup charge type is required; every other criterion starts null, meaning
            // "match anything".
            this.SetupChargeType = SetupChargeType;
            ClientName = null;
            Address = null;
            City = null;
            PostalCode = null;
            QuoteNum = null;
        }
    }
}
