namespace WeltaRia.BusinessLogic
{
    public static partial class ConfigurationSessionHelper
    {
        /// <summary>
        /// Stacks a window set beside the units at the mulling sites: a unit being changed is first
        /// replaced at its place; the new set joins the group, its stacking type is set, and it is
        /// mulled at each site. False when there is no site. Custom alignment is not offered here.
        /// The copied unit, the session's parameters and the display units are not read.
        /// </summary>
        public static bool PerformSideBySideStackingLogic(AWindowset newWindowset, bool existingWindowset, int existingWindowsetIndex,
            MullingSiteList mullingSites, bool copyingUnit, AWindowset copiedUnit, BeforeStackingRulesDisplayedParameters.StackingRulesMode stackingRulesMode,
            AddFormBusinessLogic addFormBusinessLogic, AWindowGroup windowGroup, ConfigurationSessionParameters configurationSessionParameters,
            NumericDisplayParameters numericDisplayParameters)
        {
            if (mullingSites == null || mullingSites.Count == 0)
            {
                return false;
            }

            if (existingWindowset)
            {
                addFormBusinessLogic.PerformChangeUnitFinish(windowGroup, newWindowset, existingWindowsetIndex);
            }

            var parameters = new SideBySideStackingParams(windowGroup, newWindowset, mullingSites, copyingUnit);
            parameters.BeforeStackingRulesDisplayed.Mode = stackingRulesMode;
            addFormBusinessLogic.PerformSideBySideInitialLogic(parameters);
            addFormBusinessLogic.PerformBeforeSideBySideStackStart(parameters);
            newWindowset.StackingType = BusinessLogicStacking.DetermineSideBySideStackingType(parameters.BeforeStackingRulesDisplayed, false);
            addFormBusinessLogic.PerformBeforeSideBySideStackFinish(parameters, true);
            return true;
        }

        /// <summary>
        /// A window set's pending request to add a window, before the group is updated. Nothing in
        /// the model holds such a request, so nothing is done.
        /// </summary>
        public static void ProcessWindowsetAddWindow(AWindowGroup windowGroup, ConfigurationSessionParameters configInfo,
            AddFormBusinessLogic addFormBusinessLogic, NumericDisplayParameters numericDisplayParameters)
        {
        }
    }
}
