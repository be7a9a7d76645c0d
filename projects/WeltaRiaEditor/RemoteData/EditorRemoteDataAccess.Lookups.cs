using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The rule builder's mull option column, NFRC settings and lookup table notes, over the
    /// pieces' own readers (GetAllMullOptions, GetNotesForLookupTable, the configurator settings)
    /// and PKToolsDataAccess; an attribute group's notes (AttributesGroup's TableNotes, where
    /// GetNotesForLookupTable reads a drawing parameter group's: no query names the notes of the
    /// other pricing group tables, which stay unimplemented as the lookup notes' other types do).
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// The mull options (GetAllMullOptions) as a table of BackendName, the value a condition
        /// stores, and DisplayName.
        /// </summary>
        public DataTable GetRuleLookupMullOptionColumn()
        {
            var table = new DataTable("MullOptions");
            table.Columns.Add("BackendName", typeof(string));
            table.Columns.Add("DisplayName", typeof(string));
            foreach (ExtensibleMull mull in GetAllMullOptions())
            {
                table.Rows.Add(string.IsNullOrEmpty(mull.BackendName) ? mull.DisplayName : mull.BackendName, mull.DisplayName);
            }
            return table;
        }

        public bool UseDynamicNFRCRatings(out bool StandardPKVersionSupportsDynamicNFRCRatings)
        {
            bool supportsOriginal, hasData;
            return UseDynamicNFRCRatings(out StandardPKVersionSupportsDynamicNFRCRatings, out supportsOriginal, out hasData);
        }

        public bool UseDynamicNFRCRatings(out bool StandardPKVersionSupportsDynamicNFRCRatings, out bool StandardPKVersionSupportsOriginalNFRCRatings, out bool HasNFRCData)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                return PKToolsDataAccess.PKToolsDataAccess.UseDynamicNFRCRatings(conn, out StandardPKVersionSupportsDynamicNFRCRatings, out HasNFRCData, out StandardPKVersionSupportsOriginalNFRCRatings);
            }
        }

        /// <summary>
        /// Every CPD manufacturer identifier or IA code, from its NFRCRatingsUnique table (the
        /// tables GetCPDManufacturerIdentifierID and GetCPDIACodeID read).
        /// </summary>
        public List<string> GetAllCPDValues(bool ManufacturerIdentifier)
        {
            string column = ManufacturerIdentifier ? "CPDManufacturerIdentifier" : "CPDIACode";
            var values = new List<string>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT " + column + " FROM NFRCRatingsUnique" + column + " ORDER BY " + column, conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        values.Add(reader[0].ToString());
                    }
                }
            }
            return values;
        }
        /// <summary>
        /// The NFRC configuration's XML, kept as the ConfiguratorSettings value named
        /// NFRCConfiguration (LoadConfiguratorSettingsValue); none gives the default configuration.
        /// </summary>
        public NFRCConfiguration GetNFRCConfiguration()
        {
            return new NFRCConfiguration(LoadConfiguratorSettingsValue(NFRCConfigurationSetting));
        }

        /// <summary>
        /// As SaveConfiguratorSettingsValue writes a setting, with the whole XML (that method cuts
        /// values to 255 characters).
        /// </summary>
        public void SaveNFRCConfiguration(string NewConfigurationData)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("UPDATE ConfiguratorSettings SET Value = @Value WHERE Name = @Name", conn))
                {
                    cmd.Parameters.Add("@Value", SqlDbType.NVarChar, -1).Value = (object)NewConfigurationData ?? DBNull.Value;
                    cmd.Parameters.Add("@Name", SqlDbType.NVarChar).Value = NFRCConfigurationSetting;
                    if (cmd.ExecuteNonQuery() <= 0)
                    {
                        cmd.CommandText = "INSERT INTO ConfiguratorSettings (Name, Value) VALUES (@Name, @Value)";
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Writes a lookup table's notes where GetNotesForLookupTable reads them for its use type.
        /// </summary>
        public void SaveNotesForLookupTable(RuleLookupUseTypes useType, int lookupId, string notes)
        {
            if (useType == RuleLookupUseTypes.NoUse)
                return;
            string sqlQuery;
            switch (useType)
            {
                case RuleLookupUseTypes.DrawingParameter:
                    sqlQuery = "update g set g.TableNotes = @Notes from AttributesGroup g inner join DrawingParameterLookupTables t on t.GroupID = g.GroupID where t.ID = @LookupTableID";
                    break;
                case RuleLookupUseTypes.PartPricing:
                    sqlQuery = "update PricingLookupsIdentityID set TableNotes = @Notes where ID = @LookupTableID";
                    break;
                case RuleLookupUseTypes.BOM:
                    sqlQuery = "update BOM_LookupTables set TableNotes = @Notes where blt_ID = @LookupTableID";
                    break;
                case RuleLookupUseTypes.SimpleStandardPart:
                case RuleLookupUseTypes.CompoundStandardPart:
                case RuleLookupUseTypes.WindowOrDoor:
                case RuleLookupUseTypes.CustomWindowSizeCategory:
                case RuleLookupUseTypes.CloseOutPrice:
                    sqlQuery = "update RuleLookupTables set TableNotes = @Notes where ID = @LookupTableID";
                    break;
                default:
                    throw new NotImplementedException();
            }
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sqlQuery, conn))
                {
                    cmd.Parameters.Add("@Notes", SqlDbType.NVarChar, -1).Value = (object)notes ?? DBNull.Value;
                    cmd.Parameters.AddWithValue("@LookupTableID", lookupId);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        private const string NFRCConfigurationSetting = "NFRCConfiguration";

        public string GetNotesForAttributeGroup(PricingType tableType, int groupID)
        {
            return Convert.ToString(ExecuteAttributeGroupNotes(tableType, "select TableNotes from AttributesGroup where GroupID = @GroupID", groupID, null, cmd => cmd.ExecuteScalar()));
        }

        public void SaveNotesForAttributeGroup(PricingType tableType, int groupID, string updatedTableNotes)
        {
            ExecuteAttributeGroupNotes(tableType, "update AttributesGroup set TableNotes = @Notes where GroupID = @GroupID", groupID, updatedTableNotes, cmd => cmd.ExecuteNonQuery());
        }

        private object ExecuteAttributeGroupNotes(PricingType tableType, string sqlQuery, int groupID, string notes, Func<SqlCommand, object> execute)
        {
            if (tableType != PricingType.Attribute)
                throw new NotImplementedException();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sqlQuery, conn))
                {
                    cmd.Parameters.AddWithValue("@GroupID", groupID);
                    cmd.Parameters.AddWithValue("@Notes", (object)notes ?? DBNull.Value);
                    return execute(cmd);
                }
            }
        }
    }
}
