/*
 * Exercises Get on the cache. A first call for a key runs the acquire delegate and reports a miss,
 * and a later call returns the stored value as a hit. With the bool set to true, six concurrent
 * first calls must run acquire only once.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.WebCommon.Tests
{
    public class FENMEROSimpleCacheTests
    {
        [Fact]
        public void AMissRunsAcquireAndAHitReturnsTheStoredValue()
        {
            FENMEROSimpleCache cache = new FENMEROSimpleCache();
            // A fresh GUID in the key means no entry for it has been stored, so the first call is
            // expected to miss.
            string key = "k" + Guid.NewGuid();

            CacheReturn<string> first = cache.Get(key, TimeSpan.FromMinutes(5), false, () => "one");
            // This delegate would return "two"; getting "one" back proves it never ran.
            CacheReturn<string> second = cache.Get(key, TimeSpan.FromMinutes(5), false, () => "two");

            Assert.False(first.CacheHit);
            Assert.Equal("one", first.Value);
            Assert.True(second.CacheHit);
            Assert.Equal("one", second.Value);
        }

        [Fact]
        public void WithTheLockConcurrentCallersForOneKeyAcquireOnce()
        {
            FENMEROSimpleCache cache = new FENMEROSimpleCache();
            string key = "k" + Guid.NewGuid();
            int calls = 0;
            // The 100 ms sleep keeps the first acquire running while the other tasks arrive, and
            // Interlocked keeps the count exact across threads.
            Func<int> acquire = () => { Interlocked.Increment(ref calls); Thread.Sleep(100); return 42; };

            Task<CacheReturn<int>>[] tasks = new Task<CacheReturn<int>>[6];
            for (int i = 0; i < tasks.Length; i++)
                tasks[i] = Task.Run(() => cache.Get(key, true, acquire));
            Task.WaitAll(tasks);

            // Six callers and one recorded run mean the other five waited and got the stored 42.
            Assert.Equal(1, calls);
            foreach (Task<CacheReturn<int>> t in tasks)
                Assert.Equal(42, t.Result.Value);
        }
    }
}
