namespace WeltaRia.Data
{
    using System;
    using System.Collections;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using WeltaRia;
    using ZALDETIA.User;
    using FENMERO.ParadigmSqlRetry;
    using FENMERO.ParadigmSqlRetry.SqlServer;

    public partial class RemoteDataAccess : IInternalDataAccess, IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        public void RenameWindowSetStandard(Guid StandardID, string Name)
        {
            lock (m_sLocker)
            {
                string ssqlWO = "Select * from windowsetstandards where standardid = @StandardID";
                using (SqlConnection conIn = this.GetSQLConnection())
                {
                    SqlCommand sqlCommandWo = new SqlCommand(ssqlWO, conIn);
                    sqlCommandWo.CommandType = CommandType.Text;
                    sqlCommandWo.Parameters.AddWithValue("@StandardID", StandardID);
                    SqlDataAdapter mySqlDataAdapterWo = new SqlDataAdapter(sqlCommandWo);

                    DataSet dsWo = new DataSet();

                    // The builder has to exist before Update. It supplies the UPDATE command that
                    // writes the changed Name, and it relies on the key schema added by AddWithKey
                    // to find the row.
                    SqlCommandBuilder mySqlCommandBuilderWo = new SqlCommandBuilder(mySqlDataAdapterWo);
                    mySqlDataAdapterWo.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    mySqlDataAdapterWo.Fill(dsWo, "WindowsetStandards");

                    // If no standard has this ID, nothing changes and Update sends no command, so
                    // renaming an unknown ID is silently a no-op.
                    if (dsWo.Tables[0].Rows.Count > 0)
                    {
                        dsWo.Tables[0].Rows[0]["Name"] = Name;

                    }
                    mySqlDataAdapterWo.Update(dsWo, "WindowsetStandards");
                }
            }
        }
        public void RenameWindowStandard(Guid StandardID, string Name)
        {
            lock (m_sLocker)
            {
                // This read uses NOLOCK while the set-standard rename does not. The row loaded
                // here may therefore include uncommitted data that the update then writes back
                // against.
                string ssqlWO = "Select * from windowstandards with (NOLOCK)  where standardid = @StandardID";
                using (SqlConnection conIn = this.GetSQLConnection())
                {
                    SqlCommand sqlCommandWo = new SqlCommand(ssqlWO, conIn);
                    sqlCommandWo.CommandType = CommandType.Text;
                    sqlCommandWo.Parameters.AddWithValue("@StandardID", StandardID);
                    SqlDataAdapter mySqlDataAdapterWo = new SqlDataAdapter(sqlCommandWo);

                    DataSet dsWo = new DataSet();

                    SqlCommandBuilder mySqlCommandBuilderWo = new SqlCommandBuilder(mySqlDataAdapterWo);
                    mySqlDataAdapterWo.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    mySqlDataAdapterWo.Fill(dsWo, "WindowStandards");

                    if (dsWo.Tables[0].Rows.Count > 0)
                    {
                        dsWo.Tables[0].Rows[0]["Name"] = Name;

                    }
                    mySqlDataAdapterWo.Update(dsWo, "WindowStandards");
                }
            }
        }
        /// <summary>
        /// Add an entry to the custom PKEDI schema. This should be used only if the user has 
        /// the correct vendor-version database installed.
        /// </summary>
        /// <param name="ID">The ID of this charge, this is the key field</param>
        /// <param name="Desc">The general description</param>
        /// <param name="Serialization">The serialized version of the window</param>
        /// <param name="WSID">The Windowset ID for this sku configuration</param>
        /// <param name="EDICode">The 4-digit SAP code for EDI purposes</param>
        /// <param name="IntegrationDBConnectionString">The connection to the 
        /// integration DB sent into an OEB from launching the Configurator.</param>
        /// <param name="CustomerItemNumber">The Customer's SKU for a given window. </param>
        /// <param name="ConfiguratorVersion">The version of the configurator that generated this charge.</param>
        /// <returns>The GUID of the record in the database</returns>
        public Guid AddEDIWindowset(
            Guid ID,
            string Desc,
            string Serialization,
            int WSID,
            string EDICode,
            string IntegrationDBConnectionString,
            string CustomerItemNumber,
            Guid ConfiguratorVersion)
        {
            lock (m_sLocker)
            {
                bool bupdate = false;
                string CmdString;
                SqlCommand mySqlCommand;
                SqlDataAdapter mySqlDataAdapter;
                DataSet dsData;
                SqlCommandBuilder mySqlCommandBuilder;
                DataRow myDataRow;

                SqlServerRetry sqlRetry = CreateRetryModule(IntegrationDBConnectionString);
                // The whole read, change and write runs inside the retry delegate against the
                // integration database, so a retried attempt reads the row again before writing.
                // The locals above are reassigned on every attempt, so a failed attempt leaves no
                // stale row behind.
                return sqlRetry.ExecuteWithRetry<Guid>(IntConnection =>
                {
                    #region Get the data from ParadigmEDI table
                    CmdString = "Select * from ParadigmEDI  with (NOLOCK) where id = @ID";
                    mySqlCommand = new SqlCommand(CmdString, IntConnection);
                    mySqlCommand.CommandType = CommandType.Text;
                    mySqlCommand.Parameters.AddWithValue("@ID", ID);
                    mySqlDataAdapter = new SqlDataAdapter(mySqlCommand);
                    dsData = new DataSet();
                    mySqlCommandBuilder = new SqlCommandBuilder(mySqlDataAdapter);
                    mySqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    mySqlDataAdapter.Fill(dsData, "ParadigmEDI");

                    // A row with this ID is updated in place. Otherwise a new row is added with a
                    // newly generated GUID, and the supplied ID is not used as its key. The
                    // returned GUID is the caller's ID only when the row already existed.
                    if (dsData.Tables[0].Rows.Count > 0)
                    {
                        myDataRow = dsData.Tables[0].Rows[0];
                        bupdate = true;
                    }
                    else
                    {
                        myDataRow = dsData.Tables[0].NewRow();
                        bupdate = false;
                    }

                    myDataRow["Description"] = Desc;
                    myDataRow["XML"] = Serialization;
                    myDataRow["WSID"] = WSID;
                    myDataRow["EDICode"] = EDICode;
                    myDataRow["CustomerItemNum"] = CustomerItemNumber;
                    myDataRow["ConfiguratorVersion"] = ConfiguratorVersion;

                    // The key is assigned only for new rows. An existing row keeps its ID, so
                    // repeated calls with the same ID update a single record.
                    if (!bupdate)
                    {
                        myDataRow["ID"] = Guid.NewGuid();
                        dsData.Tables[0].Rows.Add(myDataRow);
                    }

                    // SqlCommandBuilder creates the insert and update commands from the key schema
                    // loaded through MissingSchemaAction.AddWithKey. If the table has no primary
                    // key, the update path fails at this point.
                    mySqlDataAdapter.Update(dsData, "ParadigmEDI");

                    // The row is read after Update, so the value returned is the ID held in the
                    // stored row.
                    return (Guid)myDataRow["ID"];

                    #endregion
                });

            }
        }

