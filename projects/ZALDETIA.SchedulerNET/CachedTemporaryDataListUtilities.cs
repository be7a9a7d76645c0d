/*
 * Groups ten named temporary data lists, each a thin view over a shared ObjectCache in which every
 * entry's key is scoped by the list's name. CachedTemporaryDataList decides once, at construction,
 * how keys are scoped (cache regions when the store supports them, otherwise a "name::key" prefix)
 * and which expiration policy every later Add will use. The default store is the process-wide
 * MemoryCache.Default, so two lists built with the same name read and write the same entries,
 * whether they belong to one utilities object or to different ones.
 */
using System;
using System.Runtime.Caching;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Holds the cached temporary data lists used while building quote reports.
    /// </summary>
    public class CachedTemporaryDataListUtilities
    {
        public CachedTemporaryDataList TemporaryDataListQuoteHeader;
        public CachedTemporaryDataList TemporaryDataListContact;
        public CachedTemporaryDataList TemporaryDataListLIImage;
        public CachedTemporaryDataList TemporaryDataListLIMImage;
        public CachedTemporaryDataList TemporaryDataListLISpecialUnitImage;
        public CachedTemporaryDataList TemporaryDataListLIAdditionalDrawing;
        public CachedTemporaryDataList TemporaryDataListLIMAdditionalDrawing;
        public CachedTemporaryDataList TemporaryDataListQuoteNotes;
        public CachedTemporaryDataList TemporaryDataListLINotes;
        public CachedTemporaryDataList TemporaryDataListLIExtraData;

        /// <summary>
        /// Each list uses the one-argument constructor, so it lives in MemoryCache.Default with the
        /// sliding expiration from CacheConstants; a new utilities object therefore sees entries an
        /// earlier one added under the same names until they expire.
        /// </summary>
        public CachedTemporaryDataListUtilities()
        {
            TemporaryDataListQuoteHeader = new CachedTemporaryDataList("QUOTE_HEADER");
            TemporaryDataListContact = new CachedTemporaryDataList("CONTACT");
            TemporaryDataListLIImage = new CachedTemporaryDataList("LI_UNIT_DRAWING");
            TemporaryDataListLIMImage = new CachedTemporaryDataList("LIM_UNIT_DRAWING");
            TemporaryDataListLISpecialUnitImage = new CachedTemporaryDataList("LI_SPECIAL_ORDER_DRAWING");
            TemporaryDataListLIAdditionalDrawing = new CachedTemporaryDataList("LI_ADDITIONAL_DRAWING");
            TemporaryDataListLIMAdditionalDrawing = new CachedTemporaryDataList("LIM_ADDITIONAL_DRAWING");
            TemporaryDataListQuoteNotes = new CachedTemporaryDataList("QUOTE_NOTES");
            TemporaryDataListLINotes = new CachedTemporaryDataList("LI_NOTES");
            TemporaryDataListLIExtraData = new CachedTemporaryDataList("LI_EXTRA_DATA");
        }

        /// <summary>
        /// Only drops this object's references: the entries stay in the backing cache until they
        /// expire or are removed, and any member called through a cleared field throws
        /// NullReferenceException until the field is reassigned.
        /// </summary>
        public void Clear()
        {
            if (TemporaryDataListQuoteHeader != null) { TemporaryDataListQuoteHeader = null; }
            if (TemporaryDataListContact != null) { TemporaryDataListContact = null; }
            if (TemporaryDataListLIImage != null) { TemporaryDataListLIImage = null; }
            if (TemporaryDataListLIMImage != null) { TemporaryDataListLIMImage = null; }
            if (TemporaryDataListLISpecialUnitImage != null) { TemporaryDataListLISpecialUnitImage = null; }
            if (TemporaryDataListLIAdditionalDrawing != null) { TemporaryDataListLIAdditionalDrawing = null; }
            if (TemporaryDataListLIMAdditionalDrawing != null) { TemporaryDataListLIMAdditionalDrawing = null; }
            if (TemporaryDataListQuoteNotes != null) { TemporaryDataListQuoteNotes = null; }
            if (TemporaryDataListLINotes != null) { TemporaryDataListLINotes = null; }
            if (TemporaryDataListLIExtraData != null) { TemporaryDataListLIExtraData = null; }
        }
    }

    public class CachedTemporaryDataList
    {
        private CachedTemporaryDataList.ITemoraryDataListCache _cache;
        /// <summary>
        /// Set once in the constructor to one of the three Get*Policy methods and called on every
        /// Add, so each entry gets its own fresh CacheItemPolicy.
        /// </summary>
        private Func<CacheItemPolicy> GetPolicy;
        private string _name;
        private TimeSpan? _slidingExpiration;
        private TimeSpan? _absoluteExpirationOffset;

        /// <summary>
        /// A call with only a name binds to this overload rather than the one with optional
        /// parameters, so such lists get a sliding expiration instead of none.
        /// </summary>
        public CachedTemporaryDataList(string name) : this(MemoryCache.Default, name, CacheConstants.DEFAULT_SLIDING_EXPIRATION) { }
        /// <summary>
        /// Reached only when an expiration argument is passed; passing null for both gives entries
        /// with no expiration.
        /// </summary>
        public CachedTemporaryDataList(string name, TimeSpan? slidingExpiration = default, TimeSpan? absoluteExpirationOffset = default) : this(MemoryCache.Default, name, slidingExpiration, absoluteExpirationOffset) { }

        public CachedTemporaryDataList(ObjectCache backingStore, string name, TimeSpan? slidingExpiration = default, TimeSpan? absoluteExpirationOffset = default)
        {
            _name = name;

            if (slidingExpiration.HasValue && absoluteExpirationOffset.HasValue)
                throw new ArgumentException("Cannot specify both a sliding expiration and an absolute expiration");

            _slidingExpiration = slidingExpiration;
            _absoluteExpirationOffset = absoluteExpirationOffset;


            // MemoryCache does not report CacheRegions, so with the default store the compound-key
            // adapter is the one used.
            if (backingStore.DefaultCacheCapabilities.HasFlag(DefaultCacheCapabilities.CacheRegions))
            {
                _cache = new RegionCache(backingStore, _name);
            }
            else
            {
                _cache = new CompoundKeyCache(backingStore, _name);
            }

            if (_slidingExpiration.HasValue)
                GetPolicy = GetSlidingPolicy;
            else if (_absoluteExpirationOffset.HasValue)
                GetPolicy = GetAbsolutePolicy;
            else
                GetPolicy = GetEmptyPolicy;
        }

        /// <summary>
        /// Returns null both when the key is missing and when the stored value is not a
        /// TemporaryData.
        /// </summary>
        public TemporaryData this[string key] => _cache.Get(key);

        /// <summary>
        /// The entry is keyed by item.Key1; ObjectCache.Add does not overwrite, so a second item
        /// with an existing Key1 leaves the first in place and the false result is discarded.
        /// </summary>
        public void Add(TemporaryData item)
        {
            _cache.Add(item.Key1, item, GetPolicy());
        }

        public bool Contains(string key)
        {
            return _cache.Contains(key);
        }

        public TemporaryData FindBy(string key)
        {
            return _cache.FindBy(key);
        }

        /// <summary>
        /// True only when an entry was actually removed, because ObjectCache.Remove returns the
        /// removed value or null.
        /// </summary>
        public bool Remove(string key)
        {
            return _cache.Remove(key);
        }

        #region Get Policy methods
        /// <summary>
        /// The deadline is fixed when the entry is added: with a 10-minute offset the entry expires
        /// 10 minutes after that Add, however often it is read.
        /// </summary>
        private CacheItemPolicy GetAbsolutePolicy() => new CacheItemPolicy
        {
            AbsoluteExpiration = DateTime.Now + _absoluteExpirationOffset.Value
        };

        /// <summary>
        /// No expiration is set, so entries stay until removed or evicted by the cache under memory
        /// pressure.
        /// </summary>
        private CacheItemPolicy GetEmptyPolicy() => new CacheItemPolicy();

        private CacheItemPolicy GetSlidingPolicy() => new CacheItemPolicy
        {
            SlidingExpiration = _slidingExpiration.Value
        };
        #endregion

        private interface ITemoraryDataListCache
        {
            bool Add(string key, TemporaryData value, CacheItemPolicy policy);
            bool Contains(string key);
            TemporaryData FindBy(string key);
            TemporaryData Get(string key);
            bool Remove(string key);
        }

        /// <summary>
        /// Used when the store has no regions: list "CONTACT" and key "42" become the store key
        /// "CONTACT::42".
        /// </summary>
        private class CompoundKeyCache : ITemoraryDataListCache
        {
            private ObjectCache _cache;
            private string _name;

            public CompoundKeyCache(ObjectCache store, string name)
            {
                _cache = store;
                _name = name;
            }
            public bool Add(string key, TemporaryData value, CacheItemPolicy policy) => _cache.Add(MakeKey(key), value, policy);

            public bool Contains(string key) => _cache.Contains(MakeKey(key));

            /// <summary>
            /// If the entry expires between Contains and Get, the as-cast of the missing value
            /// still yields null rather than failing.
            /// </summary>
            public TemporaryData FindBy(string key)
            {
                var key1 = MakeKey(key);
                if (_cache.Contains(key1))
                {
                    return _cache.Get(key1) as TemporaryData;
                }
                return null;
            }

            public TemporaryData Get(string key) => _cache.Get(MakeKey(key)) as TemporaryData;

            public bool Remove(string key) => _cache.Remove(MakeKey(key)) != null;

            private string MakeKey(string key) => $"{_name}::{key}";
        }

        /// <summary>
        /// The list name serves as the region name, so keys only need to be unique within one list.
        /// </summary>
        private class RegionCache : ITemoraryDataListCache
        {
            private ObjectCache _cache;
            private string _region;

            public RegionCache(ObjectCache store, string region)
            {
                _cache = store;
                _region = region;
            }
            public bool Add(string key, TemporaryData value, CacheItemPolicy policy) => _cache.Add(key, value, policy, _region);

            public bool Contains(string key) => _cache.Contains(key, _region);

            public TemporaryData FindBy(string key)
            {
                if (_cache.Contains(key, _region))
                {
                    return _cache.Get(key, _region) as TemporaryData;
                }
                return null;
            }
            public TemporaryData Get(string key) => _cache.Get(key, _region) as TemporaryData;

            public bool Remove(string key) => _cache.Remove(key, _region) != null;
        }
    }
}
