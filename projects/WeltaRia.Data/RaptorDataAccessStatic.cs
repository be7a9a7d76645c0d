using System;
using System.Collections.Generic;
using System.Text;
using RaptorDB;

namespace WeltaRia.Data
{
    /// <summary>
    /// Attribute lookups in a brand's RaptorDB attribute store (AttributeDB beside the PK): a
    /// value is kept as UTF-8 text under the key "group|attr1|attr2|attr3"; the two-key store
    /// (AttributeDB12) keeps under "group|attr1|attr2" the lines "attr3=value" of all the third
    /// keys; the key "SchemaVersion" holds the layout's number.
    /// </summary>
    internal static class RaptorDataAccessStatic
    {
        internal static RaptorDBAttributeSchemaVersion GetSchemaVersion(ARaptorDBString store)
        {
            byte[] value;
            int version;
            if (store.Get("SchemaVersion", out value) && int.TryParse(Encoding.UTF8.GetString(value), out version))
            {
                return (RaptorDBAttributeSchemaVersion)version;
            }
            return RaptorDBAttributeSchemaVersion.Original;
        }

        /// <summary>The value of the three keys in the group; empty when the store has none.</summary>
        internal static string LookupAttribute(ARaptorDBString store, RaptorDBAttributeSchemaVersion schemaVersion, string attr1, string attr2, string attr3, string group, DateTime effectiveDate)
        {
            byte[] value;
            return store.Get(string.Join("|", group, attr1, attr2, attr3), out value) ? Encoding.UTF8.GetString(value) : string.Empty;
        }

        /// <summary>The values of every third key under the first two keys of the group, by third key.</summary>
        internal static IDictionary<string, string> LookupAttributeByAttribute1And2(ARaptorDBString store, RaptorDBAttributeSchemaVersion schemaVersion, string attr1, string attr2, string group, DateTime effectiveDate)
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            byte[] value;
            if (store.Get(string.Join("|", group, attr1, attr2), out value))
            {
                foreach (string line in Encoding.UTF8.GetString(value).Split('\n'))
                {
                    int equals = line.IndexOf('=');
                    if (equals > 0)
                    {
                        result[line.Substring(0, equals)] = line.Substring(equals + 1).TrimEnd('\r');
                    }
                }
            }
            return result;
        }
    }
}
