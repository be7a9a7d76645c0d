using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>
    /// A data access's cache of values by key (call sizes, mulls, limitation values, NFRC rows...):
    /// AddData stores or replaces, GetData gives the value or the type's default when there is
    /// none. A copy starts with the same entries. Safe for use from several threads.
    /// </summary>
    public class ZALDETIACacheGeneric<K, V> : IDisposable
    {
        private readonly Dictionary<K, V> m_dctData;

        public ZALDETIACacheGeneric()
        {
            m_dctData = new Dictionary<K, V>();
        }

        public ZALDETIACacheGeneric(ZALDETIACacheGeneric<K, V> other)
        {
            lock (other.m_dctData)
            {
                m_dctData = new Dictionary<K, V>(other.m_dctData);
            }
        }

        public void AddData(V value, K key)
        {
            lock (m_dctData)
            {
                m_dctData[key] = value;
            }
        }

        public V GetData(K key)
        {
            lock (m_dctData)
            {
                V value;
                return m_dctData.TryGetValue(key, out value) ? value : default(V);
            }
        }

        public void Dispose()
        {
            lock (m_dctData)
            {
                m_dctData.Clear();
            }
        }

        public ZALDETIACacheGeneric(int capacity)
        {
            m_dctData = new Dictionary<K, V>(capacity);
        }
    }
}
