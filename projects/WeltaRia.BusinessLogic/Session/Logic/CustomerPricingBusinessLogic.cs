using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The customer pricing logic of a configuration session: the price each answer would give.</summary>
    public class CustomerPricingBusinessLogic
    {
        public CustomerPricingBusinessLogic(ConfiguratorAppObject appObject)
        {
            AppObject = appObject;
        }

        public ConfiguratorAppObject AppObject { get; private set; }

        /// <summary>Answers show the customer price they would give when customer pricing is on and the settings show its difference on answers.</summary>
        public static bool IsPredictivePricingEnabled(clsUser user, ParadigmPlusAppConfig appConfig)
        {
            return BusinessLogicDEC.IsCustomerPricingEnabled(user, appConfig) && appConfig.ShowCustomerPriceDifferenceOnAnswers;
        }

        /// <summary>
        /// The price an answer would give. Neither the session's pricing nor an answer's holds a
        /// price, so none is predicted: the pricing is not valid, as when predictive pricing is off.
        /// </summary>
        public static void CalculatePredictivePricing(object state, AnswerPredictionParameters parameters, ConfigurationSessionParameters configInfo,
            NumericDisplayParameters numericDisplayParameters, ref TormeVex.Quotation.clsQuotation workerQuote, out AnswerPricing pricing)
        {
            pricing = new AnswerPricing { PricingValid = false };
        }
    }
}
