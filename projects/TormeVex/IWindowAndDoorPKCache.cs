namespace TormeVex
{
    /// <summary>
    /// Defines a common interface for classes that want to cache off Window and Door Paradigm Unit Configuration object instances.
    /// </summary>
    /// <remarks>
    /// Current users of this behavior include Braberen Logic and Braberen Performance.
    /// </remarks>
    public interface IWindowAndDoorPKCache
    {
        /// <summary>
        /// Caches off a file in the specified location, representing the Window and Door PK.
        /// This file-based cache can be sent to the Paradigm via clsQuote.UseUnitConfigFromInitialConfigurationObject,
        /// the specified file should not be cleaned up until the quote is actually disposed.
        /// </summary>
        /// <param name="filePath">The path + file name of the file to save the cache.</param>
        void Save(string filePath);

        /// <summary>
        /// Gets the number of times that a Paradigm object of the specified type was requested from the cache successfully.
        /// </summary>
        /// <param name="objectType">The type of Paradigm object being requested.</param>
        /// <returns>The number of successes in the cache.</returns>
        int GetPKCacheHits(LimitedCachingObjectType objectType);

        /// <summary>
        /// Gets the number of times that a Paradigm object of the specified type was requested from the cache unsuccessfully.
        /// </summary>
        /// <param name="objectType">The type of Paradigm object being requested.</param>
        /// <returns>The number of failures to retrieve from the cache (but object was instantiated moments later).</returns>
        int GetPKCacheMisses(LimitedCachingObjectType objectType);

        /// <summary>
        /// Resets all counters tracking the hits and misses of a cached Paradigm object.
        /// </summary>
        void ClearCacheHitsAndMisses();
    }
}
