using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A form's saved scanning preferences, looked up by name.</summary>
    public class ScanPreferencesList : List<ScanPreferences>
    {
        /// <summary>The form the preferences belong to.</summary>
        public ScanPreferencesEnum ScanPreferencesEnum { get; set; }

        /// <summary>The preference of that name; null when none is saved.</summary>
        public ScanPreferences this[string Name]
        {
            get { return Find(p => p.Name == Name); }
        }
    }
}
