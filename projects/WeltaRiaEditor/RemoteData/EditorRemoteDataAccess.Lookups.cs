using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The rule builder's mull option column and range lookups, NFRC settings and ratings and lookup
    /// table notes, over the pieces' own readers (GetAllMullOptions, GetRuleLookupTablesByType,
    /// GetNotesForLookupTable, the configurator settings), PKToolsDataAccess and the NFRC ratings
    /// tables the pieces and the editor's NFRC helper read; an attribute group's notes (AttributesGroup's
    /// TableNotes, where GetNotesForLookupTable reads a drawing parameter group's: no query names
    /// the notes of the other pricing group tables, which stay unimplemented as the lookup notes'
    /// other types do).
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
        /// Every CPD manufacturer identifier or CPD product line (manufacturer-IA code-number, the
        /// values the NFRC screens take it as), from its NFRCRatingsUnique table (the tables
        /// GetCPDManufacturerIdentifierID and ValidateThatNFRCValueExists read).
        /// </summary>
        public List<string> GetAllCPDValues(bool ManufacturerIdentifier)
        {
            string column = ManufacturerIdentifier ? "CPDManufacturerIdentifier" : "CPDProductLine";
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
        /// The ratings of one CPD product line (the CPD numbers that begin with it and a dash, as the
        /// extra code recalculation selects a line's rows) in the dynamic table (NFRCRatingsDynamic,
        /// where IGNORE marks a deleted row) or the static one (NFRCRatings): first the screen's tick
        /// X, then the row's key, CPDNumber (and GRPID in the dynamic table), then the other columns.
        /// </summary>
        public DataTable GetNFRCRatingsForProductLine(string ProductLine, bool UseDynamicNFRCRatingsTable, bool IncludeDeletedRows)
        {
            string sql = UseDynamicNFRCRatingsTable
                ? "SELECT * FROM NFRCRatingsDynamic WHERE CPDNumber LIKE @ProductLinePattern" + (IncludeDeletedRows ? "" : " AND IGNORE = 0") + " ORDER BY CPDNumber, GRPID"
                : "SELECT * FROM NFRCRatings WHERE CPDNumber LIKE @ProductLinePattern ORDER BY CPDNumber";
            var ratings = new DataTable("NFRCRatings");
            ratings.Columns.Add("X", typeof(bool)).DefaultValue = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            using (SqlDataAdapter adapter = new SqlDataAdapter(sql, conn))
            {
                adapter.SelectCommand.Parameters.AddWithValue("@ProductLinePattern", ProductLine + "-%");
                adapter.Fill(ratings);
            }
            ratings.Columns["CPDNumber"].SetOrdinal(1);
            if (UseDynamicNFRCRatingsTable)
                ratings.Columns["GRPID"].SetOrdinal(2);
            return ratings;
        }

        /// <summary>
        /// Deletes or restores the ticked rows (X) of a table GetNFRCRatingsForProductLine gave: in the
        /// dynamic table by their IGNORE, in the static one, which keeps no deleted rows, by deleting
        /// them. A row that leaves the view leaves dt; one that stays shows its new IGNORE. Each row's
        /// CPD product line (its CPD number's first three parts) goes into ProductLinesModified.
        /// </summary>
        public void DeleteOrUndeleteNFRCRecords(DataTable dt, bool UseDynamicNFRCRatingsTable, bool ShowingDeletedRows, bool DoDelete, HashSet<string> ProductLinesModified)
        {
            if (!UseDynamicNFRCRatingsTable && !DoDelete)
                return;
            DataColumn ignore = UseDynamicNFRCRatingsTable ? dt.Columns["IGNORE"] : null;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(UseDynamicNFRCRatingsTable
                    ? "UPDATE NFRCRatingsDynamic SET IGNORE = @Ignore WHERE CPDNumber = @CPDNumber AND GRPID = @GRPID"
                    : "DELETE FROM NFRCRatings WHERE CPDNumber = @CPDNumber", conn))
                {
                    foreach (DataRow row in dt.Select("X=true"))
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@CPDNumber", row["CPDNumber"]);
                        if (UseDynamicNFRCRatingsTable)
                        {
                            cmd.Parameters.AddWithValue("@Ignore", DoDelete);
                            cmd.Parameters.AddWithValue("@GRPID", row["GRPID"]);
                        }
                        cmd.ExecuteNonQuery();
                        string[] cpdParts = row["CPDNumber"].ToString().Split('-');
                        ProductLinesModified.Add(string.Join("-", cpdParts, 0, Math.Min(3, cpdParts.Length)));
                        if (UseDynamicNFRCRatingsTable && ShowingDeletedRows)
                        {
                            bool readOnly = ignore.ReadOnly;
                            ignore.ReadOnly = false;
                            row[ignore] = DoDelete;
                            ignore.ReadOnly = readOnly;
                        }
                        else if (DoDelete)
                            row.Delete();
                    }
                }
            }
            dt.AcceptChanges();
        }

        /// <summary>
        /// The range and dimension lookup tables of the use type (GetRuleLookupTablesByType, in the
        /// price book for pricing), each as a range lookup column the rule builder's field tree offers.
        /// </summary>
        public List<RuleLookupColumn> GetRangeAndDimRuleLookupsByUseType(RuleLookupUseTypes useType, int priceBookId)
        {
            var columns = new List<RuleLookupColumn>();
            foreach (RuleLookup table in GetRuleLookupTablesByType(useType, priceBookId))
            {
                if (table.LookupType == RuleLookupTypes.Range || table.LookupType == RuleLookupTypes.VariantRangeLookup || table.LookupType == RuleLookupTypes.Dimension)
                    columns.Add(new RuleLookupColumn(-1, RuleLookupColumnTypes.RangeLookup, TemplateTypes.NoTemplate) { RangeLookup = table, RangeLookupID = table.ID });
            }
            return columns;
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
