/*
 * Wraps MemoryCache.Default with get-or-create lookups. Each public Get overload differs only in
 * how a freshly acquired value is stored (no policy, an absolute expiry date, a policy built at
 * store time, or an expiry period from now), and all of them pass into one private Get. That
 * method returns a hit straight from the cache; on a miss it calls the acquire delegate, stores
 * the result and reports CacheHit false. With lockAcquire set, the miss path runs under a per-key
 * FENMEROSimpleCacheLock and checks the cache again, so concurrent callers for the same key run
 * acquire once and the rest receive the stored value.
 */
using System;
using System.Runtime.Caching;
using System.Threading;
using System.Collections.Concurrent;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// This is a simple cache that provides two main functions:
    /// 1) In-process locks based on a key
    /// 2) Thread safe caching based on that string key, backed by MemoryCache.Default
    /// </summary>
    public class FENMEROSimpleCache
    {
        /// <summary>
        /// Static, so every FENMEROSimpleCache instance shares the same process-wide entries.
        /// </summary>
        private static readonly ObjectCache Cache = MemoryCache.Default;

        public CacheReturn<T> Get<T>(string key, bool lockAcquire, Func<T> acquire)
        {
            // A null policy stores the entry under the cache's default policy.
            return Get(key, lockAcquire, acquire, (cacheKey, acquiredValue)=>  Cache.Set(cacheKey, acquiredValue, null));
        }

        public CacheReturn<T> Get<T>(string key, DateTime expirationDate, bool lockAcquire, Func<T> acquire)
        {
            return Get(key, lockAcquire, acquire, (cacheKey, acquiredValue) => Cache.Set(cacheKey, acquiredValue, new DateTimeOffset(expirationDate)));
        }

        public CacheReturn<T> Get<T>(string key, Func<CacheItemPolicy> policy, bool lockAcquire, Func<T> acquire)
        {
            // The policy delegate runs once per store, after acquire returns, so it can build
            // fresh expiry values each time.
            return Get(key, lockAcquire, acquire, (cacheKey, acquiredValue) => Cache.Set(cacheKey, acquiredValue, policy()));
        }

        public CacheReturn<T> Get<T>(string key, TimeSpan expirationPeriod, bool lockAcquire, Func<T> acquire)
        {
            // The expiry is fixed when the value is stored: a ten-minute period means ten minutes
            // after acquire finishes, not ten minutes after each read.
            return Get(key, lockAcquire, acquire, (cacheKey, acquiredValue) => Cache.Set(cacheKey, acquiredValue, DateTime.Now.Add(expirationPeriod)));
        }

        private CacheReturn<T> Get<T>(string key , bool lockAcquire, Func<T> acquire, Action<string, object> set)
        {
            var cachedValue = Cache.GetCacheItem(key);
            if (cachedValue != null)
            {
                // The cast to T throws InvalidCastException if a value of another type was stored
                // under the same key.
                return new CacheReturn<T>(cacheHit: true, value: (T)cachedValue.Value);
            }

            if (lockAcquire)
            {
                using (FENMEROSimpleCacheLock.Lock(key))
                {
                    // Second check under the lock: a caller that waited while another thread
                    // acquired the value returns that value instead of running acquire again.
                    cachedValue = Cache.GetCacheItem(key);
                    if (cachedValue != null)
                    {
                        return new CacheReturn<T>(cacheHit: true, value: (T)cachedValue.Value);
                    }

                    // If acquire throws, nothing is stored and the using block still releases the
                    // lock.
                    return new CacheReturn<T>(cacheHit: false, value: Set(key, acquire, set));
                }
            }

            // Without the lock, concurrent misses may each run acquire, and the last store wins.
            return new CacheReturn<T>(cacheHit: false, value: Set(key, acquire, set));
        }

        private T Set<T>(string cacheKey, Func<T> acquire, Action<string, object> set)
        {
            // The value is stored before it is returned, so a later Get finds it as a hit.
            var acquiredValue = acquire();
            set(cacheKey, acquiredValue);
            return acquiredValue;
        }
    }

    public class CacheReturn<T>
    {
        public CacheReturn(bool cacheHit, T value)
        {
            this.CacheHit = cacheHit;
            this.Value = value;
        }

        /// <summary>
        /// Returns whether the value was found in the cache
        /// </summary>
        public bool CacheHit { get; private set; }

        /// <summary>
        /// The cache result.
        /// </summary>
        public T Value { get; private set; }
    }

    /// <summary>
    /// A cache lock that provides per-key locking for the cache.
    /// </summary>
    internal class FENMEROSimpleCacheLock : IDisposable
    {
        #region Static Declaration

        /// <summary>
        /// Holds one single-slot semaphore per key; entries are only ever added, so every distinct
        /// key keeps its semaphore for the life of the process.
        /// </summary>
        private static readonly ConcurrentDictionary<string, SemaphoreSlim> _locks = new ConcurrentDictionary<string, SemaphoreSlim>();
        #endregion

        #region Constructor(s)

        private FENMEROSimpleCacheLock(string uniqueKey)
        {
            // If another thread added the key first, TryAdd does nothing and the indexer returns
            // that thread's semaphore, so all callers for a key share one.
            _locks.TryAdd(uniqueKey, new SemaphoreSlim(1, 1));
            _lock = _locks[uniqueKey];
        }
        #endregion

        #region Static Methods
        /// <summary>
        /// This method acquires a lock object for the cache.  This is useful for guaranteeing single execution of certain cache operations.
        /// </summary>
        /// <param name="uniqueKey"></param>
        /// <returns></returns>
        public static FENMEROSimpleCacheLock Lock(string uniqueKey)
        {
            var fenmeRoSimpleCacheLock = new FENMEROSimpleCacheLock(uniqueKey);
            // Blocks until the key is free. The semaphore is not reentrant, so a thread that
            // already holds a key and asks for it again, for example from inside an acquire
            // delegate, waits forever.
            fenmeRoSimpleCacheLock.Wait();
            return fenmeRoSimpleCacheLock;
        }
        #endregion

        #region Instance Methods

        private void Wait()
        {
            _lock.Wait();
            // Set only after Wait returns, so Dispose releases only a semaphore this instance
            // actually acquired.
            _haveLock = true;
        }


        protected virtual void Dispose(bool disposing)
        {
            // disposedValue ensures repeated Dispose calls release the semaphore at most once.
            if (!disposedValue)
            {
                if (disposing)
                {
                    if (_lock != null && _haveLock)
                    {
                        _lock.Release();
                        _haveLock = false;
                    }
                }

                disposedValue = true;
            }
        }

        #endregion

        #region IDisposable Support
        #region Instance Fields
        private readonly SemaphoreSlim _lock;
        private bool _haveLock = false;

        private bool disposedValue = false;


        #endregion

        public void Dispose()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
        }
        #endregion
    }
}
