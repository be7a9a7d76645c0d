using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The price mod names translated per culture (LCID), loaded once by the translator or the data access; an entry with LCID 0 marks translation as installed.</summary>
    public static class TranslationHelper
    {
        private static readonly Dictionary<int, Dictionary<string, string>> s_dctPriceMods = new Dictionary<int, Dictionary<string, string>>();

        public static void AddPriceModsTranslation(int lcid, string name, string translatedName)
        {
            lock (s_dctPriceMods)
            {
                Dictionary<string, string> names;
                if (!s_dctPriceMods.TryGetValue(lcid, out names))
                {
                    names = new Dictionary<string, string>();
                    s_dctPriceMods.Add(lcid, names);
                }
                names[name] = translatedName;
            }
        }

        public static bool HasPriceModsTranslations()
        {
            lock (s_dctPriceMods)
            {
                return s_dctPriceMods.Count > 0;
            }
        }
    }
}
