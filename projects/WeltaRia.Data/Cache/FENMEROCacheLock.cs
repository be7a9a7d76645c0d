/*
 * Serializes work per string key: Lock finds or creates a one-slot semaphore for the key in a
 * process-wide dictionary and blocks until it is free. It then returns an object whose Dispose
 * releases the semaphore, so callers wrap the guarded section in a using block.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;

namespace WeltaRia.Data.Cache
{
    internal class FENMEROCacheLock : IDisposable
    {
        private static readonly ConcurrentDictionary<string, SemaphoreSlim> _locks; 

        private readonly SemaphoreSlim _lock;
        private bool _haveLock;

        static FENMEROCacheLock()
        {
            _locks  = new ConcurrentDictionary<string, SemaphoreSlim>();
        }

        private FENMEROCacheLock(string uniqueKey)
        {
            // If another thread added the key first, TryAdd does nothing and the indexer returns
            // that thread's semaphore, so every instance for one key shares one semaphore.
            _locks.TryAdd(uniqueKey, new SemaphoreSlim(1, 1));
            _lock = _locks[uniqueKey];
        }

        public static FENMEROCacheLock Lock(string uniqueKey)
        {
            var fenmeroCacheLock = new FENMEROCacheLock(uniqueKey);
            fenmeroCacheLock.Wait();

            return fenmeroCacheLock;
        }

        private void Wait()
        {
            _lock.Wait();
            _haveLock = true;

        }

        #region IDisposable Support
        private bool disposedValue; // To detect redundant calls

        protected virtual void Dispose(bool disposing)
        {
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

        public void Dispose()
        {
            Dispose(true);
        }
        #endregion
    }
}
