using System;
using System.Collections.Generic;
using TormeVex.Preferences;

namespace WeltaRia.Data
{
    /// <summary>The preferences of the attribute display, split into dimension and other preferences.</summary>
    public static class AttributeDisplayData
    {
        /// <summary>
        /// The preferences by name (without regard to case): those under a "Dimension" header
        /// apart from the others; headerFilter, when given, keeps only the preferences it accepts.
        /// </summary>
        public static void GetPreferenceLookupDictionary(clsPreferencesList preferences, out IDictionary<string, clsPreferences> dimensionPreferences,
            out IDictionary<string, clsPreferences> nonDimensionPreferences, Predicate<clsPreferences> headerFilter = null)
        {
            dimensionPreferences = new Dictionary<string, clsPreferences>(StringComparer.OrdinalIgnoreCase);
            nonDimensionPreferences = new Dictionary<string, clsPreferences>(StringComparer.OrdinalIgnoreCase);
            if (preferences == null)
            {
                return;
            }
            foreach (clsPreferences preference in preferences)
            {
                if (preference.Name == null || (headerFilter != null && !headerFilter(preference)))
                {
                    continue;
                }
                bool dimension = preference.HeaderName != null && preference.HeaderName.IndexOf("Dimension", StringComparison.OrdinalIgnoreCase) >= 0;
                (dimension ? dimensionPreferences : nonDimensionPreferences)[preference.Name] = preference;
            }
        }
    }
}
