using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>Starts the tracking of a configurator session's changes and applies them after a successful edit.</summary>
    public static class UserConfigurationChangesSessionData
    {
        /// <summary>The touch quote assessments pass true for assessment, which the tracking does not read.</summary>
        public static UserConfigurationChangeManager InitializeUserConfigurationChanges(UserConfigurationChangeWorkflows workflows, clsApplicationObject appObject, clsQuotation quote, bool assessment = false)
        {
            return new UserConfigurationChangeManager { TrackedWorkflow = workflows };
        }

        /// <summary>The suggested preference updates replace the quote's preferences of the same brand and name.</summary>
        public static void ProcessUserConfigurationChanges(UserConfigurationChangeManager changes, clsApplicationObject appObject, clsQuotation quote)
        {
            if (changes == null || !changes.HasSuggestedChanges(UserConfigurationChangeWorkflows.PreferenceUpdates))
                return;
            if (quote.ConfiguratorPreferences == null)
                quote.ConfiguratorPreferences = new clsPreferencesList();
            foreach (clsPreferences preference in changes.GetSuggestedChanges(UserConfigurationChangeWorkflows.PreferenceUpdates).Select(c => c.ToPreference()))
            {
                quote.ConfiguratorPreferences.RemoveAll(old => old.BrandID == preference.BrandID && old.Name == preference.Name);
                quote.ConfiguratorPreferences.Add(preference);
            }
        }
    }
}
