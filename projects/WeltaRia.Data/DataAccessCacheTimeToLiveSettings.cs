using System;
using System.Collections.Generic;
using System.Xml;
using WeltaRia;

namespace WeltaRia.Data
{
    /// <summary>
    /// Which lookups the data access caches and for how long: the brand configuration's
    /// EnableDataAccessCache turns the cache on, and its DataAccessCacheTimeToLiveSettings section
    /// gives each kind of lookup a sliding time to live in minutes as an attribute named after the
    /// kind (for example ProductTree="30"); 0 turns that kind off. A kind not named keeps
    /// DefaultMinutes, or 20 minutes.
    /// </summary>
    public class DataAccessCacheTimeToLiveSettings
    {
        /// <summary>The kinds of lookup the data access caches.</summary>
        public enum CacheTypes
        {
            ProductTree,
            PKClientGroupingIds,
            ProductLists,
            ProductListKeywords,
            ProductFilters,
            AttributeTableFormat,
            EntryDoorTemplate,
            QuestionExtraFields,
            GlobalSystemSetting,
            AttributeDictionary,
            Attribute,
            Pricing,
            LookupAttributesByAttr1And2,
            LookupAttribute,
            Price
        }

        private const double DEFAULT_MINUTES = 20;
        private readonly bool m_bEnabled;
        private readonly Dictionary<CacheTypes, TimeSpan> m_dctTimeToLive = new Dictionary<CacheTypes, TimeSpan>();

        public DataAccessCacheTimeToLiveSettings(ParadigmPlusAppConfig appConfig)
        {
            m_bEnabled = appConfig != null && appConfig.EnableDataAccessCache;
            double defaultMinutes = DEFAULT_MINUTES;
            XmlElement section = null;
            if (appConfig != null && !string.IsNullOrEmpty(appConfig.DataAccessCacheTimeToLiveSetting))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(appConfig.DataAccessCacheTimeToLiveSetting);
                section = doc.DocumentElement;
                double minutes;
                if (double.TryParse(section.GetAttribute("DefaultMinutes"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out minutes))
                {
                    defaultMinutes = minutes;
                }
            }
            foreach (CacheTypes type in Enum.GetValues(typeof(CacheTypes)))
            {
                double minutes;
                if (section == null || !double.TryParse(section.GetAttribute(type.ToString()), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out minutes))
                {
                    minutes = defaultMinutes;
                }
                m_dctTimeToLive[type] = TimeSpan.FromMinutes(minutes);
            }
        }

        /// <summary>True when the cache is on and this kind has a time to live.</summary>
        public bool Enabled(CacheTypes cacheType)
        {
            return m_bEnabled && m_dctTimeToLive[cacheType] > TimeSpan.Zero;
        }

        /// <summary>How long an entry of this kind stays after its last use.</summary>
        public TimeSpan TimeToLive(CacheTypes cacheType)
        {
            return m_dctTimeToLive[cacheType];
        }
    }
}
