namespace WeltaRia.Data.Cache
{
    internal class FENMEROObjectCacheKeyGenerator
    {
        private const string _fenmeroCachePrefix = "FENMERO.Cache[[[";

        private readonly string _formatedKeyPrefix;

        public FENMEROObjectCacheKeyGenerator(string keyPrefix)
        {
            // For example, prefix "5|12" becomes "FENMERO.Cache[[[5|12]".
            _formatedKeyPrefix = _fenmeroCachePrefix + keyPrefix + "]";
        }

        public string GenerateCacheKey(string itemType, string key)
        {
            // For example, type "Tile" and key "7" give "FENMERO.Cache[[[5|12][Tile]]7]". The closing
            // "]]" keeps type "Tile" apart from type "Tiles" when matching by prefix.
            var cacheKey = _formatedKeyPrefix + "[" + itemType + "]]" + key + "]";
            return cacheKey;
        }

        public bool IsGeneratedCacheKey(string itemType, string cacheKey)
        {
            var formattedPrefix = _formatedKeyPrefix + "[" + itemType + "]]";
            return cacheKey.StartsWith(formattedPrefix);
        }

        public static bool IsFENMEROCacheKey(string cacheKey)
        {
            return cacheKey.StartsWith(_fenmeroCachePrefix);
        }
    }
}
