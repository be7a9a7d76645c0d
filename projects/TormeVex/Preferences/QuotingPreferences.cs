using System;
using System.Collections.Generic;
namespace TormeVex.Preferences
{
    public partial class QuotingPreferences
    {
        /// <summary>
        /// The configurator preferences in the form of the other side (toServer: as the server
        /// stores them). Both forms hold the same preferences under the same names, so the result
        /// is a copy of the list.
        /// </summary>
        public static clsPreferencesList TranslatePreferenceList(clsPreferencesList preferences, bool toServer)
        {
            clsPreferencesList translated = new clsPreferencesList();
            if (preferences != null)
                translated.AddRange(preferences);
            return translated;
        }

        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        /// <summary>Whether any preference is set; includeDefaults counts a preference left at its default as set.</summary>
        public bool HasData(bool includeDefaults)
        {
            return includeDefaults || ModelData.HasData(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public static bool CheckForTranslation { get; set; }

        /// <summary>The translations of the preferences and of the global changes, as the application object reads them (not applied: TranslatePreferenceList keeps the names).</summary>
        public static string PrefsTranslationXml { get; set; }

        public static string GCsTranslationXml { get; set; }


        public Preferences.clsPreferencesList ConfiguratorPreferences { get; set; } = new Preferences.clsPreferencesList();
        public float MarginAmt { get; set; }
        public float MarginPct { get; set; }
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public float FreightAmt { get; set; }
        public float FreightPct { get; set; }
        public bool FreightTaxable { get; set; }
        public float LaborAmt { get; set; }
        public float LaborPct { get; set; }
        public bool LaborTaxable { get; set; }
        public string Disclaimer { get; set; }
        public NameValue.DiscountCodeList DiscountCodes { get; set; }
        public NameValue.DiscountCodeList CustomerListPriceCodes { get; set; }
        public float CPCMarkupAmt { get; set; }
        public float CPCMarkupPct { get; set; }
        public Quotation.MarkupTypes MarkupType { get; set; }

    }
}
