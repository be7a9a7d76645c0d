using WeltaRia;
using WeltaRia.Data;
using RaptorDB;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;

namespace WeltaRiaEditor.Data
{
    public class RaptorAttributeTableUtils
    {
        /// <summary>
        /// UNION drops exact duplicate rows across both sources, and the ORDER BY lets rows sharing
        /// a key arrive in date order. AttributesN rows carry a NULL effective date, which the
        /// reader turns into DateTime.MinValue.
        /// </summary>
        private const string ms_GetAllAttributesCmdText = @"
(
  SELECT groupid, attr1, attr2, attr3, effectivedate, attrvalue
  FROM Attributes WITH (NOLOCK)
  WHERE groupid NOT IN (select groupid from AttributesGroup where AttributesFormat > 0)
)
UNION
(
  SELECT groupid, attr1, attr2, attr3, NULL as effectivedate, attrvalue
  FROM AttributesN WITH (NOLOCK)
  WHERE groupid IN (select groupid from AttributesGroup where AttributesFormat = 1)
)
ORDER BY groupid, attr1, attr2, attr3, effectivedate
";
        /// <summary>
        /// Reserved separator joining key and value fields; any field containing it would make two
        /// different rows produce the same key, so rows holding it are rejected rather than stored.
        /// </summary>
        private const char mc_Delim = (char)0x1D;
        private const string ms_DelimDisplay = "0x1D [Group Separator]";

        // Key Only --> string.Format(AttributeKeyFormat, groupid, attr1, attr2, attr3)
        private const string ms_AttrbiuteKeyFormatThreeAttr = "{0}\u001D{1}\u001D{2}\u001D{3}";

        // Key --> string.Format(AttributeKeyFormat, groupid, attr1, attr2)
        // Value --> string.Format(AttributeValueFormat, attr3, attrvalue)
        private const string ms_AttributeKeyFormatTwoAttr = "{0}\u001D{1}\u001D{2}";
        private const string ms_ValueFormatTwoColumn = "{0}\u001D{1}";

        private const string ms_AttributeSchemaVersionKey = "FENMERO_RAPTOR_ATTRIBUTE_SCHEMA_VERSION";

        /// <summary>
        /// Copies the rows of an MSSQL Attributes table into a RaptorDB so that it can be used by the
        /// AttributeMatrixCustomFunction.
        /// </summary>
        /// <param name="ParadigmPlusDB">SQL Server database connection</param>
        /// <param name="RaptorDBPath">Path for the RaptorDB to be created</param>
        /// <param name="ThreeAttributeKey">If true, use the three attribute key Raptor format ([groupid, attr1, attr2, attr3] = attrvalue -- most common), otherwise, use the value format ([groupid, attr1, attr2] = [attr3, attrvalue])</param>
        public static void CreateRaptorDBFromAttributeTable(SqlConnection ParadigmPlusDB, string RaptorDBPath, bool ThreeAttributeKey)
        {
            // Opened writable, unlike the validation pass, which opens with the last flag set to
            // true.
            using (RaptorDBString32 oRaptorDB = new RaptorDBString32(RaptorDBPath, false, false))
            {
                try
                {
                    // Embed the schema version
                    oRaptorDB.Set(ms_AttributeSchemaVersionKey, RaptorDBAttributeSchemaVersion.SimpleDate.ToString());

                    // All of the table data will eventually wind up in the RaptorDB
                    using (SqlCommand oCommand = new SqlCommand(ms_GetAllAttributesCmdText, ParadigmPlusDB))
                    {
                        using (SqlDataReader oReader = oCommand.ExecuteReader())
                        {
                            foreach (KeyValuePair<string, AttributeData> oKVPair in ReadAttributeResults(oReader, ThreeAttributeKey))
                            {
                                AddToRaptorDB(oRaptorDB, oKVPair);
                            }
                        }
                    }
                }
                finally
                {
                    // Shutdown runs even when reading or writing throws, so the store files are
                    // closed before the using block disposes the object.
                    oRaptorDB.Shutdown();
                }
            }
        }

        /// <summary>
        /// Validates that the rows of an MSSQL Attributes table are contained in a RaptorDB that is used by the
        /// AttributeMatrixCustomFunction. Do this after using CreateRaptorDBFromAttributeTable() to verify
        /// that the DB has all needed data (i,e,. no attribute values that conflict with the separator
        /// character).
        /// </summary>
        /// <param name="ParadigmPlusDB">SQL Server database connection</param>
        /// <param name="RaptorDBPath">Path for the RaptorDB to be checked</param>
        /// <param name="ThreeAttributeKey">If true, use the three attribute key Raptor format ([groupid, attr1, attr2, attr3] = attrvalue -- most common), otherwise, use the value format ([groupid, attr1, attr2] = [attr3, attrvalue])</param>
        public static void ValidateRaptorDB(SqlConnection ParadigmPlusDB, string RaptorDBPath, bool ThreeAttributeKey)
        {
            using (RaptorDBString32 oRaptorDB = new RaptorDBString32(RaptorDBPath, false, true))
            {
                try
                {
                    // All of the table data will eventually wind up in the RaptorDB
                    using (SqlCommand oCommand = new SqlCommand(ms_GetAllAttributesCmdText, ParadigmPlusDB))
                    {
                        using (SqlDataReader oReader = oCommand.ExecuteReader())
                        {
                            foreach (KeyValuePair<string, AttributeData> oKVPair in ReadAttributeResults(oReader, ThreeAttributeKey))
                            {
                                ValidateDBRow(oRaptorDB, oKVPair);
                            }
                        }
                    }
                }
                finally
                {
                    oRaptorDB.Shutdown();
                }
            }
        }