        // Add Window Set Standards to the Database

        /// <summary>
        /// Add a Window set standard to the database.
        /// </summary>
        /// <param name="StandardID">The ID of the standard.</param>
        /// <param name="Name">The name of the Standard</param>
        /// <param name="Height">The overall structural height of the standard.</param>
        /// <param name="Width">The overall stuctural width of the standard</param>
        /// <param name="Serialization">The serialized standard XML</param>
        /// <param name="HashValue">The hash value of the standard.</param>
        /// <param name="WSID">Windowset ID of the standard</param>
        /// <param name="NumberWide">The number of windows contained in the standard.</param>
        /// <returns></returns>
        public Guid AddWindowSetStandard(Guid StandardID, string Name, float Height, float Width,
        string Serialization, int HashValue, int WSID, int NumberWide)
        {
            lock (m_sLocker)
            {
                bool bupdate = false;
                string CmdString = "Select * from windowsetstandards with (NOLOCK)  where standardid = @StandardID";
                DataRow myDataRow;
                using (SqlConnection conIn = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(CmdString, conIn);
                    mySqlCommand.CommandType = CommandType.Text;
                    mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    SqlDataAdapter mySqlDataAdapter = new SqlDataAdapter(mySqlCommand);

                    DataSet dsData = new DataSet();

                    SqlCommandBuilder mySqlCommandBuilder = new SqlCommandBuilder(mySqlDataAdapter);
                    mySqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    mySqlDataAdapter.Fill(dsData, "WindowsetStandards");

                    // The method is an upsert. An existing StandardID updates that row, while an
                    // unknown one inserts a new row under a freshly generated ID, which is what
                    // gets returned. Callers should store the returned GUID and not the one they
                    // passed in.
                    if (dsData.Tables[0].Rows.Count > 0)
                    {
                        myDataRow = dsData.Tables[0].Rows[0];
                        bupdate = true;
                    }
                    else
                    {
                        myDataRow = dsData.Tables[0].NewRow();
                    }

                    myDataRow["Name"] = Name;
                    myDataRow["Width"] = Width;
                    myDataRow["Height"] = Height;
                    myDataRow["XML"] = Serialization;
                    myDataRow["WSID"] = WSID;
                    myDataRow["HashValue"] = HashValue;
                    myDataRow["NumberWide"] = NumberWide;
                    // Every save marks the standard as visible in the configurator, including
                    // updates to a standard that had been hidden.
                    myDataRow["VisibleInConfigurator"] = 1;

                    if (!bupdate)
                    {
                        myDataRow["StandardID"] = Guid.NewGuid();
                        dsData.Tables[0].Rows.Add(myDataRow);
                    }

                    // The table name given here differs in case from the one used in Fill. DataSet
                    // table lookup ignores case when only one table matches, so the same table is
                    // updated.
                    mySqlDataAdapter.Update(dsData, "WindowSetStandards");
                }
                // This reads from the in-memory row after the connection is closed. It holds the
                // existing key or the newly generated one.
                return (Guid)myDataRow["StandardID"];
            }
        }

