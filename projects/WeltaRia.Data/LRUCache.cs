using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A cache of values by text key (the server data access's global attributes); a copy starts with the same entries.</summary>
    public class LRUCache<T>
    {
        private readonly Dictionary<string, T> m_dctData = new Dictionary<string, T>();

        public LRUCache(LRUCache<T> other)
        {
            m_dctData = new Dictionary<string, T>(other.m_dctData);
        }
    }
}
