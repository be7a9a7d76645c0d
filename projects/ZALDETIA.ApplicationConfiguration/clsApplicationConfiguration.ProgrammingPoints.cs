namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the customer's programming points read.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Whether the client works a quote's lead times out with the configurators on this machine.</summary>
        public bool GenerateLeadTimesLocally { get; private set; }

        /// <summary>The quote header's configurable fields (the CustomQuoteHeader element); none when the file has no such element.</summary>
        public BaseQuoteHeaderConfiguration baseQuoteHeaderConfiguration { get; private set; } = new BaseQuoteHeaderConfiguration("<CustomQuoteHeader />");
    }
}
