using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// The base of a customer's programming points: the hooks that the quoting host raises with the
    /// parameter classes of this library. A customer assembly derives from it and overrides the hooks
    /// it needs; the host loads that class by name and raises the hooks on it.
    /// </summary>
    public abstract partial class AProgrammingPoints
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

        /// <summary>
        /// Set by a hook that changed the quote on screen; the host then shows the quote again and
        /// clears it.
        /// </summary>
        public bool RefreshQuote { get; set; }

        /// <summary>Raised when the client starts, once the user is signed in, before its main window is built.</summary>
        public virtual void BeforeLaunchBraberen(BeforeLaunchBraberenInfo launchInfo)
        {
        }

        /// <summary>Raised once the client's main window is built.</summary>
        public virtual void AfterLaunchBraberen(AfterLaunchBraberenInfo launchInfo)
        {
        }

        /// <summary>Before an alternate is cloned from the quote. By default it is made, with the price override form.</summary>
        public virtual BeforeCreateAlternateResults BeforeCreateAlternate(BeforeCreateAlternateParameters parameters)
        {
            return new BeforeCreateAlternateResults();
        }

        /// <summary>Once the alternate's lines are chosen. Returning false abandons the alternate.</summary>
        public virtual bool DuringCreateAlternateAfterLinesSelected(clsQuotation newQuote, clsApplicationObject appObject)
        {
            return true;
        }

        /// <summary>Before the alternate's lines are updated. By default they are.</summary>
        public virtual SkipUpdatePKResults BeforeAlternateQuoteWarning(BeforeAlternateQuoteWarningParam parameters)
        {
            return new SkipUpdatePKResults();
        }

        /// <summary>Once an alternate is built, before it is saved. Returning false abandons it.</summary>
        public virtual bool AfterCreateAlternate(AfterQuoteCopyOrAlternateInfo Params)
        {
            return true;
        }

        /// <summary>Before a quote is copied. Returning false stops the copy.</summary>
        public virtual bool BeforeQuoteCopy(clsQuotation quote, clsApplicationObject appObject)
        {
            return true;
        }

        /// <summary>While a quote is copied, before its lines are updated. By default nothing is skipped.</summary>
        public virtual DuringCopyQuoteBeforeUpdateResults DuringCopyQuoteBeforeUpdateWithOutput(DuringCopyQuoteBeforeUpdateParameters Param)
        {
            return new DuringCopyQuoteBeforeUpdateResults();
        }

        /// <summary>While a quote is copied, once the override prices to keep are chosen. By default the host's choice stands.</summary>
        public virtual SkipUpdatePKResults DuringCopyQuoteAfterPriceOverrideForm(DuringCopyQuoteAfterPriceOverrideParameters parameters)
        {
            return new SkipUpdatePKResults { SkipUpdatePK = parameters.SkipUpdatePK };
        }

        /// <summary>Before a quote's lines are updated to the latest product knowledge. Returning false stops the operation.</summary>
        public virtual bool BeforeQuoteUpdatePK(BeforeAndAfterQuoteUpdatePKInfo param)
        {
            return true;
        }

        /// <summary>After a quote's lines are updated to the latest product knowledge. Returning false stops the operation.</summary>
        public virtual bool AfterQuoteUpdatePK(BeforeAndAfterQuoteUpdatePKInfo Parameters)
        {
            return true;
        }

        /// <summary>Before a quote is saved.</summary>
        public virtual bool BeforeQuoteSaveEvent(SaveQuoteInfo Param)
        {
            return true;
        }

        /// <summary>After a quote is saved.</summary>
        public virtual bool AfterQuoteSaveEvent(SaveQuoteInfo Param)
        {
            return true;
        }

        /// <summary>Carries out a suggestion's action on the quote. By default there is nothing to do.</summary>
        public virtual bool SuggestionTriggeredAction(SuggestionTriggeredActionParameters parameters)
        {
            return true;
        }

        /// <summary>After a line item master is added to the quote for good.</summary>
        public virtual bool AfterNewLineItemForReal(NewLineItemInfo newLineItemInfo)
        {
            return true;
        }
    }
}