        /// <summary>
        /// Add a Windowstandard to the database.
        /// </summary>
        /// <param name="StandardID">The ID of the standard.</param>
        /// <param name="Name">The name of the Standard</param>
        /// <param name="Height">The overall structural height of the standard.</param>
        /// <param name="Width">The overall stuctural width of the standard</param>
        /// <param name="Serialization">The serialized standard XML</param>
        /// <param name="HashValue">The hash value of the standard.</param>
        /// <param name="WID">Window ID for the standard.</param>
        /// <param name="WSID">Windowset ID of the standard</param>
        /// <param name="GroupID">The GroupID of this Standard.</param>
        /// <returns></returns>
        public Guid AddWindowStandard(Guid StandardID, string Name, float Height, float Width,
        string Serialization, int HashValue, int WID, int WSID, Guid GroupID)
        {
            lock (m_sLocker)
            {
                bool bupdate = false;
                string CmdString = "Select * from windowstandards with (NOLOCK)  where standardid = @StandardID";
                DataRow myDataRow;
                using (SqlConnection conIn = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(CmdString, conIn);
                    mySqlCommand.CommandType = CommandType.Text;
                    mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    SqlDataAdapter mySqlDataAdapter = new SqlDataAdapter(mySqlCommand);

                    DataSet dsData = new DataSet();

                    SqlCommandBuilder mySqlCommandBuilder = new SqlCommandBuilder(mySqlDataAdapter);
                    mySqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    mySqlDataAdapter.Fill(dsData, "WindowStandards");

                    if (dsData.Tables[0].Rows.Count > 0)
                    {
                        myDataRow = dsData.Tables[0].Rows[0];
                        bupdate = true;
                    }
                    else
                    {
                        myDataRow = dsData.Tables[0].NewRow();
                    }

                    myDataRow["Name"] = Name;
                    myDataRow["Width"] = Width;
                    myDataRow["Height"] = Height;
                    myDataRow["XML"] = Serialization;
                    myDataRow["WID"] = WID;
                    myDataRow["WSID"] = WSID;
                    myDataRow["HashValue"] = HashValue;
                    myDataRow["GroupID"] = GroupID;

                    if (!bupdate)
                    {
                        myDataRow["StandardID"] = Guid.NewGuid();
                        dsData.Tables[0].Rows.Add(myDataRow);
                    }

                    mySqlDataAdapter.Update(dsData, "WindowStandards");
                }
                return (Guid)myDataRow["StandardID"];
            }
        }
        /// <summary>
        /// Allows modification of an existing WindowSetStandard
        /// </summary>
        /// <param name="StandardID">The ID to use</param>
        /// <param name="Name">New name of the Standard</param>
        /// <param name="Height">The new height</param>
        /// <param name="Width">The new width</param>
        /// <param name="Serialization">Serialized standard</param>
        /// <param name="HashValue">The hash value for the standard</param>
        /// <param name="WSID">The windowsetID of the standard</param>
        /// <param name="NumberWide">The number of windows of the standard</param>
        /// <returns></returns>
        public Guid EditWindowSetStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide)
        {
            lock (m_sLocker)
            {
                // Editing is the same upsert as adding. An ID that no longer exists creates a new
                // standard with a new ID and does not fail. The lock is re-entrant, so the nested
                // lock in the Add method does not deadlock.
                return AddWindowSetStandard(StandardID, Name, Height, Width, Serialization, HashValue, WSID, NumberWide);
            }
        }
        /// <summary>
        /// Allows modification of an existing WindowStandard
        /// </summary>
        /// <param name="StandardID">The ID to use</param>
        /// <param name="Name">New name of the Standard</param>
        /// <param name="Height">The new height</param>
        /// <param name="Width">The new width</param>
        /// <param name="Serialization">Serialized standard</param>
        /// <param name="HashValue">The hash value for the standard</param>
        /// <param name="WID">WindowID of the standard</param>
        /// <param name="WSID">The windowsetID of the standard</param>
        /// <param name="GroupID">The GroupID of this standard.</param>
        /// <returns></returns>
        public Guid EditWindowStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WID, int WSID, Guid GroupID)
        {
            lock (m_sLocker)
            {
                // This is the same upsert behaviour as the set version: an unknown ID inserts a
                // new window standard under a new GUID.
                return AddWindowStandard(StandardID, Name, Height, Width, Serialization, HashValue, WID, WSID, GroupID);
            }
        }

        /*_________________________ End of Window Standard Section --------------------*/
        /// <summary>
        /// Gets the custom inclusions of a window set for a given location.
        /// </summary>
        /// <param name="windowSetID">Window set ID to which inclusions belong.</param>
        /// <param name="location">Custom inclusion location/page.</param>
        /// <returns>Array list of inclusions for a given location.</returns>
		public ArrayList GetCustomInclusions(int windowSetID, CustomLocation location)
		{
            // This call retries through m_Retry and does not take m_sLocker. The static helper is
            // handed this instance and the connection supplied by the retry module.
            return m_Retry
                .ExecuteWithRetry<ArrayList>(pplusConn =>
                { return DataAccessStatic.GetCustomInclusions(windowSetID, location, this, pplusConn); });
        }

        /// <summary>
        /// Add a Window set standard to the database.
        /// </summary>
        /// <param name="StandardID">The ID of the standard.</param>
        /// <param name="Name">The name of the Standard</param>
        /// <param name="Height">The overall structural height of the standard.</param>
        /// <param name="Width">The overall stuctural width of the standard</param>
        /// <param name="HashValue">The hash value of the standard.</param>
        /// <param name="WSID">Windowset ID of the standard</param>
        /// <param name="NumberWide">The number of windows contained in the standard.</param>
        /// <param name="GroupID">New WindowsetStandard GroupID</param>
        /// <returns></returns>
        public Guid AddWindowSetStandard2(Guid StandardID, string Name, float Height, float Width, int HashValue, int WSID,
             int NumberWide, Guid GroupID)
        {
            lock (m_sLocker)
            {
                bool bupdate = false;
                string CmdString = "Select * from windowsetstandards2 with (NOLOCK)  where standardid = @StandardID";
                DataRow myDataRow;
                using (SqlConnection conIn = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(CmdString, conIn);
                    mySqlCommand.CommandType = CommandType.Text;
                    mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    SqlDataAdapter mySqlDataAdapter = new SqlDataAdapter(mySqlCommand);

                    DataSet dsData = new DataSet();

                    SqlCommandBuilder mySqlCommandBuilder = new SqlCommandBuilder(mySqlDataAdapter);
                    mySqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    mySqlDataAdapter.Fill(dsData, "WindowsetStandards2");

                    if (dsData.Tables[0].Rows.Count > 0)
                    {
                        myDataRow = dsData.Tables[0].Rows[0];
                        bupdate = true;
                    }
                    else
                    {
                        myDataRow = dsData.Tables[0].NewRow();
                    }

                    myDataRow["Name"] = Name;
                    myDataRow["Width"] = Width;
                    myDataRow["Height"] = Height;
                    myDataRow["WSID"] = WSID;
                    // This table's column is HashCode, while the older table uses HashValue. Keep
                    // these names apart when changing either method.
                    myDataRow["HashCode"] = HashValue;
                    myDataRow["NumberWide"] = NumberWide;
                    myDataRow["GroupID"] = GroupID;

                    if (!bupdate)
                    {
                        myDataRow["StandardID"] = Guid.NewGuid();
                        dsData.Tables[0].Rows.Add(myDataRow);
                    }

                    mySqlDataAdapter.Update(dsData, "WindowSetStandards2");
                }
                return (Guid)myDataRow["StandardID"];
            }
        }

        /// <summary>
        /// Allows modification of an existing WindowSetStandard
        /// </summary>
        /// <param name="StandardID">The ID to use</param>
        /// <param name="Name">New name of the Standard</param>
        /// <param name="Height">The new height</param>
        /// <param name="Width">The new width</param>
        /// <param name="HashValue">The hash value for the standard</param>
        /// <param name="WSID">The windowsetID of the standard</param>
        /// <param name="NumberWide">The number of windows of the standard</param>
        /// <param name="GroupID">The new Windowset standard GroupID</param>
        /// <returns></returns>
        public Guid EditWindowSetStandard2(Guid StandardID, string Name, float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID)
        {
            lock (m_sLocker)
            {
                return AddWindowSetStandard2(StandardID, Name, Height, Width, HashValue, WSID, NumberWide, GroupID);
            }
        }

        /// <summary>
        /// Get the Windowset serialization
        /// </summary>
        /// <param name="StandardID">Using this ID/key</param>
        /// <returns>The windowset serialization</returns>
        public string GetWindowSetStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;

                string szReturn = "";

                using (SqlConnection conData = this.GetSQLConnection())
                {
                    // From schema Version44 onward the stored procedure is used. Older schemas
                    // fall back to inline SQL against the same table.
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetWindowSetStandard", conData);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;

                        SqlParameter param = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        param.Direction = ParameterDirection.Input;
                        param.Value = StandardID;

                        mySqlCommand.Parameters.Add(param);
                    }
                    else
                    {
                        mySqlCommand = new SqlCommand("select xml from windowsetstandards  with (NOLOCK) where standardid = @StandardID", conData);
                        mySqlCommand.CommandType = CommandType.Text;
                        mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    }

                    object counter = mySqlCommand.ExecuteScalar();

                    // A missing row and a NULL XML both give the empty string, so callers cannot
                    // tell the two cases apart.
                    if (counter != null && counter != DBNull.Value)
                    {
                        szReturn = Convert.ToString(counter);
                    }
                }

                return szReturn;
            }
        }

        /// <summary>
        /// Gets Windowset Standard from the DB. This is deprecated in 2.5 and will likely be removed in 3.0.
        /// </summary>
        /// <param name="StandardID">The GUID of the standard to get.</param>
        /// <returns></returns>
        /// <remarks>Will be removed for Paradigm 3.0</remarks>
        [Obsolete]
        public string GetWindowSetStandard2(Guid StandardID)
        {
            // This method always throws, whatever the schema version.
            throw new NotSupportedException();
        }

        public object GetWindowSetStandard2Class(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;

                Standard std = null;

                using (SqlConnection conData = this.GetSQLConnection())
                {
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetWindowSetStandard2Class", conData);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;

                        SqlParameter param = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        param.Value = StandardID;

                        mySqlCommand.Parameters.Add(param);
                    }
                    else
                    {
                        mySqlCommand = new SqlCommand("select standardid, width, height, name, hashcode, numberwide from windowsetstandards2 with (NOLOCK)  where standardid = @StandardID", conData);
                        mySqlCommand.CommandType = CommandType.Text;
                        mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    }

                    // CloseConnection closes the connection when the reader closes, and the outer
                    // using then disposes a connection that is already closed.
                    using (SqlDataReader conrData = mySqlCommand.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        // If several rows match, the last one wins. If none match, the result is
                        // null.
                        while (conrData.Read())
                        {
                            std = new Standard();
                            if (conrData["standardid"] != DBNull.Value) std.ID = (Guid)conrData["standardid"];
                            // Width and height are passed through double before becoming float, so
                            // the cast works whatever numeric SQL type the columns use. A NULL in
                            // either column throws here.
                            std.Width = Convert.ToSingle(Convert.ToDouble(conrData["width"]));
                            std.Height = Convert.ToSingle(Convert.ToDouble(conrData["height"]));
                            std.Name = Convert.ToString(conrData["name"]);
                            std.HashCode = Convert.ToInt32(conrData["hashcode"]);
                            // Only the windowsetstandards2 reader sets standardType. The
                            // older-table reader leaves it at its default.
                            std.standardType = StandardTypes.Standard;
                            std.NumberWide = Convert.ToInt32(conrData["numberwide"]);
                            std.Visible = true;
                        }
                    }
                }

                return std;
            }

        }
        /// <summary>
        /// Gets the Window Set Standard.
        /// </summary>
        /// <param name="StandardID"></param>
        /// <returns></returns>
        public object GetWindowSetStandardClass(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;
                SqlDataReader conrData = null;
                Standard std = null;

                using (SqlConnection myConnection = this.GetSQLConnection())
                {
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetWindowSetStandardClass", myConnection);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;

                        SqlParameter param = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        param.Value = StandardID;

                        mySqlCommand.Parameters.Add(param);
                    }
                    else
                    {
                        mySqlCommand = new SqlCommand("select standardid, width, height, name, hashvalue, numberwide from windowsetstandards with (NOLOCK)  where standardid = @StandardID", myConnection);
                        mySqlCommand.CommandType = CommandType.Text;
                        mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    }

                    using (conrData = mySqlCommand.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (conrData.Read())
                        {
                            std = new Standard();
                            if (conrData["standardid"] != DBNull.Value) std.ID = (Guid)conrData["standardid"];
                            std.Width = Convert.ToSingle(Convert.ToDouble(conrData["width"]));
                            std.Height = Convert.ToSingle(Convert.ToDouble(conrData["height"]));
                            std.Name = Convert.ToString(conrData["name"]);
                            std.HashCode = Convert.ToInt32(conrData["hashvalue"]);
                            std.NumberWide = Convert.ToInt32(conrData["numberwide"]);
                            std.Visible = true;
                        }
                    }
                }
                return std;
            }
        }

        /// <summary>
        /// Get the GroupID of a given standard ID.
        /// </summary>
        /// <returns>The Guid of the standard group ID.</returns>
        public Guid GetWindowStandardGroupID(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;

                Guid retID = System.Guid.Empty;

                using (SqlConnection conData = this.GetSQLConnection())
                {
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetWindowStandardGroupID", conData);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;

                        SqlParameter param = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        param.Value = StandardID;

                        mySqlCommand.Parameters.Add(param);
                    }
                    else
                    {
                        mySqlCommand = new SqlCommand("select GroupID from windowstandards with (NOLOCK)  where standardid = @StandardID", conData);
                        mySqlCommand.CommandType = CommandType.Text;
                        mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    }

                    object counter = mySqlCommand.ExecuteScalar();

                    // An unknown ID or a NULL GroupID gives Guid.Empty.
                    if (counter != null && counter != DBNull.Value)
                    {
                        retID = (Guid)counter;
                    }
                }

                return retID;
            }
        }

        /// <summary>
        /// Gets a serialized version of the windowstandard
        /// </summary>
        /// <param name="StandardID">ID that identifies the WindowStandard</param>
        /// <returns></returns>
        public string GetWindowStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;

                string szReturn = "";

                using (SqlConnection conData = this.GetSQLConnection())
                {
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetWindowStandard", conData);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;

                        SqlParameter param = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        param.Value = StandardID;

                        mySqlCommand.Parameters.Add(param);
                    }
                    else
                    {
                        mySqlCommand = new SqlCommand("select xml from windowstandards  with (NOLOCK) where standardid = @StandardID", conData);
                        mySqlCommand.CommandType = CommandType.Text;
                        mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    }

                    object counter = mySqlCommand.ExecuteScalar();

                    if (counter != null && counter != DBNull.Value)
                    {
                        szReturn = Convert.ToString(counter);
                    }
                }

                return szReturn;
            }
        }
        /// <summary>
        /// Gets the windowset ID for the windowset where the standard resides.
        /// </summary>
        /// <param name="StandardID">Id of the standard to retrieve</param>
        /// <returns></returns>
        public int GetWindowsetStandardWSID(Guid StandardID)
        {
            lock (m_sLocker)
            {
                string SqlCommandString;
                DataSet dsData;

                int nReturn = 0;

                // This query always runs as inline SQL, whatever the schema version, and returns 0
                // for an unknown ID.
                SqlCommandString = "select WSID from WindowSetStandards with (NOLOCK)  where StandardID = @StandardID";
                using (SqlConnection conData = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(SqlCommandString, conData);
                    mySqlCommand.CommandType = CommandType.Text;
                    mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    SqlDataAdapter mySqlDataAdapter = new SqlDataAdapter(mySqlCommand);

                    dsData = new DataSet();

                    mySqlDataAdapter.Fill(dsData, "WindowSetStandards");
                    if (dsData.Tables[0].Rows.Count > 0)
                    {
                        nReturn = Convert.ToInt32(dsData.Tables[0].Rows[0][0]);
                    }

                }
                return nReturn;
            }
        }
        /// <summary>
        /// Gets the Standard ID for a particular standard structure
        /// </summary>
        /// <param name="StandardID">The ID for the standard</param>
        /// <returns>The ID for the standards WindowSet</returns>
        public int GetStandardWSID(Guid StandardID)
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;

                int nReturn = 0;

                using (SqlConnection conData = this.GetSQLConnection())
                {
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetStandardWSID", conData);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;

                        SqlParameter param = new SqlParameter("@StandardID", SqlDbType.UniqueIdentifier);
                        param.Value = StandardID;

                        mySqlCommand.Parameters.Add(param);
                    }
                    else
                    {
                        // Despite the method name, this reads WSID from WindowStandards and not
                        // from the set-standards table.
                        mySqlCommand = new SqlCommand("select WSID from WindowStandards where StandardID = @StandardID", conData);
                        mySqlCommand.CommandType = CommandType.Text;
                        mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    }

                    object counter = mySqlCommand.ExecuteScalar();

                    // Only null is checked here, not DBNull, so a row with a NULL WSID makes
                    // Convert.ToInt32 throw. A missing row gives 0.
                    if (counter != null)
                    {
                        nReturn = Convert.ToInt32(counter);
                    }
                }

                return nReturn;

            }
        }
        /// <summary>
        /// Delete a windowsetstandard
        /// </summary>
        /// <param name="StandardID">The ID of the standard (key value)</param>
        public void DeleteWindowSetStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                // Deleting an ID that does not exist affects no rows and raises no error.
                string SqlCommandString = "delete from WindowSetStandards where StandardID = @StandardID";
                using (SqlConnection myConnection = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(SqlCommandString, myConnection);
                    mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    mySqlCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Delete the windowstandard
        /// </summary>
        /// <param name="StandardID">The ID of the standard (key value)</param>
        public void DeleteWindowStandard(Guid StandardID)
        {
            lock (m_sLocker)
            {
                string SqlCommandString = "delete from WindowStandards where StandardID = @StandardID";
                using (SqlConnection myConnection = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(SqlCommandString, myConnection);
                    mySqlCommand.Parameters.AddWithValue("@StandardID", StandardID);
                    mySqlCommand.ExecuteNonQuery();
                }

            }
        }
        /// <summary>
        /// Gets the baseleadtime for a non-customized standard.
        /// </summary>
        /// <returns>The baseleadtime for the standard</returns>
        public int GetBaseLeadTime()
        {
            lock (m_sLocker)
            {
                string SqlCommandString;
                DataSet dsData;
                int nReturn = 0;

                // Version16 renamed the stored procedure. Older schemas still use the sp_-prefixed
                // name.
                if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version16)
                {
                    SqlCommandString = "GetBaseLeadTime";
                }
                else
                {
                    SqlCommandString = "sp_GetBaseLeadTime";
                }

                using (SqlConnection myConnection = this.GetSQLConnection())
                {
                    SqlCommand mySqlCommand = new SqlCommand(SqlCommandString, myConnection);
                    mySqlCommand.CommandType = CommandType.StoredProcedure;
                    SqlDataAdapter mySqlDataAdapter = new SqlDataAdapter(mySqlCommand);

                    dsData = new DataSet();
                    mySqlDataAdapter.Fill(dsData, "leadtime");

                    if ((dsData.Tables[0]).Rows.Count > 0)
                    {
                        // The cast needs LeadTime to come back as an int column. A NULL or any
                        // other type throws here. An empty result returns 0.
                        nReturn = ((int)dsData.Tables[0].Rows[0]["LeadTime"]);
                    }
                }
                return nReturn;
            }

        }

        /// <summary>
        /// Gets the database counterpart to the internal DB version number
        /// </summary>
        /// <returns></returns>
        public int GetLatestPKVersionNumber()
        {
            lock (m_sLocker)
            {
                SqlCommand mySqlCommand;

                // If no version row exists, the default is 1. A NULL value is not checked for and
                // would throw during conversion.
                int counter = 1;
                using (SqlConnection myConnection = this.GetSQLConnection())
                {
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                    {
                        mySqlCommand = new SqlCommand("GetLatestPKVersionNumber", myConnection);
                        mySqlCommand.CommandType = CommandType.StoredProcedure;
                    }
                    else
                    {
                        mySqlCommand = new SqlCommand("select currentversion from version with (NOLOCK) ", myConnection);
                        mySqlCommand.CommandType = CommandType.Text;
                    }

                    object obj = mySqlCommand.ExecuteScalar();
                    if (obj != null)
                    {
                        counter = Convert.ToInt32(obj);
                    }
                }
                return counter;
            }
        }

        /// <summary>
        /// Gets the Limitation Values for the specified SeriesID and ProductType.
        /// </summary>
        /// <param name="SeriesID">The series ID to evaluate.</param>
        /// <param name="PType">The ProductType.</param>
        /// <param name="Shape">The window shape</param>
        /// <param name="BasePType">The Base Configuration's ProductType.</param>
        /// <param name="PConf">The product configuration.</param>
        /// <returns>A LimitationValueList of matching valad limits from the database.</returns>
        public LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            // Retrieve the UserType.
            bool user = (this.oUser != null && !this.IsPKVendorDatabase && oUser.Manufacturer);
            // Call the overloaded base method.
            return this.GetLimitationValues(SeriesID, PType, Shape, BasePType, PConf, user);
        }

        /// <summary>
        /// Gets the Limitation Values for the specified SeriesID and ProductType.
        /// </summary>
        /// <param name="SeriesID">The series ID to evaluate.</param>
        /// <param name="PType">The ProductType.</param>
        /// <param name="Shape">The window shape</param>
        /// <param name="BasePType">The Base Configuration's ProductType.</param>
        /// <param name="PConf">The product configuration.</param>
        /// <param name="InternalUser">Returns true if the user is an internal one.</param>
        /// <returns>A LimitationValueList of matching valad limits from the database.</returns>
        public LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf, bool InternalUser)
        {
            // Schema versions below 6 return a new empty list without querying, and that empty
            // list is not cached. Every call on such a database builds a fresh one.
            if ((int)this.m_eCurrentSchemaVersion < 6)
            {
                // earlier versions don't follow the same table format and
                // wouldn't have the data in any case, so return an empty list
                return new LimitationValueList();
            }

            lock (m_sLocker)
            {
                // The cache key joins all six inputs with "|", so any input that changes the query
                // must also be part of this string. For example, series 12, product type 3, shape
                // 5, base type 3, configuration 0 and an internal user give "12|3|5|3|0|True".
                // Leave out an input and calls that differ only in it would share one cached list.
                string stringToCheck =
                    SeriesID.ToString() + "|"
                    + ((int)PType).ToString() + "|"
                    + ((int)Shape).ToString() + "|"
                    + Convert.ToInt32(BasePType).ToString() + "|"
                    + Convert.ToInt32(PConf).ToString() + "|"
                    + InternalUser.ToString();

                // A null from the cache means a miss. Only then is the database queried, and the
                // result is stored under the same key. An empty result is cached too, so a
                // combination with no limits is not queried again.
                LimitationValueList coll = m_LimValCache.GetData(stringToCheck);
                SqlCommand mySqlCommand;

                if (coll == null)
                {
                    coll = new LimitationValueList();

                    using (SqlConnection myConnection = this.GetSQLConnection())
                    {
                        string strSeriesID = SeriesID.ToString();
                        string strPType = ((int)PType).ToString();
                        string strShape = ((int)Shape).ToString();
                        string strPConf = ((int)PConf).ToString();
                        string strBasePType = ((int)BasePType).ToString();
                        // Zero is the wildcard value. A stored row whose series, type, shape or
                        // configuration is 0 matches any requested value, so generic limits come
                        // back together with the specific ones.
                        string strNoSeriesID = 0.ToString();
                        string strNoPType = 0.ToString();
                        string strNoShape = 0.ToString();
                        string strNoPConf = 0.ToString();
                        if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version44)
                        {
                            mySqlCommand = new SqlCommand("GetLimitationValues", myConnection);
                            mySqlCommand.CommandType = CommandType.StoredProcedure;

                            mySqlCommand.Parameters.AddWithValue("@SeriesID", strSeriesID);
                            mySqlCommand.Parameters.AddWithValue("@ProductTypeID", strPType);
                            mySqlCommand.Parameters.AddWithValue("@ShapeID", strShape);
                            mySqlCommand.Parameters.AddWithValue("@PConfID", strPConf);
                            mySqlCommand.Parameters.AddWithValue("@BaseProductTypeID", strBasePType);
                            mySqlCommand.Parameters.AddWithValue("@NoSeriesID", strNoSeriesID);
                            mySqlCommand.Parameters.AddWithValue("@NoType", strNoPType);
                            mySqlCommand.Parameters.AddWithValue("@NoShape", strNoShape);
                            mySqlCommand.Parameters.AddWithValue("@NoPConfID", strNoPConf);
                            // The stored procedure takes @NoType and @NoPType as two parameters,
                            // and both carry the zero wildcard.
                            mySqlCommand.Parameters.AddWithValue("@NoPType", strNoPType);
                            mySqlCommand.Parameters.AddWithValue("@UserType", InternalUser ? "1" : "0");
                        }
                        else
                        {
                            // build the fully qualified where clause

                            string CmdString = "SELECT lv.*, lim.BackendName, lim.LimitationType FROM LimitationValues as lv with (NOLOCK) ";
                            CmdString += "INNER JOIN Limitations as lim with (NOLOCK) on lv.LimitationID = lim.ID ";
                            CmdString += "WHERE ";
                            CmdString += " (SeriesID = @SeriesID OR SeriesID = @NoSeriesID)";
                            CmdString += " AND (ProductTypeID = @ProductTypeID OR ProductTypeID = @NoType)";
                            CmdString += " AND (ShapeID = @ShapeID OR ShapeID = @NoShape)";
                            CmdString += " AND (ProductConfigurationID = @PConfID OR ProductConfigurationID = @NoPConfID)";
                            // The base product type uses the same @NoType wildcard as the product
                            // type, so a zero stored base type matches any requested base type.
                            CmdString += " AND (BaseProductTypeID = @BaseProductTypeID OR BaseProductTypeID = @NoType)";
                            // The user type is joined into the text as the literal 1 or 0 and not
                            // passed as a parameter. That is why the cache key has to include
                            // InternalUser.
                            CmdString += " AND lim.UserType = " + (InternalUser ? "1" : "0");
                            mySqlCommand = new SqlCommand(CmdString, myConnection);
                            mySqlCommand.CommandType = CommandType.Text;

                            mySqlCommand.Parameters.AddWithValue("@SeriesID", strSeriesID);
                            mySqlCommand.Parameters.AddWithValue("@ProductTypeID", strPType);
                            mySqlCommand.Parameters.AddWithValue("@ShapeID", strShape);
                            mySqlCommand.Parameters.AddWithValue("@PConfID", strPConf);
                            mySqlCommand.Parameters.AddWithValue("@BaseProductTypeID", strBasePType);
                            mySqlCommand.Parameters.AddWithValue("@NoSeriesID", strNoSeriesID);
                            mySqlCommand.Parameters.AddWithValue("@NoType", strNoPType);
                            mySqlCommand.Parameters.AddWithValue("@NoShape", strNoShape);
                            mySqlCommand.Parameters.AddWithValue("@NoPConfID", strNoPConf);
                        }

                        // This reader is opened without CommandBehavior.CloseConnection. The
                        // enclosing using on the connection is what ends the connection once the
                        // loop finishes.
                        SqlDataReader conrLimitationValues = mySqlCommand.ExecuteReader();

                        while (conrLimitationValues.Read())
                        {
                            // ID and LimitationID are cast directly to int and BackendName to
                            // string, so a NULL in any of them throws InvalidCastException while
                            // the list is being built. When that happens nothing is cached, and
                            // the next call queries again.
                            LimitationValue limv = new LimitationValue(
                                (int)conrLimitationValues["ID"],
                                (int)conrLimitationValues["LimitationID"],
                                (string)conrLimitationValues["BackendName"]);

                            limv.SeriesID = Convert.ToInt32(conrLimitationValues["SeriesID"]);
                            limv.Shape = (WindowTypes)Convert.ToInt32(conrLimitationValues["ShapeID"]);
                            limv.ProductType = (ProductTypes)Convert.ToInt32(conrLimitationValues["ProductTypeID"]);
                            limv.BaseProductType = (ProductTypes)Convert.ToInt32(conrLimitationValues["BaseProductTypeID"]);
                            limv.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(conrLimitationValues["ProductConfigurationID"]);
                            limv.Value = Convert.ToString(conrLimitationValues["LimitationValue"]);
                            limv.LimitationType = (LimitationTypes)Convert.ToInt32(conrLimitationValues["LimitationType"]);
                            coll.Add(limv);
                        }
                        conrLimitationValues.Close();

                    }

                    // The same list instance is cached and returned. A caller that changes the
                    // returned list therefore changes what later callers with the same key
                    // receive.
                    m_LimValCache.AddData(coll, stringToCheck);
                }
                return coll;
            }
        }
    }
}