        /// <summary>
        /// Lazily yields one key/value pair per row, so the reader must stay open until enumeration
        /// finishes. That is why callers enumerate inside the reader's using block.
        /// </summary>
        private static IEnumerable<KeyValuePair<string, AttributeData>> ReadAttributeResults(SqlDataReader oReader, bool ThreeAttributeKey)
        {
            while (oReader.Read())
            {
                AttributeData oAttribute = new AttributeData();
                // MinValue stands for "no effective date" so the date comparison and the later
                // ContainsValues check both have a concrete value.
                oAttribute.EffectiveDate = DateTime.MinValue;
                if (oReader["effectivedate"] != DBNull.Value)
                {
                    oAttribute.EffectiveDate = (DateTime)oReader["effectivedate"];
                }

                string sValue;
                string sKey = BuildKeyAndValue(oReader, ThreeAttributeKey, out sValue);

                oAttribute.Value = sValue;

                yield return new KeyValuePair<string, AttributeData>(sKey, oAttribute);
            }
        }

        private static string BuildKeyAndValue(SqlDataReader oReader, bool ThreeAttributeKey, out string Value)
        {
            Value = null;

            string sKey, sGroupID, sAttr1, sAttr2, sAttr3, sAttrValue;
            // groupid must be an int column; any other type makes this cast throw.
            sGroupID = ((int)oReader["groupid"]).ToString();  // Convert to string for use by attribute matrix function
            // Only trailing spaces are trimmed from the three attribute columns, so "A  " and "A"
            // give the same key while leading spaces still count. attrvalue is kept as read.
            sAttr1 = ((string)oReader["attr1"]).TrimEnd(' ');
            sAttr2 = ((string)oReader["attr2"]).TrimEnd(' ');
            sAttr3 = ((string)oReader["attr3"]).TrimEnd(' ');
            sAttrValue = (string)oReader["attrvalue"];

            // Ensure the reserved delimeter char does not appear in any of the fields
            if (sGroupID.Contains(mc_Delim) ||
                sAttr1.Contains(mc_Delim) ||
                sAttr2.Contains(mc_Delim) ||
                sAttr3.Contains(mc_Delim) ||
                sAttrValue.Contains(mc_Delim))
            {
                throw new RaptorValidationException("Attribute table entries cannot contain the ASCII character " + ms_DelimDisplay + " when attribute table is formatted as a RaptorDB.");
            }

            // Example for groupid 12, attr1 "A", attr2 "B", attr3 "C", value "V": three-attribute
            // mode stores key 12␝A␝B␝C with value V; the other mode stores key 12␝A␝B with value
            // C␝V, where ␝ is the separator.
            if (ThreeAttributeKey)
            {
                sKey = string.Format(ms_AttrbiuteKeyFormatThreeAttr, sGroupID, sAttr1, sAttr2, sAttr3);
                Value = sAttrValue;
            }
            else
            {
                sKey = string.Format(ms_AttributeKeyFormatTwoAttr, sGroupID, sAttr1, sAttr2);
                Value = string.Format(ms_ValueFormatTwoColumn, sAttr3, sAttrValue);
            }

            return sKey;
        }

        /// <summary>
        /// Several rows can map to one key, either through different effective dates or, in
        /// two-attribute mode, through different attr3 values. Each call reads the stored list,
        /// appends, re-sorts by date and writes it back, so rows accumulate instead of overwriting
        /// each other.
        /// </summary>
        private static void AddToRaptorDB(RaptorDBString32 oRaptorDB, KeyValuePair<string, AttributeData> oKVPair)
        {
            byte[] arrData;
            AttributeDataList oAttrList = new AttributeDataList();

            // Get the existing data if present
            if (oRaptorDB.Get(oKVPair.Key, out arrData))
            {
                oAttrList.LoadBinarySerialization(arrData);
            }

            // Add the new data
            oAttrList.Add(oKVPair.Value);

            // Sort the list
            oAttrList.Sort(AttributeDataList.CompareByDate);

            // Save it back in RaptorDB
            oRaptorDB.Set(oKVPair.Key, oAttrList.GetBinarySerialization());
        }

        /// <summary>
        /// Every source row must be found among the stored values with a matching effective date
        /// and value. Any miss throws on the first failing row, with its key, value and date in the
        /// message.
        /// </summary>
        private static void ValidateDBRow(RaptorDBString32 oRaptorDB, KeyValuePair<string, AttributeData> oKVPair)
        {
            AttributeDataList oAttrList = new AttributeDataList();

            byte[] arrData;
            // The result of Get is ignored here, so a missing key passes whatever arrData holds on
            // to LoadBinarySerialization.
            oRaptorDB.Get(oKVPair.Key, out arrData);
            oAttrList.LoadBinarySerialization(arrData);

            // Ensure the row is present
            if (!oAttrList.ContainsValues(oKVPair.Value.EffectiveDate, oKVPair.Value.Value))
            {
                throw new RaptorValidationException("RaptorDB Validation failed on attribute row: " + oKVPair.Key + "|" + oKVPair.Value.Value + " with effective date " + oKVPair.Value.EffectiveDate.ToString());
            }
        }
    }
}
