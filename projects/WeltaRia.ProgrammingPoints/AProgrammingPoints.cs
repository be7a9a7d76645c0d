namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// The base of a customer's programming points: the hooks that the quoting host raises with the
    /// parameter classes of this library. A customer assembly derives from it and overrides the hooks
    /// it needs; the host loads that class by name and raises the hooks on it.
    /// </summary>
    public abstract class AProgrammingPoints
    {
        /// <summary>
        /// Lets the customer show another text for a price. Returns true when it set
        /// OveriddenPriceToDisplay; by default the intended price is shown.
        /// </summary>
        public virtual bool OverridePricingDisplay(PricingDisplayControlParameters parameters)
        {
            return false;
        }

        /// <summary>
        /// Lets the customer describe a line's promotions. Returns true when it set
        /// PromotionDescription; by default no promotion text is shown.
        /// </summary>
        public virtual bool TranslateCustomerPromotionText(CustomerPromotionsInfoParam parameters)
        {
            return false;
        }

        /// <summary>
        /// Lets the customer narrow the users who may service a quote. By default the list is null,
        /// and every offered user stays.
        /// </summary>
        public virtual GetUsersToServiceQuoteResultsParameters GetUsersToServiceQuote(GetUsersToServiceQuoteParameters parameters)
        {
            return new GetUsersToServiceQuoteResultsParameters();
        }

        /// <summary>
        /// Lets the customer e-mail the report shown in the report viewer; a Message it sets is shown
        /// afterwards. By default nothing is sent.
        /// </summary>
        public virtual void SendEmailFromReportForm(ReportFormIntegrationParameters parameters)
        {
        }

        /// <summary>
        /// Lets the customer print the special order contract of the report viewer's quote. Returns
        /// true when it printed (the quote is then saved); otherwise its Message is shown, or the user
        /// is offered to add a contact when it sets DisplayAddContactMessage. By default nothing prints.
        /// </summary>
        public virtual bool PrintSpecialOrderContractFromReportForm(ReportFormIntegrationParameters parameters)
        {
            return false;
        }
    }
}
