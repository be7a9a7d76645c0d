using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using RaptorDB;

namespace WeltaRia.Data
{
    /// <summary>
    /// Attribute lookups in a brand's RaptorDB attribute store (AttributeDB beside the PK), in the
    /// layout the editor's RaptorAttributeTableUtils writes: the key is the group and the attributes
    /// joined by the group separator (0x1D), trailing spaces trimmed (an unset one is empty, as the
    /// database lookups send it); its value an
    /// AttributeDataList of the rows by effective date. The three-key store (AttributeDB) keeps the
    /// value under "group␝attr1␝attr2␝attr3"; the two-key store (AttributeDB12) keeps "attr3␝value"
    /// under "group␝attr1␝attr2". The schema version is the enum name under its own key.
    /// </summary>
    internal static class RaptorDataAccessStatic
    {
        private const char mc_Delim = (char)0x1D;
        private const string ms_AttributeSchemaVersionKey = "FENMERO_RAPTOR_ATTRIBUTE_SCHEMA_VERSION";

        internal static RaptorDBAttributeSchemaVersion GetSchemaVersion(ARaptorDBString store)
        {
            byte[] value;
            RaptorDBAttributeSchemaVersion version;
            if (store.Get(ms_AttributeSchemaVersionKey, out value) && Enum.TryParse(Encoding.UTF8.GetString(value), out version))
            {
                return version;
            }
            return RaptorDBAttributeSchemaVersion.Original;
        }

        /// <summary>The value of the three keys in the group in force on the date; empty when the store has none.</summary>
        internal static string LookupAttribute(ARaptorDBString store, RaptorDBAttributeSchemaVersion schemaVersion, string attr1, string attr2, string attr3, string group, DateTime effectiveDate)
        {
            AttributeData oAttribute = ReadRows(store, group, attr1, attr2, attr3).GetEffective(effectiveDate);
            return oAttribute == null ? string.Empty : oAttribute.Value;
        }

        /// <summary>The values in force on the date of every third key under the first two keys of the group, by third key.</summary>
        internal static IDictionary<string, string> LookupAttributeByAttribute1And2(ARaptorDBString store, RaptorDBAttributeSchemaVersion schemaVersion, string attr1, string attr2, string group, DateTime effectiveDate)
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            foreach (IGrouping<string, AttributeData> oThirdKey in ReadRows(store, group, attr1, attr2).GroupBy(oRow => oRow.Value.Split(mc_Delim)[0]))
            {
                AttributeDataList oRows = new AttributeDataList();
                oRows.AddRange(oThirdKey);
                AttributeData oAttribute = oRows.GetEffective(effectiveDate);
                if (oAttribute != null)
                {
                    result[oThirdKey.Key] = oAttribute.Value.Substring(oThirdKey.Key.Length + 1);
                }
            }
            return result;
        }

        private static AttributeDataList ReadRows(ARaptorDBString store, string group, params string[] attributes)
        {
            byte[] value;
            AttributeDataList oRows = new AttributeDataList();
            if (store.Get(group + mc_Delim + string.Join(mc_Delim.ToString(), attributes.Select(sAttr => (sAttr ?? string.Empty).TrimEnd(' '))), out value))
            {
                oRows.LoadBinarySerialization(value);
            }
            return oRows;
        }
    }
}
