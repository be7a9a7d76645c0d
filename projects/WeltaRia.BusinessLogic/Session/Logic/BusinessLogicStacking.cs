using System;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The rules of stacking a window set beside or on the units of a window group.</summary>
    public static class BusinessLogicStacking
    {
        /// <summary>
        /// The offered sites that were selected (by ID, in the order offered); a stack needs at
        /// least one, else it is a hard error with a message for the user.
        /// </summary>
        public static StackingValidation ValidateStacking(AWindowGroup windowGroup, MullingSiteList mullingSites, List<Guid> selectedMullingSiteIDs,
            out MullingSiteList selectedMullingSites, out string messageToHostUser)
        {
            selectedMullingSites = new MullingSiteList(mullingSites.FindAll(site => selectedMullingSiteIDs.Contains(site.ID)));
            messageToHostUser = null;
            if (selectedMullingSites.Count == 0)
            {
                messageToHostUser = Resources.Strings.InvalidSelectionNoUnitSelected;
                return StackingValidation.HardError;
            }

            return StackingValidation.OK;
        }

        /// <summary>How many units wide the new window set is: its windows side by side.</summary>
        public static int GetNewWindowsetNumberWide(BeforeStackingRulesDisplayedParameters parameters)
        {
            return parameters.NewWindowSet.Windows.Count;
        }

        /// <summary>A unit can be aligned on stacking points of its own only where there is a lower window set to align to.</summary>
        public static bool AllowCustomAlignment(BeforeStackingRulesDisplayedParameters parameters)
        {
            return parameters.LowerWindowset != null && parameters.NewWindowSet != null;
        }

        /// <summary>
        /// How the new window set stacks on the lower one: one wide, matching the lower unit when
        /// both are as many units wide, else custom.
        /// </summary>
        public static StackingTypes DetermineSideBySideStackingType(BeforeStackingRulesDisplayedParameters parameters, bool allowCustomAlignment)
        {
            var numberWide = GetNewWindowsetNumberWide(parameters);
            if (numberWide <= 1)
            {
                return StackingTypes.OneWide;
            }

            if (parameters.LowerWindowset != null && parameters.LowerWindowset.Windows.Count == numberWide)
            {
                return StackingTypes.MatchLowerUnit;
            }

            return allowCustomAlignment && AllowCustomAlignment(parameters) ? StackingTypes.CustomAlignment : StackingTypes.Custom;
        }
    }
}
