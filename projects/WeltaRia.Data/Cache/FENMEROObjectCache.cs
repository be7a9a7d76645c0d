/*
 * Caches values in the process-wide MemoryCache under keys built from a version and brand prefix,
 * an item type and a key. Each public Get overload only decides how a value is stored, then
 * delegates to the private Get. That method returns a hit directly, or on a miss calls the acquire
 * delegate, stores its result and reports that it was not cached. With lockAcquire, a per-key
 * FENMEROCacheLock makes concurrent misses for one key run acquire once, while the others read the
 * stored value. Purge and Enumeratate touch only FENMERO-prefixed entries in the shared cache.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Caching;
using System.Security.Cryptography;

namespace WeltaRia.Data.Cache
{
    internal class FENMEROObjectCache
    {
        private static readonly ObjectCache _cache;

        private readonly string _cachePrefixKey;

        private readonly FENMEROObjectCacheKeyGenerator _cacheKeyGenerator;

        static FENMEROObjectCache()
        {
            _cache = MemoryCache.Default;
        }

        /// <summary>
        /// Removes only entries with the FENMERO prefix; other users of the default cache are left
        /// alone.
        /// </summary>
        public static void Purge()
        {
            var allEntries = _cache.Where((KeyValuePair<string, object> entry) => FENMEROObjectCacheKeyGenerator.IsFENMEROCacheKey(entry.Key));
            foreach (var entry in allEntries)
            {
                _cache.Remove(entry.Key);
            }
        }

        public static IEnumerable<KeyValuePair<string, object>> Enumeratate()
        {
            return _cache.Where((KeyValuePair<string, object> entry) => FENMEROObjectCacheKeyGenerator.IsFENMEROCacheKey(entry.Key));
        }

        public FENMEROObjectCache(int pkversion, int brandID)
        {
            // For example, version 5 and brand 12 give prefix "5|12", so instances for different
            // versions or brands never see each other's entries.
            _cachePrefixKey = string.Join("|", pkversion, brandID);
            _cacheKeyGenerator = new FENMEROObjectCacheKeyGenerator(_cachePrefixKey);
        }

        public CacheReturn<T> Get<T>(string itemType, string key, bool lockAcquire, Func<T> acquire)
        {
            // A null policy stores the entry with no expiration time.
            return this.Get<T>(itemType, key, lockAcquire, acquire, (cacheKey, acquiredValue) => _cache.Set(cacheKey, acquiredValue, null));
        }

        public CacheReturn<T> Get<T>(string itemType, string key, DateTime expirationDate, bool lockAcquire, Func<T> acquire)
        {
            return this.Get<T>(itemType, key, lockAcquire, acquire, (cacheKey, acquiredValue) => _cache.Set(cacheKey, acquiredValue, expirationDate));
        }

        public CacheReturn<T> Get<T>(string itemType, string key, Func<CacheItemPolicy> policy, bool lockAcquire, Func<T> acquire)
        {
            return this.Get<T>(itemType, key, lockAcquire, acquire, (cacheKey, acquiredValue) => _cache.Set(cacheKey, acquiredValue, policy()));
        }

        public CacheReturn<T> Get<T>(string itemType, string key, TimeSpan expirationPeriod, bool lockAcquire, Func<T> acquire)
        {
            // DateTime.Now is read when the value is stored, after acquire returns, so a
            // ten-minute period gives an absolute expiry ten minutes after storing.
            return this.Get<T>(itemType, key, lockAcquire, acquire, (cacheKey, acquiredValue) => _cache.Set(cacheKey, acquiredValue, DateTime.Now.Add(expirationPeriod)));
        }

        public void Remove<T>(string itemType, string key)
        {
            var cacheKey = _cacheKeyGenerator.GenerateCacheKey(itemType, key);

            _cache.Remove(cacheKey);
        }

        public void Clear<T>(string itemType)
        {
            // Matches only this instance's prefix and the given type; the "]]" after the type
            // keeps type "Tile" from also clearing "Tiles".
            var allEntries = _cache.Where((KeyValuePair<string, object> entry) => _cacheKeyGenerator.IsGeneratedCacheKey(itemType, entry.Key));
            foreach (var entry in allEntries)
            {
                _cache.Remove(entry.Key);
            }
        }

        private CacheReturn<T> Get<T>(string itemType, string key, bool lockAcquire, Func<T> acquire, Action<string, object> set)
        {
            var cacheKey = _cacheKeyGenerator.GenerateCacheKey(itemType, key);

            var cachedItem = _cache.GetCacheItem(cacheKey);
            if (cachedItem != null)
            {
                // The same type and key must always be read with the same T, or this cast throws.
                return new CacheReturn<T>(true, (T)cachedItem.Value);
            }

            if (lockAcquire)
            {
                using (FENMEROCacheLock.Lock(cacheKey))
                {
                    // Checked again under the lock because a thread that held it earlier may have
                    // stored the value in the meantime.
                    cachedItem = _cache.GetCacheItem(cacheKey);
                    if (cachedItem != null)
                    {
                        return new CacheReturn<T>(true, (T)cachedItem.Value);
                    }

                    return new CacheReturn<T>(false, this.Set(cacheKey, acquire, set));
                }
            }
            return new CacheReturn<T>(false, this.Set(cacheKey, acquire, set));
        }

        private T Set<T>(string cacheKey, Func<T> acquire, Action<string, object> set)
        {
            var newValue = acquire();
            // Null results are not stored, so the next Get for the key calls acquire again.
            if (newValue != null)
            {
                set(cacheKey, newValue);
            }

            return newValue;
        }
    }

    public class CacheReturn<T>
    {
        public CacheReturn(bool cacheHit, T value)
        {
            CacheHit = cacheHit;
            Value = value;
        }
        public bool CacheHit { get; private set; }
        public T Value { get; private set; }
    }
}
