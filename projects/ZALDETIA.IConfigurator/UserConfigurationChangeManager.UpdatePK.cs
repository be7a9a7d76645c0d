using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia
{
    /// <summary>The kinds of change a configurator session tracks for after the edit.</summary>
    [Flags]
    public enum UserConfigurationChangeWorkflows
    {
        None = 0,
        /// <summary>The answers that become the quote's preferences.</summary>
        PreferenceUpdates = 1,
        /// <summary>The answers that may be applied to the quote's other lines.</summary>
        GlobalChanges = 2
    }

    public partial class UserConfigurationChangeManager
    {
        /// <summary>The workflows this session tracks.</summary>
        public UserConfigurationChangeWorkflows TrackedWorkflows { get; set; }

        // The answers the session suggests, by workflow (a tracked workflow only).
        private readonly Dictionary<UserConfigurationChangeWorkflows, clsPreferencesList> m_suggestedChanges = new Dictionary<UserConfigurationChangeWorkflows, clsPreferencesList>();

        public bool HasSuggestedChanges(UserConfigurationChangeWorkflows workflow)
        {
            return GetSuggestedChanges(workflow).Any(); // clsPreferencesList hides List.Count with a serialized Count
        }

        public clsPreferencesList GetSuggestedChanges(UserConfigurationChangeWorkflows workflow)
        {
            clsPreferencesList changes;
            if ((TrackedWorkflows & workflow) == workflow && m_suggestedChanges.TryGetValue(workflow, out changes))
                return changes;
            return new clsPreferencesList();
        }
    }

    /// <summary>Starts the tracking of a configurator session's changes and applies them after a successful edit.</summary>
    public static class UserConfigurationChangesSessionData
    {
        public static UserConfigurationChangeManager InitializeUserConfigurationChanges(UserConfigurationChangeWorkflows workflows, clsApplicationObject appObject, clsQuotation quote)
        {
            return new UserConfigurationChangeManager { TrackedWorkflows = workflows };
        }

        /// <summary>The suggested preference updates replace the quote's preferences of the same brand, group and name.</summary>
        public static void ProcessUserConfigurationChanges(UserConfigurationChangeManager changes, clsApplicationObject appObject, clsQuotation quote)
        {
            if (changes == null || !changes.HasSuggestedChanges(UserConfigurationChangeWorkflows.PreferenceUpdates))
                return;
            if (quote.ConfiguratorPreferences == null)
                quote.ConfiguratorPreferences = new clsPreferencesList();
            foreach (clsPreferences preference in changes.GetSuggestedChanges(UserConfigurationChangeWorkflows.PreferenceUpdates))
            {
                quote.ConfiguratorPreferences.RemoveAll(old => old.BrandID == preference.BrandID && old.GroupName == preference.GroupName && old.Name == preference.Name);
                quote.ConfiguratorPreferences.Add(preference);
            }
        }
    }
}
