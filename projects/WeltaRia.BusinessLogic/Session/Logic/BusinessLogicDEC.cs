using System.Linq;
using WeltaRia.Data;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of a configurator's DEC mode (the questions, drawing and mulling of a product once chosen).</summary>
    public class BusinessLogicDEC
    {
        public BusinessLogicDEC(ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck)
        {
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        /// <summary>What shows a computed price: it is handed the pricing and the state its caller passed beside it.</summary>
        public delegate void ComputePricingForDisplayDisplayLogic(CustomerPricingOutput pricing, object state);

        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }

        /// <summary>The session prices a configuration for the customer when the settings show customer pricing.</summary>
        public static bool IsCustomerPricingEnabled(clsUser user, ParadigmPlusAppConfig appConfig)
        {
            return appConfig.ShowCustomerPricing;
        }

        /// <summary>A custom mulled unit may be made in debug mode, or by a user granted CreateCustomMulledUnit (as the configurator checks it).</summary>
        public static bool CanCreateCustomMulledUnit(IAppDataAccess dataAccess, clsUser user, bool debugMode)
        {
            return debugMode || (user != null && user.ValidateSecurity("CreateCustomMulledUnit"));
        }

        /// <summary>
        /// A unit is complete in DEC mode when none of its limitations stops it: no hard, required
        /// or error limitation stands.
        /// </summary>
        public static bool DetermineIfUnitComplete(LimitationList limitations, CurrentConfiguratorState state, AWindowGroup windowGroup)
        {
            if (state != CurrentConfiguratorState.DEC)
            {
                return false;
            }

            return !limitations.Any(x => x.LimitationLevel == LimitationLevels.Hard
                                         || x.LimitationLevel == LimitationLevels.Required
                                         || x.LimitationLevel == LimitationLevels.Error);
        }
    }
}
