/*
 * Stores and reads SQL Server data for question extra fields, window and window-set standards, EDI
 * window-set records, custom inclusions and the base lead time. Most members take the shared lock
 * m_sLocker and open a connection from GetSQLConnection. Many of them call a stored procedure or
 * run an inline query, depending on m_eCurrentSchemaVersion. The add and rename methods fill a
 * DataSet with the row for a key, then edit that row or add a new one, and a SqlCommandBuilder
 * supplies the INSERT or UPDATE when the adapter's Update runs. The Edit methods call the matching
 * Add methods, so every add is an upsert keyed on the standard ID.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml.Schema;
using System.Linq;
using WeltaRia;
using TormeVex;
using System.Text;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess
    {

        /// <summary>
        /// Returns a question's extra fields, looked up by its Guid, as key/value pairs through the
        /// shared cache. On schemas older than v_4_0_2_MorseCode it returns null rather than an
        /// empty array, so callers must check for null.
        /// </summary>
        public KeyValuePair<string, string>[] GetQuestionExtraFields(Guid questionID, QuestionExtraFieldType questionType)
        {
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_2_MorseCode)
            {
                return DataAccessStatic.RunCachedLookup(
                    m_oCache,
                    m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.QuestionExtraFields,
                    String.Join("\0||\0", new object[] { questionID, questionType }),
                    () =>
                    {
                        // The connection is created inside the delegate, so one is opened only
                        // when RunCachedLookup invokes it, and it is disposed before the value is
                        // handed back.
                        using (var sqlConn = GetSQLConnection())
                        {
                            // The Guid goes in the second argument and the int ID is null; the int
                            // overload below passes them the other way round.
                            return DataAccessStatic.GetQuestionExtraFields(null, questionID, questionType, localDataProviderType: null, pplusConn: sqlConn);
                        }
                    });
            }
            return null;
        }

        /// <summary>
        /// Same as the Guid overload but keyed by the question's integer ID, with the same null
        /// result on older schemas.
        /// </summary>
        public KeyValuePair<string, string>[] GetQuestionExtraFields(int questionIntID, QuestionExtraFieldType questionType)
        {
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_2_MorseCode)
            {
                return DataAccessStatic.RunCachedLookup(
                    m_oCache,
                    m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.QuestionExtraFields,
                    String.Join("\0||\0", new object[] { questionIntID, questionType }),
                    () =>
                    {
                        using (var sqlConn = GetSQLConnection())
                        {
                            return DataAccessStatic.GetQuestionExtraFields(questionIntID, null, questionType, localDataProviderType: null, pplusConn: sqlConn);
                        }
                    });
            }
            return null;
        }

        /// <summary>
        /// Returns every stored value of the named extra field, sorted by FieldValueOrder. The list
        /// is empty when the schema is older than v_4_0_2_MorseCode or when no field has that name.
        /// </summary>
        public List<string> GetExtraFieldValues(string FieldName)
        {
            var result = new List<string>();

            var query = new StringBuilder();
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_2_MorseCode)
            {
                // NOLOCK reads without shared locks, so values still being written by another
                // transaction can be seen before they commit.
                query.AppendLine("SELECT EFV.FieldValue FROM QuestionExtraFieldValues EFV with (NOLOCK)");
                query.AppendLine("JOIN QuestionExtraFields EF ON EF.QuestionExtraFieldID = EFV.QuestionExtraFieldID");
                query.AppendLine("WHERE EF.FieldName = @FieldName ORDER BY EFV.FieldValueOrder");
                // The command runs with no Open call, so GetSQLConnection is expected to return an
                // open connection; the other members here depend on the same thing.
                using (var sqlconn = GetSQLConnection())
                {
                    using (var cmd = sqlconn.CreateCommand())
                    {
                        cmd.CommandText = query.ToString();
                        // The field name is sent as a parameter, so a name containing quotes
                        // reaches the WHERE clause as data.
                        cmd.Parameters.AddWithValue("@FieldName", FieldName);
                        using (var r = cmd.ExecuteReader())
                        {
                            while (r.Read())
                            {
                                // If several fields share the name, their values come back
                                // together, interleaved by FieldValueOrder.
                                result.Add(r.GetString(0));
                            }
                        }
                    }
                }
            }
            return result;
        }

        [Obsolete]
        public Guid AddGroup(Guid GroupID, string Name)
        {
            throw new NotImplementedException();
        }

        [Obsolete]
        public ArrayList GetAllGroups()
        {
            return new ArrayList();
        }

        [Obsolete]
        public void DeleteGroup(Guid GroupID)
        {
            throw new NotImplementedException();
        }

        [Obsolete]
        public ZALDETIAArrayList3 GetAllStandards(Guid GroupID)
        {
            return new StandardList();
        }

        [Obsolete]
        public string GetStandardSerialization(Guid StandardID)
        {
            return string.Empty;
        }

        [Obsolete]
        public void DeleteStandard(Guid StandardID)
        {
            throw new NotImplementedException();
        }

        [Obsolete]
        public Guid AddStandard(Guid StandardID, string Name,
                                 float Height, float Width, string StandardSerialization, Guid GroupID)
        {
            throw new NotImplementedException();
        }

        [Obsolete]
        public DataSet GetWindowSetStandards(int WindowSetID, int NumberWide)
        {
            return new DataSet();
        }

        /// <summary>
        /// Sets the Name of the window-set standard with this ID. When no row matches, nothing
        /// changes and Update writes nothing.
        /// </summary>
        public void RenameWindowSetStandard(Guid StandardID, string Name)
        {
            lock (m_sLocker)
            {
                string sQuery;

                sQuery = "Select * from windowsetstandards where standardid = '" + StandardID.ToString() + "'";
                using (SqlConnection oConn = GetSQLConnection())
                {
                    // The SELECT * is also the template SqlCommandBuilder uses to build the
                    // UPDATE, so it must return the table's key column.
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oConn) { CommandType = CommandType.Text });
                    DataSet oDS = new DataSet();
                    // The builder is not stored anywhere: constructing it attaches it to the
                    // adapter, and that is what gives Update its generated INSERT, UPDATE and
                    // DELETE commands. Without it, Update throws on the changed row.
                    new SqlCommandBuilder(oDA);
                    // AddWithKey loads the primary key and the column constraints into the filled
                    // table along with the data.
                    oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    oDA.Fill(oDS, "WindowsetStandards");
                    // Only the first row is renamed, since the filter is on a single standard ID.
                    if (oDS.Tables[0].Rows.Count > 0) oDS.Tables[0].Rows[0]["Name"] = Name;
                    oDA.Update(oDS, "WindowsetStandards");
                }
            }
        }

        /// <summary>
        /// Same as RenameWindowSetStandard, but against the WindowStandards table.
        /// </summary>
        public void RenameWindowStandard(Guid StandardID, string Name)
        {
            lock (m_sLocker)
            {
                string sQuery;

                sQuery = "Select * from windowstandards with (NOLOCK)  where standardid = '" + StandardID.ToString() + "'";
                using (SqlConnection oConn = GetSQLConnection())
                {
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oConn) { CommandType = CommandType.Text });
                    DataSet oDS = new DataSet();
                    new SqlCommandBuilder(oDA);
                    oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    oDA.Fill(oDS, "WindowStandards");
                    if (oDS.Tables[0].Rows.Count > 0) oDS.Tables[0].Rows[0]["Name"] = Name;
                    oDA.Update(oDS, "WindowStandards");
                }
            }
        }

        /// <summary>
        /// Inserts or updates the ParadigmEDI row with the given ID and returns that row's ID. It
        /// works in the database named by IntegrationDBConnectionString, not through
        /// GetSQLConnection.
        /// </summary>
        public Guid AddEDIWindowset(Guid ID, string Desc, string Serialization, int WSID, string EDICode, string IntegrationDBConnectionString, string CustomerItemNumber, Guid ConfiguratorVersion)
        {
            SqlConnection oImportConn;
            DataSet oDS;
            bool bExists;
            DataRow oRow;

            lock (m_sLocker)
            {
                bExists = false;
                // The connection is created here and disposed in the finally block, so it is
                // released even when Open, Fill or Update throws.
                oImportConn = new SqlConnection(IntegrationDBConnectionString);
                try
                {
                oImportConn.Open();

                string sQuery = "Select * from ParadigmEDI  with (NOLOCK) where id = '" + ID.ToString() + "'";

                SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oImportConn) { CommandType = CommandType.Text });
                oDS = new DataSet();
                new SqlCommandBuilder(oDA);
                oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                oDA.Fill(oDS, "ParadigmEDI");
                // An existing row is edited in place; otherwise a detached new row is built from
                // the table's schema and added further down.
                if (oDS.Tables[0].Rows.Count > 0)
                {
                    oRow = oDS.Tables[0].Rows[0];
                    bExists = true;
                }
                else
                {
                    oRow = oDS.Tables[0].NewRow();
                    bExists = false;
                }

                // These six columns are written on both insert and update, so an update replaces
                // all of them with the arguments.
                oRow["Description"] = Desc;
                oRow["XML"] = Serialization;
                oRow["WSID"] = WSID;
                oRow["EDICode"] = EDICode;
                oRow["CustomerItemNum"] = CustomerItemNumber;
                oRow["ConfiguratorVersion"] = ConfiguratorVersion;
                // A new row gets a freshly generated Guid rather than the ID passed in. For
                // example, calling with an ID that has no row returns a different Guid, so callers
                // must use the returned value.
                if (!bExists)
                {
                    oRow["ID"] = Guid.NewGuid();
                    oDS.Tables[0].Rows.Add(oRow);
                }

                // Update sends an UPDATE for an edited existing row or an INSERT for the added
                // one, using the commands from the builder.
                oDA.Update(oDS, "ParadigmEDI");
                oImportConn.Close();
                // Reading the ID after Close works because the DataRow holds its values in memory.
                ID = (Guid)oRow["ID"];
                }
                finally
                {
                    oImportConn.Dispose();
                }
            }
            return ID;
        }

        /// <summary>
        /// Upserts the WindowSetStandards row keyed by StandardID, storing size, XML, hash and
        /// layout values, and returns the row's standard ID.
        /// </summary>
        public Guid AddWindowSetStandard(Guid StandardID, string Name,
                         float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide)
        {
            string sQuery;
            DataSet oDS;
            DataRow oRow;
            bool bExists;

            // The whole fill, edit and update sequence runs under m_sLocker, so two callers in
            // this process cannot both see no row for one ID and insert twice.
            lock (m_sLocker)
            {
                bExists = false;
                sQuery = "Select * from windowsetstandards with (NOLOCK)  where standardid = '" + StandardID.ToString() + "'";

                using (SqlConnection oConn = GetSQLConnection())
                {
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oConn) { CommandType = CommandType.Text });
                    oDS = new DataSet();
                    new SqlCommandBuilder(oDA);
                    oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                    oDA.Fill(oDS, "WindowsetStandards");
                    // Tables[0] is the table just filled, because the DataSet is new and Fill adds
                    // a single table for the single result set.
                    if (oDS.Tables[0].Rows.Count > 0)
                    {
                        oRow = oDS.Tables[0].Rows[0];
                        bExists = true;
                    }
                    else
                    {
                        oRow = oDS.Tables[0].NewRow();
                    }

                    // Every column below is set on insert and overwritten on update.
                    oRow["Name"] = Name;
                    oRow["Width"] = Width;
                    oRow["Height"] = Height;
                    oRow["XML"] = Serialization;
                    oRow["WSID"] = WSID;
                    oRow["HashValue"] = HashValue;
                    oRow["NumberWide"] = NumberWide;
                    // VisibleInConfigurator is set to 1 on every call, so editing a hidden
                    // standard through this method makes it visible again.
                    oRow["VisibleInConfigurator"] = 1;

                    if (!bExists)
                    {
                        // As with the EDI record, an insert ignores the requested StandardID and
                        // stores a new Guid; e.g. passing Guid.Empty for a new standard returns
                        // the generated ID.
                        oRow["StandardID"] = Guid.NewGuid();
                        oDS.Tables[0].Rows.Add(oRow);
                    }
                    oDA.Update(oDS, "WindowSetStandards");
                }

                // This runs after the connection is disposed and takes the value from the
                // in-memory row, which for an insert holds the new Guid.
                StandardID = (Guid)oRow["StandardID"];
            }
            return StandardID;
        }

        /// <summary>
        /// Upserts a WindowStandards row keyed by StandardID, including its window ID and group,
        /// and returns the stored standard ID.
        /// </summary>
        public Guid AddWindowStandard(Guid StandardID, string Name, float Height, float Width,
                            string Serialization, int HashValue, int WID, int WSID, Guid GroupID)
        {
            string sQuery;
            DataSet oDS;
            DataRow oRow;
            bool bExists;

            lock (m_sLocker)
            {
                bExists = false;
                sQuery = "Select * from windowstandards with (NOLOCK)  where standardid = '" + StandardID.ToString() + "'";

                using (SqlConnection oConn = GetSQLConnection())
                {
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oConn) { CommandType = CommandType.Text });
                    oDS = new DataSet();
                    new SqlCommandBuilder(oDA);
                    oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    oDA.Fill(oDS, "WindowStandards");
                    if (oDS.Tables[0].Rows.Count > 0)
                    {
                        oRow = oDS.Tables[0].Rows[0];
                        bExists = true;
                    }
                    else
                    {
                        oRow = oDS.Tables[0].NewRow();
                    }

                    oRow["Name"] = Name;
                    oRow["Width"] = Width;
                    oRow["Height"] = Height;
                    oRow["XML"] = Serialization;
                    oRow["WID"] = WID;
                    oRow["WSID"] = WSID;
                    oRow["HashValue"] = HashValue;
                    oRow["GroupID"] = GroupID;
                    // Same insert rule as AddWindowSetStandard: a new row gets a generated
                    // StandardID. Unlike the window-set version, no visibility column is set.
                    if (!bExists)
                    {
                        oRow["StandardID"] = Guid.NewGuid();
                        oDS.Tables[0].Rows.Add(oRow);
                    }
                    oDA.Update(oDS, "WindowStandards");
                }
                StandardID = (Guid)oRow["StandardID"];
            }
            return StandardID;
        }

        /// <summary>
        /// Edit is the add upsert under another name. AddWindowSetStandard takes m_sLocker again on
        /// the same thread, which a C# lock allows without deadlock. An ID with no row creates a
        /// new standard with a new ID.
        /// </summary>
        public Guid EditWindowSetStandard(Guid StandardID, string Name,
                                  float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide)
        {
            lock (m_sLocker)
            {
                return AddWindowSetStandard(StandardID, Name,
                                            Height, Width, Serialization, HashValue, WSID, NumberWide);
            }
        }

        /// <summary>
        /// Calls AddWindowStandard under the same re-entrant lock, so it also creates a new row
        /// when the ID is unknown.
        /// </summary>
        public Guid EditWindowStandard(Guid StandardID, string Name,
                                       float Height, float Width, string Serialization, int HashValue,
                                       int WID, int WSID, Guid GroupID)
        {
            lock (m_sLocker)
            {
                return AddWindowStandard(StandardID, Name,
                                         Height, Width, Serialization, HashValue, WID, WSID, GroupID);
            }
        }

        /// <summary>
        /// Lists the window sets included in a window set for the given location, each as a
        /// WindowSetInfo. Each name comes from an alternate description when one exists, otherwise
        /// from the translated stored name.
        /// </summary>
        public ArrayList GetCustomInclusions(int WindowSetID, CustomLocation eLocation)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                ArrayList oWS = new ArrayList();

                using (SqlConnection oConn = GetSQLConnection())
                {
                    var oDBConn = new OnDemandConnection(oConn);

                    // Alternate descriptions are loaded before the reader opens, through an
                    // OnDemandConnection over the same connection plus the cache.
                    var altDescs = DataAccessStatic.GetAltDescriptions(m_gClientID, oDBConn, m_eCurrentSchemaVersion, null, m_oCache, m_oCacheSettings);

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetCustomInclusions", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@WindowSetID", SqlDbType.Int);
                        sParam.Value = WindowSetID;
                        oCmd.Parameters.Add(sParam);

                        sParam = new SqlParameter("@Location", SqlDbType.Int);
                        // Both the requested location and CustomLocation.Both are sent, so
                        // inclusions marked Both appear whichever location is asked for.
                        sParam.Value = Convert.ToInt32(eLocation);
                        oCmd.Parameters.Add(sParam);

                        sParam = new SqlParameter("@BothLocation", SqlDbType.Int);
                        sParam.Value = Convert.ToInt32(CustomLocation.Both);
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        // Older schemas run the same selection as inline SQL, with the numeric
                        // enum values written into the text.
                        oCmd = new SqlCommand("select WindowSets.WindowSetID, NAME from WindowSets with (NOLOCK)  inner join CustomInclusions with (NOLOCK)  on CustomInclusions.WindowSetIncluded = WindowSets.WindowSetID where CustomInclusions.WindowSetID = " + WindowSetID.ToString() + " and (location = " + Convert.ToInt32(eLocation).ToString() + " or location = " + Convert.ToInt32(CustomLocation.Both).ToString() + ")", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }
                    // Both branches are read the same way: column 0 as an int window set ID and
                    // column 1 as a string name, so the stored procedure must return its columns
                    // in that order. CloseConnection closes the connection when the reader is
                    // disposed.
                    using (SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (oReader.Read())
                        {
                            WindowSetInfo oWindowSetInfo = new WindowSetInfo();
                            oWindowSetInfo.WindowSetID = oReader.GetInt32(0);

                            // Each row does a linear search of the alternate descriptions, and the
                            // first match for the window set ID wins.
                            var altDesc = altDescs.FirstOrDefault(x => x.WindowSetID == oWindowSetInfo.WindowSetID);
                            if (altDesc != null)
                            {
                                oWindowSetInfo.WindowSetName = altDesc.AlternateWSName;
                            }
                            else
                            {
                                // Without an alternate description, the stored name goes through
                                // the translator under the WindowSets table, keyed by the window
                                // set ID and the Name column, subject to m_bEnableTranslator.
                                oWindowSetInfo.WindowSetName = DataAccessStatic.Translate( oReader.GetString(1), TranslationTables.WindowSets, oWindowSetInfo.WindowSetID.ToString(),
                                                                "Name", m_bEnableTranslator, m_oTranslator);
                            }

                            oWS.Add(oWindowSetInfo);
                        }
                    }
                }                
                // An empty list comes back when the window set has no inclusions.
                return oWS;
            }
        }

        /// <summary>
        /// Upserts WindowSetStandards2, which, unlike WindowSetStandards, stores no XML, keeps the
        /// hash in a HashCode column and also holds a GroupID. Returns the stored standard ID.
        /// </summary>
        public Guid AddWindowSetStandard2(Guid StandardID, string Name,
                                 float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID)
        {
            string sQuery;
            DataSet oDS;
            DataRow oRow;
            bool bExists;

            lock (m_sLocker)
            {
                bExists = false;
                sQuery = "Select * from windowsetstandards2 with (NOLOCK)  where standardid = '" + StandardID.ToString() + "'";

                using (SqlConnection oConn = GetSQLConnection())
                {
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oConn) { CommandType = CommandType.Text });
                    oDS = new DataSet();
                    new SqlCommandBuilder(oDA);
                    oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                    oDA.Fill(oDS, "WindowsetStandards2");
                    if (oDS.Tables[0].Rows.Count > 0)
                    {
                        oRow = oDS.Tables[0].Rows[0];
                        bExists = true;
                    }
                    else
                    {
                        oRow = oDS.Tables[0].NewRow();
                    }

                    oRow["Name"] = Name;
                    oRow["Width"] = Width;
                    oRow["Height"] = Height;
                    oRow["WSID"] = WSID;
                    oRow["HashCode"] = HashValue;
                    oRow["NumberWide"] = NumberWide;
                    oRow["GroupID"] = GroupID;

                    // New rows get a generated StandardID, as in the other Add methods.
                    if (!bExists)
                    {
                        oRow["StandardID"] = Guid.NewGuid();
                        oDS.Tables[0].Rows.Add(oRow);
                    }
                    oDA.Update(oDS, "WindowSetStandards2");
                }

                StandardID = (Guid)oRow["StandardID"];
            }
            return StandardID;
        }

        /// <summary>
        /// Calls AddWindowSetStandard2 under the re-entrant lock, so an unknown ID creates a new
        /// row.
        /// </summary>
        public Guid EditWindowSetStandard2(Guid StandardID, string Name,
                                  float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID)
        {
            lock (m_sLocker)
            {
                return AddWindowSetStandard2(StandardID, Name,
                                             Height, Width, HashValue, WSID, NumberWide, GroupID);
            }
        }

        /// <summary>
        /// Returns the XML of a window-set standard, or an empty string when no row matches or the
        /// column is NULL.
        /// </summary>
        public string GetWindowSetStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                object oReturn;
                String rtnVal = "";

                using (SqlConnection oConn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetWindowSetStandard",oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        sParam.Direction = ParameterDirection.Input;
                        sParam.Value = StandardID;
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        oCmd = new SqlCommand("select xml from windowsetstandards  with (NOLOCK) where standardid = '" + StandardID.ToString() + "'", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }
                    // ExecuteScalar yields null for no rows and DBNull.Value for a NULL column;
                    // both leave the empty-string default in place.
                    oReturn = oCmd.ExecuteScalar();
                    if (oReturn != null && oReturn != DBNull.Value)
                    {
                        rtnVal = Convert.ToString(oReturn);
                    }
                }
                return rtnVal;
            }
        }

        [Obsolete]
        public string GetWindowSetStandard2(Guid StandardID)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Builds a Standard from the WindowSetStandards2 row, returned as object, or null when no
        /// row matches.
        /// </summary>
        public object GetWindowSetStandard2Class(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                Standard oStandard = null;

                using (SqlConnection oConn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetWindowSetStandard2Class", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        sParam.Value = StandardID;
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        oCmd = new SqlCommand("select standardid, width, height, name, hashcode, numberwide from windowsetstandards2 with (NOLOCK)  where " + "standardid = '" + StandardID.ToString() + "'", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }

                    // Columns are read by name, so the stored procedure must return standardid,
                    // width, height, name, hashcode and numberwide.
                    using (SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        // If several rows come back, each one replaces the previous Standard and
                        // the last is returned.
                        while (oReader.Read())
                        {
                            oStandard = new Standard();
                            // A NULL standardid leaves ID at the Standard's default.
                            if (oReader["standardid"] != DBNull.Value)
                            {
                                oStandard.ID = (Guid)oReader["standardid"];
                            }
                            double hold = Convert.ToDouble(oReader["width"]);
                            oStandard.Width = Convert.ToSingle(hold);
                            hold = Convert.ToDouble(oReader["height"]);
                            oStandard.Height = Convert.ToSingle(hold);
                            oStandard.Name = Convert.ToString(oReader["name"]);
                            oStandard.HashCode = Convert.ToInt32(oReader["hashcode"]);
                            // The type is set to WindowSet here; GetWindowSetStandardClass below
                            // does not set this field.
                            oStandard.standardType = StandardTypes.WindowSet;
                            oStandard.NumberWide = Convert.ToInt32(oReader["numberwide"]);
                            oStandard.Visible = true;
                        }
                    }
                }

                return oStandard;
            }
        }

        /// <summary>
        /// Same mapping as GetWindowSetStandard2Class, but from WindowSetStandards, whose hash
        /// column is hashvalue. Returns null when no row matches.
        /// </summary>
        public object GetWindowSetStandardClass(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                SqlDataReader oReader = null;
                Standard oStandard = null;

                using (SqlConnection oConn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetWindowSetStandardClass", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        sParam.Value = StandardID;
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        oCmd = new SqlCommand("select standardid, width, height, name, hashvalue, numberwide from windowsetstandards with (NOLOCK)  where " + "standardid = '" + StandardID.ToString() + "'", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }

                    using (oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (oReader.Read())
                        {
                            oStandard = new Standard();
                            if (oReader["standardid"] != DBNull.Value)
                            {
                                oStandard.ID = (Guid)oReader["standardid"];
                            }
                            double hold = Convert.ToDouble(oReader["width"]);
                            oStandard.Width = Convert.ToSingle(hold);
                            hold = Convert.ToDouble(oReader["height"]);
                            oStandard.Height = Convert.ToSingle(hold);
                            oStandard.Name = Convert.ToString(oReader["name"]);
                            oStandard.HashCode = Convert.ToInt32(oReader["hashvalue"]);
                            oStandard.NumberWide = Convert.ToInt32(oReader["numberwide"]);
                            oStandard.Visible = true;
                        }
                    }
                }

                return oStandard;
            }
        }

        /// <summary>
        /// Returns a window standard's GroupID, or Guid.Empty when no row matches or the value is
        /// NULL.
        /// </summary>
        public Guid GetWindowStandardGroupID(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                object oReturn;
                Guid oRtn = Guid.Empty;

                using (SqlConnection oConn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetWindowStandardGroupID", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        sParam.Value = StandardID;
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        oCmd = new SqlCommand("select GroupID from windowstandards with (NOLOCK)  where " + "standardid = '" + StandardID.ToString() + "'", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }
                    oReturn = oCmd.ExecuteScalar();
                    if (oReturn != null && oReturn != DBNull.Value)
                    {
                        // The direct unbox requires the value to come back as a Guid.
                        oRtn = (Guid)oReturn;
                    }
                }
                return oRtn;
            }
        }

        /// <summary>
        /// Returns a window standard's XML, with an empty string for a missing row or a NULL value,
        /// in the same way as GetWindowSetStandard.
        /// </summary>
        public string GetWindowStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                object oReturn;
                String rtnVal = "";

                using (SqlConnection oConn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetWindowStandard", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        sParam.Value = StandardID;
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        oCmd = new SqlCommand("select xml from windowstandards  with (NOLOCK) where " + "standardid = '" + StandardID.ToString() + "'", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }
                    oReturn = oCmd.ExecuteScalar();
                    if (oReturn != null && oReturn != DBNull.Value)
                    {
                        rtnVal = Convert.ToString(oReturn);
                    }
                }
                return rtnVal;
            }
        }

        /// <summary>
        /// Returns the WSID of a window-set standard, using an inline query on every schema
        /// version, and 0 when no row matches.
        /// </summary>
        public int GetWindowsetStandardWSID(Guid StandardID)
        {
            lock (m_sLocker)
            {
                DataSet oDS;
                String sQuery;
                int iRtn = 0;

                sQuery = "select WSID from WindowSetStandards with (NOLOCK)  where StandardID = '" + StandardID.ToString() + "'";

                using (var oConn = GetSQLConnection())
                {
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sQuery, oConn) { CommandType = CommandType.Text });
                    oDS = new DataSet();
                    oDA.Fill(oDS, "WindowSetStandards");
                    if (oDS.Tables[0].Rows.Count > 0)
                    {
                        // Rows[0][0] is WSID, the only column selected.
                        iRtn = Convert.ToInt32(oDS.Tables[0].Rows[0][0]);
                    }
                }

                return iRtn;
            }
        }

        /// <summary>
        /// Returns a window standard's WSID, taken from a stored procedure or inline SQL depending
        /// on the schema.
        /// </summary>
        public int GetStandardWSID(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand oCmd;
                object oReturn;
                int rtnVal = 0;

                using (SqlConnection oConn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_4_0_0_Cummings)
                    {
                        oCmd = new SqlCommand("GetStandardWSID", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;

                        SqlParameter sParam = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        sParam.Value = StandardID;
                        oCmd.Parameters.Add(sParam);
                    }
                    else
                    {
                        oCmd = new SqlCommand("select WSID from WindowStandards where StandardID = '" + StandardID.ToString() + "'", oConn);
                        oCmd.CommandType = CommandType.Text;
                    }

                    oReturn = oCmd.ExecuteScalar();
                    // ExecuteScalar returns null when no row matches, which leaves the result at
                    // 0.
                    if (oReturn != null)
                    {
                        rtnVal = Convert.ToInt32(oReturn);
                    }
                }

                return rtnVal;
            }
        }

        /// <summary>
        /// Deletes the window-set standard with this ID; a missing row raises no error and the
        /// affected count is ignored.
        /// </summary>
        public void DeleteWindowSetStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                string sQuery;

                sQuery = "delete from WindowSetStandards where StandardID = '" + StandardID.ToString() + "'";
                using (SqlConnection oConn = GetSQLConnection())
                {
                    new SqlCommand(sQuery, oConn).ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes the window standard with this ID, also ignoring how many rows were removed.
        /// </summary>
        public void DeleteWindowStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                string sQuery;

                sQuery = "delete from WindowStandards where StandardID = '" + StandardID.ToString() + "'";
                using (SqlConnection oConn = GetSQLConnection())
                {
                    new SqlCommand(sQuery, oConn).ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// this function returns the base lead time for the application
        /// </summary>
		public int GetBaseLeadTime()
		{
			lock(m_sLocker)
			{
				String sSQL;
                DataSet oDS;
                int iLeadTime = 0;

                // Schemas from v_2_1_1_Santa on use the GetBaseLeadTime procedure; older ones use
                // sp_GetBaseLeadTime.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.v_2_1_1_Santa)
                {
                    sSQL = "GetBaseLeadTime";
                }
                else
                {
                    sSQL = "sp_GetBaseLeadTime";
                }
                using (SqlConnection oConn = GetSQLConnection())
                {
                    SqlDataAdapter oDA = new SqlDataAdapter(new SqlCommand(sSQL, oConn) { CommandType = CommandType.StoredProcedure });
                    oDS = new DataSet();
                    oDA.Fill(oDS, "leadtime");
                    // Zero is returned when the procedure gives no rows; the (int) unbox requires
                    // LeadTime to come back as an int.
                    if (oDS.Tables[0].Rows.Count > 0)
                        iLeadTime = (int)oDS.Tables[0].Rows[0]["LeadTime"];
                }

                return iLeadTime;
			}
		}

    }//end of class
}
