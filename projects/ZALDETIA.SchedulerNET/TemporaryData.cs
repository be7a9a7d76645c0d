/*
 * Holds temporary data built while producing quote or order output: a TemporaryData item carries
 * two untyped data sources, its Key1 and a list of precomputed results. TemporaryDataKeyList
 * indexes each TemporaryDataKey in one dictionary by its first key and, for five-part keys, also
 * by the "::"-joined form. TemporaryDataList keeps TemporaryData items in a keyed collection by
 * Key1.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Caching;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Holds temporary data sources, keyed by Key1, while generating the final quote or order data.
    /// </summary>
    public class TemporaryData
    {
        /// <summary>
        /// Key1 is the key under which CachedTemporaryDataList.Add and TemporaryDataList store the
        /// item; it starts empty rather than null.
        /// </summary>
        private string m_Key1 = string.Empty;
        private TemporaryDataKeyList m_TemporaryDataKeyList;
        private object m_DataSource;
        private object m_DataSource1;

        public TemporaryData()
        {
            // New items start with an empty key list, so it is non-null unless the setter assigns
            // null.
            m_TemporaryDataKeyList = new TemporaryDataKeyList();
        }

        public object DataSource
        {
            set { m_DataSource = value; }
            get { return m_DataSource; }
        }

        public object DataSource1
        {
            set { m_DataSource1 = value; }
            get { return m_DataSource1; }
        }

        public string Key1
        {
            set { m_Key1 = value; }
            get { return m_Key1; }
        }

        public TemporaryDataKeyList TemporaryDataKeyList
        {
            set { m_TemporaryDataKeyList = value; }
            get { return m_TemporaryDataKeyList; }
        }
    }

    /// <summary>
    /// Used in conjunction with TemporaryData class to store data results for quick retrieve.
    /// </summary>	
    public class TemporaryDataKey
    {
        private readonly string m_Key1;
        private readonly string m_Key2;
        private readonly string m_Key3;
        private readonly string m_Key4;
        private readonly string m_Key5;
        private readonly object m_DataResult;
        private readonly bool m_FiveKeys;

        public TemporaryDataKey(string key, string dataResult)
        {
            m_Key1 = key;
            m_DataResult = dataResult;
        }
        public TemporaryDataKey(string key1, string key2, string key3, string key4, string key5, string dataResult)
        {
            m_FiveKeys = true;
            m_Key1 = key1;
            m_Key2 = key2;
            m_Key3 = key3;
            m_Key4 = key4;
            m_Key5 = key5;
            m_DataResult = dataResult;
        }

        public object DataResult
        {
            get { return m_DataResult; }
        }

        public bool HasFivePartKey
        {
            get { return m_FiveKeys; }
        }

        public string Key1
        {
            get { return m_Key1; }
        }
        public string Key2
        {
            get { return m_Key2; }
        }
        public string Key3
        {
            get { return m_Key3; }
        }
        public string Key4
        {
            get { return m_Key4; }
        }
        public string Key5
        {
            get { return m_Key5; }
        }

        /// <summary>
        /// Null parts become empty segments: ("a", null, "c", null, null) gives "a::::c::::"; parts
        /// that contain "::" can join to the same string as a different split.
        /// </summary>
        public static string GetFivePartKey(string key1, string key2, string key3, string key4, string key5) => key1 + "::" + key2 + "::" + key3 + "::" + key4 + "::" + key5;
        public string GetFivePartKey() => GetFivePartKey(m_Key1, m_Key2, m_Key3, m_Key4, m_Key5);
    }

    public class TemporaryDataKeyList
    {
        private int _count;
        private Dictionary<string, TemporaryDataKey> _index;
        public TemporaryDataKeyList()
        {
            _index = new Dictionary<string, TemporaryDataKey>();
        }

        public int Count => _count;

        /// <summary>
        /// Each dictionary entry keeps the first key added under it; later duplicates are dropped
        /// silently. Since both kinds of entry share one dictionary, a five-part key is also found
        /// by FindBy(Key1), and a null Key1 makes the dictionary throw.
        /// </summary>
        public void Add(TemporaryDataKey oTemporaryDataKey)
        {
            var added = false;
            if (!_index.ContainsKey(oTemporaryDataKey.Key1))
            {
                added = true;
                _index.Add(oTemporaryDataKey.Key1, oTemporaryDataKey);
            }

            if (oTemporaryDataKey.HasFivePartKey)
            {
                var key5 = oTemporaryDataKey.GetFivePartKey();
                if(!_index.ContainsKey(key5))
                {
                    added = true;
                    _index.Add(key5, oTemporaryDataKey);
                }
            }

            // Counts items, not dictionary entries: a five-part key whose Key1 is already taken
            // but whose joined form is new still adds one.
            if(added)
                _count += 1;
        }

        public TemporaryDataKey FindBy(string Key1)
        {
            TemporaryDataKey result = null;

            _index.TryGetValue(Key1, out result);

            return result;
        }

        /// <summary>
        /// Looks up the joined form, so it finds a key added with five parts, or a one-part key
        /// whose Key1 equals that string.
        /// </summary>
        public TemporaryDataKey FindBy(string Key1, string Key2, string Key3, string Key4, string Key5)
        {
            TemporaryDataKey result = null;

            _index.TryGetValue(TemporaryDataKey.GetFivePartKey(Key1, Key2, Key3, Key4, Key5), out result);

            return result;
        }
    }

    /// <summary>
    /// A second item with the same Key1 throws ArgumentException here, whereas
    /// CachedTemporaryDataList keeps the first silently.
    /// </summary>
    [Obsolete("Use CachedTemporaryDataList instead")]
    public class TemporaryDataList : System.Collections.ObjectModel.KeyedCollection<string, TemporaryData>
    {
        public TemporaryData FindBy(string Key1)
        {
            if (Contains(Key1))
                return this[Key1];

            return null;
        }
        /// <summary>
        /// KeyedCollection indexes the key read at insertion, so Key1 must not be changed while the
        /// item is in the collection.
        /// </summary>
        protected override string GetKeyForItem(TemporaryData item)
        {
            return item.Key1;
        }
    }
}
