/*
 * Lists window sets and reads and writes unit-test templates over one SQL Server connection, which
 * Initialize opens and Dispose releases. Every query is built by Command, which binds alternating
 * name/value pairs as parameters, and most reads go through Fill into a DataTable. A template is
 * stored as flat columns plus its whole options serialization, gzipped into SerializedOptions.
 * SaveUnitTestTemplate writes that form and LoadTemplate reads it back. Initialize must run before
 * any other call, because every command uses the connection it opens.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.IO.Compression;
using System.Text;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.PKConformanceRules;

namespace WeltaRia
{
    /// <summary>
    /// The unit-test tools' data access over the ParadigmPlus SQL Server database (WeltaRia.Client's forms, RunUnitTestTemplate):
    /// the brand's window sets in tree order and the UnitTestTemplates table, whose row holds the
    /// columns FormUnitTestTemplates reads and the whole template, gzipped, in SerializedOptions.
    /// </summary>
    public class UnitTestRemoteDataAccess : IUnitTestDataAccess, IDisposable
    {
        /// <summary>
        /// Shared by every command built here; it is null until Initialize runs.
        /// </summary>
        private SqlConnection m_oConn;

        /// <summary>
        /// Keeps the enum default when DBSchema has no row or a null value, or when the query
        /// throws a SqlException.
        /// </summary>
        public DBSchemaVersions DBSchemaVersion { get; private set; }

        /// <summary>Opens the connection, kept until Dispose, and reads the schema version (none when the DBSchema table lacks it).</summary>
        public void Initialize(string DataBasePath)
        {
            m_oConn = new SqlConnection(DataBasePath);
            m_oConn.Open();
            try
            {
                using (SqlCommand command = new SqlCommand("SELECT SchemaVersion FROM DBSchema", m_oConn))
                {
                    // ExecuteScalar gives null for no row and DBNull for a null column; in both
                    // cases the version is left unset.
                    object version = command.ExecuteScalar();
                    if (version != null && version != DBNull.Value)
                        DBSchemaVersion = (DBSchemaVersions)Convert.ToInt32(version);
                }
            }
            catch (SqlException)
            {
            }
        }

        public void Dispose()
        {
            // The null check lets Dispose run even if Initialize never did.
            if (m_oConn != null)
                m_oConn.Dispose();
        }

        private SqlCommand Command(string sql, params object[] namesAndValues)
        {
            SqlCommand command = new SqlCommand(sql, m_oConn);
            for (int i = 0; i < namesAndValues.Length; i += 2)
                command.Parameters.AddWithValue((string)namesAndValues[i], namesAndValues[i + 1] ?? DBNull.Value);
            return command;
        }

        /// <summary>As the local data access: each tree node's subtrees in tree order, then its own window sets.</summary>
        public clsNameValueList GetWindowsetsInTreeOrder()
        {
            clsNameValueList windowsets = new clsNameValueList();
            // Tree nodes under parent 0 are the roots, so this walks the whole tree; window sets
            // stored under tree ID 0 come last.
            AddWindowsets(0, windowsets);
            return windowsets;
        }

        private void AddWindowsets(int parentID, clsNameValueList windowsets)
        {
            // Each child's subtree is finished before the next child and before the node's own
            // sets. For a root with child A holding set a1 and its own set r1, the list is a1,
            // then r1.
            DataTable children = Fill(Command("SELECT ID FROM Tree WHERE Parent = @Parent ORDER BY TreeOrder", "@Parent", parentID));
            foreach (DataRow child in children.Rows)
                AddWindowsets(Convert.ToInt32(child["ID"]), windowsets);
            // The list value is the window set ID as text, and the name is the set's name.
            foreach (DataRow row in Fill(Command("SELECT WindowSetID, Name FROM WindowSets WHERE TreeID = @TreeID ORDER BY fldOrder", "@TreeID", parentID)).Rows)
                windowsets.Add(new clsNameValue() { Value = Convert.ToInt32(row["WindowSetID"]).ToString(), Name = row["Name"].ToString() });
        }

        private static DataTable Fill(SqlCommand command)
        {
            // Fill disposes the command it is given, so callers pass a fresh Command directly.
            using (command)
            using (SqlDataAdapter adapter = new SqlDataAdapter(command))
            {
                DataTable table = new DataTable();
                adapter.Fill(table);
                return table;
            }
        }

        /// <summary>The templates, active ones only unless asked; limited to the user's own when filtered.</summary>
        public DataTable GetAllUnitTestTemplates(bool IncludeInactive, bool filterByUsers, Guid userID)
        {
            // With IncludeInactive true every row passes the first test; with FilterByUsers false
            // the UserID test is skipped.
            return Fill(Command("SELECT * FROM UnitTestTemplates WHERE (@IncludeInactive = 1 OR Active = 1) AND (@FilterByUsers = 0 OR UserID = @UserID) ORDER BY Name",
                "@IncludeInactive", IncludeInactive, "@FilterByUsers", filterByUsers, "@UserID", userID));
        }

        /// <summary>Inserts a new template (ID -1) and takes its new ID, or updates the template's row.</summary>
        public void SaveUnitTestTemplate(UnitTestOptions oOptions)
        {
            // A negative ID means a new row. Both statements end in a one-value SELECT, the new
            // identity or the ID itself, so the ExecuteScalar at the end reads an ID either way.
            string sql = oOptions.UnitTestTemplateID < 0
                ? "INSERT INTO UnitTestTemplates (Name, Active, UserID, ClientID, BomGeneration, CallSizeVsLimitationRange, CheckStandards, LeadtimeCalculations, NumberOfConfigurations, ShowHardLimitations, ShowSoftLimitations, UnitVisibleOnTreeOnly, AutomatedTestingReportID, AutomatedTestingReportEmailRecipients, AutomatedTestingReportFromEmailAddress, AutomatedTestingReportEmailSubject, SerializedOptions) " +
                  "VALUES (@Name, @Active, @UserID, @ClientID, @BomGeneration, @CallSizeVsLimitationRange, @CheckStandards, @LeadtimeCalculations, @NumberOfConfigurations, @ShowHardLimitations, @ShowSoftLimitations, @UnitVisibleOnTreeOnly, @AutomatedTestingReportID, @AutomatedTestingReportEmailRecipients, @AutomatedTestingReportFromEmailAddress, @AutomatedTestingReportEmailSubject, @SerializedOptions); SELECT CAST(SCOPE_IDENTITY() AS int)"
                : "UPDATE UnitTestTemplates SET Name = @Name, Active = @Active, UserID = @UserID, ClientID = @ClientID, BomGeneration = @BomGeneration, CallSizeVsLimitationRange = @CallSizeVsLimitationRange, CheckStandards = @CheckStandards, LeadtimeCalculations = @LeadtimeCalculations, NumberOfConfigurations = @NumberOfConfigurations, ShowHardLimitations = @ShowHardLimitations, ShowSoftLimitations = @ShowSoftLimitations, UnitVisibleOnTreeOnly = @UnitVisibleOnTreeOnly, AutomatedTestingReportID = @AutomatedTestingReportID, AutomatedTestingReportEmailRecipients = @AutomatedTestingReportEmailRecipients, AutomatedTestingReportFromEmailAddress = @AutomatedTestingReportFromEmailAddress, AutomatedTestingReportEmailSubject = @AutomatedTestingReportEmailSubject, SerializedOptions = @SerializedOptions " +
                  "WHERE UnitTestTemplateID = @UnitTestTemplateID; SELECT @UnitTestTemplateID";
            MemoryStream zipped = new MemoryStream();
            // The using block closes the gzip stream before ToArray, so the compressed data and
            // trailer are complete in the buffer.
            using (GZipStream zip = new GZipStream(zipped, CompressionMode.Compress))
            {
                byte[] text = Encoding.UTF8.GetBytes(oOptions.GetSerialization());
                zip.Write(text, 0, text.Length);
            }
            // Empty Guids become null and then DBNull, so they are stored as NULL.
            // @UnitTestTemplateID is also bound for the insert, which ignores it.
            using (SqlCommand command = Command(sql, "@UnitTestTemplateID", oOptions.UnitTestTemplateID, "@Name", oOptions.Name, "@Active", oOptions.Active,
                "@UserID", oOptions.UserID == Guid.Empty ? null : (object)oOptions.UserID, "@ClientID", oOptions.ClientID == Guid.Empty ? null : (object)oOptions.ClientID,
                "@BomGeneration", oOptions.BomGeneration, "@CallSizeVsLimitationRange", oOptions.CallSizeVsLimitationRange, "@CheckStandards", oOptions.CheckStandards,
                "@LeadtimeCalculations", oOptions.LeadtimeCalculations, "@NumberOfConfigurations", oOptions.NumberOfConfigurations,
                "@ShowHardLimitations", oOptions.ShowHardLimitations, "@ShowSoftLimitations", oOptions.ShowSoftLimitations, "@UnitVisibleOnTreeOnly", oOptions.UnitVisibleOnTreeOnly,
                "@AutomatedTestingReportID", oOptions.AutomatedTestingReportID, "@AutomatedTestingReportEmailRecipients", oOptions.AutomatedTestingReportEmailRecipients,
                "@AutomatedTestingReportFromEmailAddress", oOptions.AutomatedTestingReportFromEmailAddress, "@AutomatedTestingReportEmailSubject", oOptions.AutomatedTestingReportEmailSubject,
                "@SerializedOptions", zipped.ToArray()))
            {
                // The ID is written back, so saving the same options object again updates its row
                // instead of inserting another.
                oOptions.UnitTestTemplateID = Convert.ToInt32(command.ExecuteScalar());
            }
        }

        public void DeactivateUnitTestTemplate(int iUnitTestTemplateID)
        {
            // Only Active is cleared; the row stays, and GetAllUnitTestTemplates with
            // IncludeInactive still returns it. An unknown ID changes no row.
            using (SqlCommand command = Command("UPDATE UnitTestTemplates SET Active = 0 WHERE UnitTestTemplateID = @ID", "@ID", iUnitTestTemplateID))
            {
                command.ExecuteNonQuery();
            }
        }

        /// <summary>The rules the template was saved with (none for a template without its serialized options).</summary>
        public PKConformanceRuleList GetPKConformanceRulesForUnitTestTemplate(int unitTestTemplateID)
        {
            // activeOnly is false here, so a deactivated template still yields its rules.
            UnitTestOptions options = LoadTemplate(unitTestTemplateID, false);
            return options == null ? new PKConformanceRuleList() : options.ConformanceRules;
        }

        /// <summary>The active template of that ID, or null.</summary>
        public UnitTestOptions GetUnitTestTemplate(int unitTestTemplateID)
        {
            return LoadTemplate(unitTestTemplateID, true);
        }

        private UnitTestOptions LoadTemplate(int unitTestTemplateID, bool activeOnly)
        {
            // The ID is matched exactly, so there is at most one row and only the first is read.
            DataTable table = Fill(Command("SELECT * FROM UnitTestTemplates WHERE UnitTestTemplateID = @ID AND (@ActiveOnly = 0 OR Active = 1)", "@ID", unitTestTemplateID, "@ActiveOnly", activeOnly));
            if (table.Rows.Count == 0)
                return null;
            DataRow row = table.Rows[0];
            UnitTestOptions options = new UnitTestOptions();
            // When the column is missing or null, the options keep their defaults apart from the
            // three fields set below.
            if (table.Columns.Contains("SerializedOptions") && row["SerializedOptions"] != DBNull.Value)
            {
                // Reverses the save: gunzip, then decode as UTF-8, the StreamReader default.
                // Disposing the reader also closes the streams it wraps.
                using (StreamReader reader = new StreamReader(new GZipStream(new MemoryStream((byte[])row["SerializedOptions"]), CompressionMode.Decompress)))
                {
                    options.LoadSerialization(reader.ReadToEnd());
                }
            }
            // These are set after LoadSerialization, so the row's ID, Name and Active replace any
            // values the serialization carried.
            options.UnitTestTemplateID = unitTestTemplateID;
            options.Name = row["Name"].ToString();
            options.Active = Convert.ToBoolean(row["Active"]);
            return options;
        }
    }
}
