/*
 * Converts a dictionary of fields and their infos into a sorted map from each field to a string,
 * and gives the set value equality. Two lookups that matched on the same fields with the same
 * values then compare equal and hash alike. Equality needs the same number of fields, and for
 * every key the other set must hold the identical string, null included.
 */
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia.Data
{
    /// <summary>The NFRC fields a lookup matches on, as a cache key.</summary>
    public class NFRCQuestionSet
    {

        /// <summary>The fields and values a lookup matched on.</summary>
        public NFRCQuestionSet(Dictionary<NFRCFields, NFRCFieldInfo> fields)
        {
            Fields = new SortedDictionary<NFRCFields, string>();
            foreach (KeyValuePair<NFRCFields, NFRCFieldInfo> field in fields)
            {
                // A null info is stored as a null value instead of throwing.
                Fields[field.Key] = field.Value == null ? null : field.Value.Value;
            }
        }

        /// <summary>
        /// The map is sorted by key, so GetHashCode visits fields in the same order for equal sets.
        /// </summary>
        public SortedDictionary<NFRCFields, string> Fields { get; }

        public override bool Equals(object obj)
        {
            NFRCQuestionSet other = obj as NFRCQuestionSet;
            if (other == null || other.Fields.Count != Fields.Count)
            {
                return false;
            }
            foreach (KeyValuePair<NFRCFields, string> field in Fields)
            {
                string value;
                if (!other.Fields.TryGetValue(field.Key, out value) || value != field.Value)
                {
                    return false;
                }
            }
            return true;
        }

        public override int GetHashCode()
        {
            int hash = 17;
            foreach (KeyValuePair<NFRCFields, string> field in Fields)
            {
                // The * and + operators bind tighter than ^, so this computes (hash * 31 + key
                // hash) ^ value hash. A null value hashes like an empty string, but Equals still
                // tells the two apart.
                hash = hash * 31 + field.Key.GetHashCode() ^ (field.Value ?? string.Empty).GetHashCode();
            }
            return hash;
        }
    }
}
