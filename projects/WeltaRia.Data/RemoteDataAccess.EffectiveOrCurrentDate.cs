/*
 * Reads data for the application from SQL Server: a fallback effective date, a probe for a pricing
 * column, sealed-glass part catalogues read from the SG_ tables, and scheduler and inventory
 * lookups run as stored procedures. Each database method opens its own connection inside a using
 * block, so the connection is disposed before the method returns. The catalogue and lookup methods
 * take m_sLocker first, so on one instance they run one at a time. The sealed-glass list methods
 * swallow every exception and return whatever list they built. The lookup methods let exceptions
 * propagate and report "not found" with null, -1, an empty string or false.
 */
using System;
using System.Collections;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Data.SqlTypes;

using WeltaRia;
using TormeVex.Scheduling;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        #region Policy

        /// <summary>
        /// Gets the current date as set in the
        /// effective date property of this class,
        /// defaults to today's date
        /// </summary>
        public DateTime EffectiveOrCurrentDate
        {
            // DateTime.MinValue marks "no effective date set", so a caller never gets MinValue
            // back. Any other stored value, even a past one, is returned unchanged.
            get
            {
                // Only an exact match with MinValue counts as unset. A date with a time part is
                // returned as it is, time included.
                if (dtEffectiveDate == DateTime.MinValue)
                {
                    // Today is the local date at midnight, so the fallback has no time-of-day part
                    // and changes when the local day rolls over.
                    return System.DateTime.Today;
                }
                else
                {
                    return dtEffectiveDate;
                }
            }
        }

        #endregion Policy

        #region Database Versioning

        /// <summary>
        /// Returns the
        /// schema version of the specified database
        /// </summary>
        /// <param name="Connection"></param>
        /// <returns></returns>
        public DBSchemaVersions GetDBSchema(SqlConnection Connection)
        {
            // The connection is supplied by the caller, not taken from GetSQLConnection, so this
            // method neither opens nor disposes it. The second argument is passed through
            // unchanged.
            return DataAccessStaticPublic.GetDBSchemaVersion(Connection, true);
        }

        /// <summary>
        /// Determines if the required columns exist in the dimpricing table
        /// known as TotalWidthAndHeight
        /// </summary>
        /// <returns></returns>
        private bool DimPricingTotalWidthAndHeightColumnExists()
        {
            // Starts true so that a schema already known to be Version2 or later reports the
            // column as present without touching the database.
            bool CommandExecutedCleanly = true;

            // The probe runs only for older or unknown versions, so a known Version2 schema never
            // costs a round trip here.
            if (m_eCurrentSchemaVersion < DBSchemaVersions.Version2)
            {
                // see if the field named "TotalWidthAndHeight" exists, if so then
                // we can assume the schema is at version 2 and can start using
                // the new fields
                try
                {
                    using (SqlConnection conn = GetSQLConnection())
                    {
                        // The "where 1=0" filter makes the server check that the column exists
                        // while returning no rows. A missing TotalWidthAndHeight column makes the
                        // statement fail rather than return empty.
                        using (SqlCommand comm = new SqlCommand("select TotalWidthAndHeight from dimpricing with (NOLOCK) " +
                            " where 1=0", conn))
                        {
                            // With no rows ExecuteScalar returns null and the result is ignored.
                            // Only whether the call throws matters.
                            comm.ExecuteScalar();
                        }
                    }
                }
                catch
                {
                    // Any exception counts as "column absent", including a failed connection or
                    // timeout, so a database outage also yields false.
                    CommandExecutedCleanly = false;
                }
            }

            return CommandExecutedCleanly;
        }

        #endregion Database Versioning

        /// <summary>
        /// Determines which PK data access methods apply to the base path
        /// </summary>
        /// <returns></returns>
        private PKDataMethods DeterminePKVersionAccess()
        {
            // Decided from sBasePath alone, so the answer changes only if that field changes.
            return DataAccessStatic.DeterminePKVersionAccess(sBasePath);
        }

        /// <summary>
        /// Load an existing part, color, etc from the database
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        [Obsolete]
        public ArrayList LoadFavorite(int ID)
        {
            // Returns a new, empty list with capacity 1 and never reads the database. ID is
            // ignored, so every caller gets an empty result.
            return new ArrayList(1);
        }

        /// <summary>
        /// Returns all Favorites from the suggestions table
        /// </summary>
        /// <returns></returns>
        [Obsolete]
        public ArrayList FindAllFavorite()
        {
            // Always returns a new, empty list without querying, so callers that loop over it do
            // nothing.
            return new ArrayList();
        }

        /// <summary>
        /// quick method for adding params
        /// </summary>
        /// <param name="Command"></param>
        /// <param name="PropertyName"></param>
        /// <param name="Type"></param>
        /// <param name="Value"></param>
        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            // The parameter is added by name and then looked up again by that name to set its
            // value, so the name must include the "@" prefix the SQL text uses. Adding the same
            // name twice would create two parameters with that name.
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        /// <summary>
        /// Changes user entered strings so that
        /// they can be added to the database
        /// safely
        /// </summary>
        /// <param name="instr"></param>
        /// <returns></returns>
        private string SafeString(string instr)
        {
            // Passes the input straight to the SQLHelper routine, so the exact rules for what is
            // changed are those of that helper.
            return TormeVex.SQLHelper.MakeSQLStatementSafeQuotesAllowed(instr);
        }

        #region Sealed Glass Methods

        /// <summary>
        /// Builds one Backer per row of SG_Backer, in the order the server returns them, since the
        /// query has no ORDER BY. Any failure while connecting or filling yields an empty list
        /// instead of an exception.
        /// </summary>
        public System.Collections.ArrayList GetSGBackerList()
        {
            System.Collections.ArrayList returnArray = new System.Collections.ArrayList();
            // Holding the instance lock means a long catalogue read blocks every other locked
            // lookup on the same object until it finishes.
            lock (m_sLocker)
            {
                try
                {
                    // No filter is applied, so every backer row is read. NOLOCK reads without
                    // taking shared locks and can return rows from uncommitted transactions.
                    string sSQL = "SELECT * FROM SG_Backer " +
                                " with (NOLOCK) ";
                    using (SqlConnection theConnection = GetSQLConnection())
                    {
                        SqlCommand theCommand = new SqlCommand(sSQL, theConnection);
                        theCommand.CommandType = CommandType.Text;

                        SqlDataAdapter theAdapter = new SqlDataAdapter(theCommand);
                        DataSet theData = new DataSet();
                        theAdapter.Fill(theData, "SG_Backer");
                        // Tables[0] is the "SG_Backer" table Fill just created. With zero rows the
                        // loop is skipped and the empty list is returned.
                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow theRow in theData.Tables[0].Rows)
                            {
                                Backer oBacker = new Backer();
                                // Each column is read in its own try, so a NULL (DBNull cannot be
                                // cast to string) or a missing column leaves only that property at
                                // its default while the rest of the row is still copied.
                                try
                                {
                                    // The Thickness property is filled from the table's Width
                                    // column, not from a column named Thickness.
                                    oBacker.Thickness = (String)theRow["Width"];
                                }
                                catch { }
                                try
                                {
                                    oBacker.PartName = (String)theRow["Name"];
                                }
                                catch { }
                                try
                                {
                                    oBacker.PartNumber = (String)theRow["PartNumber"];
                                }
                                catch { }
                                try
                                {
                                    oBacker.Description = (String)theRow["Description"];
                                }
                                catch { }
                                try
                                {
                                    oBacker.Type = (String)theRow["Type"];
                                }
                                catch { }
                                returnArray.Add(oBacker);
                            }
                        }
                    }
                }
                catch { }
            }// lock (m_sLocker)
            // Reached on success and after a swallowed exception alike, so an empty list can mean
            // "no rows" or "query failed".
            return returnArray;
        }

        /// <summary>
        /// Filters SG_Spacer by type and width, maps rows to Spacer objects, then drops those
        /// thicker than the limit when the limit is positive. Null string arguments make the Length
        /// checks throw inside the try, so they yield an empty list.
        /// </summary>
        public System.Collections.ArrayList GetSGSpacerList(string sSpacerType, string sSpacerWidth, float fSpacerMaxThickness)
        {
            System.Collections.ArrayList returnArray = new System.Collections.ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    // The clause is built in pieces so that each non-empty argument adds one
                    // condition and an empty argument adds none. For example, type "X" with empty
                    // width gives " WHERE (((SG_Spacer.Type)=@SpacerType)) ORDER BY SG_Spacer.Type
                    // ".
                    string sWhereClause = "";

                    // WHERE is written only when at least one filter is present. With both
                    // arguments empty, the query returns every spacer, ordered by type.
                    if (sSpacerType.Length > 0 || sSpacerWidth.Length > 0)
                        sWhereClause += " WHERE";

                    if (sSpacerType.Length > 0)
                        sWhereClause += " (((SG_Spacer.Type)=@SpacerType))";
                    // The AND joiner is added only when both conditions appear, keeping the SQL
                    // valid for each of the four empty or non-empty combinations.
                    if (sSpacerType.Length > 0 && sSpacerWidth.Length > 0)
                        sWhereClause += " AND";
                    if (sSpacerWidth.Length > 0)
                        sWhereClause += " (((SG_Spacer.Width)=@SpacerWidth))";

                    // ORDER BY is appended in every case, so the rows, and the list built from
                    // them, are sorted by Type.
                    sWhereClause += " ORDER BY SG_Spacer.Type ";
                    string sSQL =
                    "SELECT * FROM SG_Spacer  with (NOLOCK) " + sWhereClause;

                    using (SqlConnection theConnection = GetSQLConnection())
                    {
                        SqlCommand theCommand = new SqlCommand(sSQL, theConnection);
                        theCommand.CommandType = CommandType.Text;
                        // Parameters are added under exactly the same Length checks that put their
                        // names into the SQL. The two must stay in step, or the command would name
                        // a parameter it lacks or carry an unused one.
                        if (sSpacerType.Length > 0)
                            CreateParams(theCommand, "@SpacerType", SqlDbType.VarChar, sSpacerType);
                        if (sSpacerWidth.Length > 0)
                            CreateParams(theCommand, "@SpacerWidth", SqlDbType.VarChar, sSpacerWidth);

                        SqlDataAdapter theAdapter = new SqlDataAdapter(theCommand);
                        DataSet theData = new DataSet();
                        theAdapter.Fill(theData, "SG_Spacer");
                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow theRow in theData.Tables[0].Rows)
                            {
                                Spacer oSpacer = new Spacer();
                                try
                                {
                                    // Thickness stays a string here. It is converted to a number
                                    // only by the filter below.
                                    oSpacer.Thickness = (String)theRow["Thickness"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.WidthInch = (String)theRow["Width"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.Heartline = (String)theRow["Heartline"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.Type = (String)theRow["Type"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.ChannelType = (String)theRow["ChannelType"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.PartName = (String)theRow["Name"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.PartNumber = (String)theRow["PartNumber"];
                                }
                                catch { }
                                try
                                {
                                    oSpacer.Description = (String)theRow["Description"];
                                }
                                catch { }

                                returnArray.Add(oSpacer);
                            }

                            // A limit of zero or less turns the filter off, so 0.0F means "no
                            // maximum" rather than "remove everything".
                            if (fSpacerMaxThickness > 0.0F)
                            {
                                for (int i = 0; i < returnArray.Count; i++)
                                {
                                    // This is a maximum. With a limit of 0.5F, a spacer whose
                                    // thickness converts to 0.5 or 0.25 stays and one at 0.75 is
                                    // removed. The comparison is made after the conversion to
                                    // float.
                                    if ((float)SGFunctions.GetDecimal(((Spacer)returnArray[i]).Thickness) > fSpacerMaxThickness)
                                    {
                                        // The post-decrement makes the loop test the same index
                                        // again after RemoveAt shifts the later items down. For
                                        // example, with thicknesses 0.75, 0.75, 0.25 and a limit
                                        // of 0.5, index 0 is removed twice and 0.25 remains.
                                        returnArray.RemoveAt(i--);
                                    }
                                }
                            }
                        }
                    }
                }
                catch { }
            }// lock (m_sLocker)
            // Filtering happens after the rows are read, in memory, so every row matching the SQL
            // is fetched even when most are then removed.
            return returnArray;
        }

        /// <summary>
        /// Same pattern as the spacer list, for SG_Box, but without a thickness filter. Boxes are
        /// always ordered by Type.
        /// </summary>
        public System.Collections.ArrayList GetSGBoxList(string sBoxType, string sBoxWidth)
        {
            System.Collections.ArrayList returnArray = new System.Collections.ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string sWhereClause = "";

                    // The branches are tried in order, both filters first and then each one alone.
                    // For example, type "A" and width "1" give "WHERE (((SG_Box.Type)=@BoxType)
                    // AND ((SG_Box.Width)=@BoxWidth)) ". With both arguments empty, no WHERE is
                    // written.
                    if (sBoxType.Length > 0 && sBoxWidth.Length > 0)
                        sWhereClause = "WHERE (((SG_Box.Type)=@BoxType) AND ((SG_Box.Width)=@BoxWidth)) ";
                    else if (sBoxType.Length > 0)
                        sWhereClause = "WHERE (((SG_Box.Type)=@BoxType)) ";
                    else if (sBoxWidth.Length > 0)
                        sWhereClause = "WHERE (((SG_Box.Width)=@BoxWidth)) ";

                    // Each WHERE form ends with a space, so appending ORDER BY directly still
                    // gives valid SQL.
                    sWhereClause += "ORDER BY SG_Box.Type ";
                    string sSQL =
                    "SELECT * FROM SG_Box  with (NOLOCK) " + sWhereClause;

                    using (SqlConnection theConnection = GetSQLConnection())
                    {
                        SqlCommand theCommand = new SqlCommand(sSQL, theConnection);
                        theCommand.CommandType = CommandType.Text;
                        // These checks match the branches above: a non-empty argument is both
                        // named in the SQL and supplied as a parameter.
                        if (sBoxType.Length > 0)
                            CreateParams(theCommand, "@BoxType", SqlDbType.VarChar, sBoxType);
                        if (sBoxWidth.Length > 0)
                            CreateParams(theCommand, "@BoxWidth", SqlDbType.VarChar, sBoxWidth);

                        SqlDataAdapter theAdapter = new SqlDataAdapter(theCommand);
                        DataSet theData = new DataSet();
                        theAdapter.Fill(theData, "SG_Box");
                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow theRow in theData.Tables[0].Rows)
                            {
                                Box oBox = new Box();
                                try
                                {
                                    oBox.WidthInch = (string)theRow["Width"];
                                }
                                catch { }
                                try
                                {
                                    oBox.Type = (string)theRow["Type"];
                                }
                                catch { }
                                try
                                {
                                    oBox.Material = (string)theRow["Material"];
                                }
                                catch { }
                                try
                                {
                                    oBox.PartName = (string)theRow["Name"];
                                }
                                catch { }
                                try
                                {
                                    oBox.PartNumber = (string)theRow["PartNumber"];
                                }
                                catch { }
                                try
                                {
                                    // HeartlineInch comes from the HeartlineOffset column. A NULL
                                    // there leaves the property at its default, as with the other
                                    // columns.
                                    oBox.HeartlineInch = (string)theRow["HeartlineOffset"];
                                }
                                catch { }
                                try
                                {
                                    oBox.Description = (string)theRow["Description"];
                                }
                                catch { }

                                returnArray.Add(oBox);
                            }
                        }
                    }
                }
                catch { }
            }// lock (m_sLocker)
            return returnArray;
        }

        /// <summary>
        /// Returns every caming when sMaterial is empty. Otherwise it returns only the camings
        /// linked through SG_BoxToCaming to boxes of that material.
        /// </summary>
        public System.Collections.ArrayList GetSGCamingList(string sMaterial)
        {
            System.Collections.ArrayList returnArray = new System.Collections.ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string sSQL;
                    // An empty material selects the unfiltered branch. A null material throws
                    // here, and the outer catch turns that into an empty list.
                    if (sMaterial.Length > 0)
                    {
                        // DISTINCT is needed because the join goes through SG_Box: several boxes
                        // sharing one material would otherwise repeat the same caming row once per
                        // box.
                        sSQL = "SELECT DISTINCT SG_Caming.* ";
                        sSQL += "FROM (SG_Box with (NOLOCK)  INNER JOIN SG_BoxToCaming with (NOLOCK)  ON SG_Box.Material = SG_BoxToCaming.Box) INNER JOIN SG_Caming  with (NOLOCK)  ON SG_BoxToCaming.Caming = SG_Caming.Material ";
                        sSQL += "WHERE (((SG_BoxToCaming.Box)=@Material)) ";
                    }
                    else
                    {
                        // The unfiltered form reads SG_Caming directly with no join and no ORDER
                        // BY.
                        sSQL = "SELECT * FROM SG_Caming  with (NOLOCK) ";
                    }
                    using (SqlConnection theConnection = GetSQLConnection())
                    {
                        SqlCommand theCommand = new SqlCommand(sSQL, theConnection);
                        theCommand.CommandType = CommandType.Text;
                        // The parameter is added only for the joined query, the only one that
                        // names @Material.
                        if (sMaterial.Length > 0)
                            CreateParams(theCommand, "@Material", SqlDbType.VarChar, sMaterial);

                        SqlDataAdapter theAdapter = new SqlDataAdapter(theCommand);
                        DataSet theData = new DataSet();
                        theAdapter.Fill(theData, "SG_Caming");
                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow theRow in theData.Tables[0].Rows)
                            {
                                Caming oCaming = new Caming();
                                try
                                {
                                    oCaming.WidthInch = (string)theRow["Width"];
                                }
                                catch { }
                                try
                                {
                                    oCaming.PartName = (string)theRow["Name"];
                                }
                                catch { }
                                try
                                {
                                    oCaming.Material = (string)theRow["Material"];
                                }
                                catch { }
                                try
                                {
                                    oCaming.PartNumber = (string)theRow["PartNumber"];
                                }
                                catch { }
                                try
                                {
                                    oCaming.Description = (string)theRow["Description"];
                                }
                                catch { }
                                try
                                {
                                    oCaming.HeartlineInch = (string)theRow["HeartlineOffset"];
                                }
                                catch { }
                                returnArray.Add(oCaming);
                            }
                        }
                    }
                }
                catch { }
            }// lock (m_sLocker)
            return returnArray;
        }

        #endregion Sealed Glass Methods


        #region IAppDataAccess Members

        /// <summary>
        /// Returns a Machine built from the first row the stored procedure returns, or null when
        /// there is no row or no connection. Database errors, and NULLs in the mapped columns,
        /// propagate to the caller because nothing here catches them.
        /// </summary>
        public object GetMachineAndGroup(string MachineName, string MachineGroupName)
        {
            // The return happens inside the lock and the using block. Leaving them disposes the
            // connection and then releases the lock.
            lock (m_sLocker)
            {
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    // A null connection from GetSQLConnection skips the query and falls through to
                    // the final return null.
                    if (theConnection != null)
                    {
                        SqlCommand theCommand;
                        SqlDataAdapter theAdapter;
                        DataSet theData;
                        Machine fetchedMachine = null;

                        theCommand = new SqlCommand("GetMachineAndGroupByMachineNameAndMachineGroupName", theConnection);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        CreateParams(theCommand, "@MachineName", SqlDbType.VarChar, MachineName);
                        CreateParams(theCommand, "@MachineGroupName", SqlDbType.VarChar, MachineGroupName);

                        theAdapter = new SqlDataAdapter(theCommand);
                        theData = new DataSet();
                        theAdapter.Fill(theData, "IntegrationMachines");

                        // Only the first row is used. Extra rows from the procedure are ignored.
                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            fetchedMachine = new Machine();

                            DataRow returnedRow = theData.Tables[0].Rows[0];

                            // Convert.ToInt32 accepts any numeric column type, but a DBNull value
                            // throws InvalidCastException.
                            fetchedMachine.MachineID = Convert.ToInt32(returnedRow["MachineID"]);
                            fetchedMachine.MachineName = (string)returnedRow["Name"];
                            fetchedMachine.GroupID = Convert.ToInt32(returnedRow["GroupID"]);
                            fetchedMachine.GroupName = (string)returnedRow["GroupName"];
                        }

                        // fetchedMachine is still null when no row matched, so "not found" and "no
                        // connection" both reach the caller as null.
                        return fetchedMachine;
                    }
                }
            }// lock

            return null;
        }
        /// <summary>
        /// Works like GetMachineAndGroup, returning a MachineGroup from the first row or null. The
        /// ID comes from the MachineGroupID column.
        /// </summary>
        public object GetMachineGroup(string GroupName)
        {
            lock (m_sLocker)
            {
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (theConnection != null)
                    {
                        SqlCommand theCommand;
                        SqlDataAdapter theAdapter;
                        DataSet theData;
                        MachineGroup fetchedGroup = null;

                        theCommand = new SqlCommand("GetMachineGroupByMachineGroupName", theConnection);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        CreateParams(theCommand, "@MachineGroupName", SqlDbType.VarChar, GroupName);

                        theAdapter = new SqlDataAdapter(theCommand);
                        theData = new DataSet();
                        theAdapter.Fill(theData, "MachineGroups");

                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            fetchedGroup = new MachineGroup();

                            DataRow returnedRow = theData.Tables[0].Rows[0];

                            fetchedGroup.GroupID = Convert.ToInt32(returnedRow["MachineGroupID"]);
                            fetchedGroup.GroupName = (string)returnedRow["Name"];
                        }

                        return fetchedGroup;
                    }
                }
            }// lock

            return null;
        }
        /// <summary>
        /// Unlike the machine lookups, this returns a default WorkCenter, not null, when the
        /// procedure finds no row. Callers get null only when no connection is available.
        /// </summary>
        public object GetWorkstation(string name)
        {
            lock (m_sLocker)
            {
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (theConnection != null)
                    {
                        SqlCommand theCommand;
                        SqlDataAdapter theAdapter;
                        DataSet theData;
                        // Created before the query, so a missing row still returns an object with
                        // default ID, name and capacity.
                        AWorkCenter fetchedWorkstation = new WorkCenter();

                        theCommand = new SqlCommand("GetWorkstationByName", theConnection);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        CreateParams(theCommand, "@WorkstationName", SqlDbType.VarChar, name);

                        theAdapter = new SqlDataAdapter(theCommand);
                        theData = new DataSet();
                        theAdapter.Fill(theData, "Workstations");

                        if (theData.Tables[0].Rows.Count > 0)
                        {
                            DataRow returnedRow = theData.Tables[0].Rows[0];

                            fetchedWorkstation.ID = Convert.ToInt32(returnedRow["ID"]);
                            // The name is copied from the argument, not read from the row, so it
                            // keeps the caller's spelling and casing.
                            fetchedWorkstation.Name = name;
                            // Capacity is optional. A NULL leaves MaxCapacity at its default, and
                            // a value Convert.ToSingle cannot handle is swallowed the same way.
                            if (!returnedRow.IsNull("Capacity"))
                            {
                                try
                                {
                                    fetchedWorkstation.MaxCapacity = Convert.ToSingle(returnedRow["Capacity"]);
                                }
                                catch { }
                            }
                            // Description has no null check, so a NULL Description throws
                            // InvalidCastException out of this method.
                            fetchedWorkstation.Description = (string)returnedRow["Description"];
                            // DepartmentName may be NULL. In that case Dept keeps its default.
                            if (returnedRow["DepartmentName"] != DBNull.Value)
                            {
                                fetchedWorkstation.Dept = (string)returnedRow["DepartmentName"];
                            }
                        }

                        return fetchedWorkstation;
                    }
                }
            }// lock

            return null;
        }

        /// <summary>
        /// Returns the first column of the first row as a double, or -1 when there is no connection
        /// or no row. The procedure runs on the Inventory connection.
        /// </summary>
        public double GetItemMasterPartLeadTime(string Code)
        {
            lock (m_sLocker)
            {
                // -1 is the "not found" marker, so a real lead time of -1 could not be told apart
                // from a missing part.
                double result = -1;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartLeadTime", theConnection);
                        // Adding the parameter before setting CommandType is fine, because
                        // parameters do not depend on the command type.
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        // The reader is disposed before the connection, since the using blocks
                        // close in reverse order.
                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = Convert.ToDouble(theReader[0]);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Same contract as the lead-time lookup: the first column as a double, or -1 when nothing
        /// is returned.
        /// </summary>
        public double GetItemMasterPartQtyOnHand(string Code)
        {
            lock (m_sLocker)
            {
                double result = -1;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartQtyOnHand", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = Convert.ToDouble(theReader[0]);
                            }
                        }
                    }
                }
                return result;
            }
        }
        public double GetItemMasterPartQtyOnHand(string Code, string LocationCode)
        {
            lock (m_sLocker)
            {
                double result = -1;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartQtyOnHand", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        CreateParams(theCommand, "@LocationCode", SqlDbType.VarChar, LocationCode);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = Convert.ToDouble(theReader[0]);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the first column as a string, or "" when there is no row or no connection.
        /// StartingSize is sent as a SQL float.
        /// </summary>
        public string GetItemMasterPartNextSize(string GroupName, double StartingSize)
        {
            lock (m_sLocker)
            {
                string result = "";
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartNextSize", theConnection);
                        CreateParams(theCommand, "@GroupName", SqlDbType.VarChar, GroupName);
                        CreateParams(theCommand, "@StartingSize", SqlDbType.Float, StartingSize);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                // GetString requires a string column and throws on NULL. That
                                // exception is not caught here.
                                result = theReader.GetString(0);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the first column as a string, or "" when there is no row or no connection.
        /// </summary>
        public string GetItemMasterPartNextSize(string GroupName, double StartingSize, string LocationCode)
        {
            lock (m_sLocker)
            {
                string result = "";
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartNextSize", theConnection);
                        CreateParams(theCommand, "@GroupName", SqlDbType.VarChar, GroupName);
                        CreateParams(theCommand, "@StartingSize", SqlDbType.Float, StartingSize);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = theReader.GetString(0);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Same contract as the other numeric item-master lookups: the first column as a double, or
        /// -1 when nothing is found.
        /// </summary>
        public double GetItemMasterPartWeight(string Code)
        {
            lock (m_sLocker)
            {
                double result = -1;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartWeight", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = Convert.ToDouble(theReader[0]);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the part cost as a double, or -1 when not found. Here the command is in its own
        /// using block, so it is disposed before the connection.
        /// </summary>
        public double GetItemMasterPartCost(string Code)
        {
            lock (m_sLocker)
            {
                double result = -1;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Disposing the command does not close the connection. The outer using
                        // block does that afterwards.
                        using (SqlCommand theCommand = new SqlCommand("GetItemMasterPartCost", theConnection))
                        {
                            CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                            theCommand.CommandType = CommandType.StoredProcedure;
                            theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                            using (SqlDataReader theReader = theCommand.ExecuteReader())
                            {
                                if (theReader.Read())
                                {
                                    result = Convert.ToDouble(theReader[0]);
                                }
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the description text, or "" when no row or no connection is available.
        /// </summary>
        public string GetItemMasterPartDescription(string Code)
        {
            lock (m_sLocker)
            {
                string result = "";
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartDescription", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                // A NULL description throws from GetString rather than returning
                                // "".
                                result = theReader.GetString(0);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the volume as a double, or -1 when there is no connection or no row.
        /// </summary>
        public double GetItemMasterPartVolume(string Code)
        {
            lock (m_sLocker)
            {
                double result = -1;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterPartVolume", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = Convert.ToDouble(theReader[0]);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the field as a string, or "" when not found. A NULL value throws from GetString.
        /// </summary>
        public string GetItemMasterAdditionalField1(string Code)
        {
            lock (m_sLocker)
            {
                string result = "";
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterAdditionalField1", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = theReader.GetString(0);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Same contract as GetItemMasterAdditionalField1, but runs its own stored procedure.
        /// </summary>
        public string GetItemMasterAdditionalField2(string Code)
        {
            lock (m_sLocker)
            {
                string result = "";
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterAdditionalField2", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                result = theReader.GetString(0);
                            }
                        }
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Returns false both when the part is not special-order and when it cannot be found, so
        /// the caller cannot tell the two apart.
        /// </summary>
        public bool GetItemMasterSpecialOrder(string Code)
        {
            lock (m_sLocker)
            {
                bool result = false;
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Inventory))
                {
                    if (theConnection != null)
                    {
                        // Return real part information for integrated parts
                        SqlCommand theCommand = new SqlCommand("GetItemMasterSpecialOrder", theConnection);
                        CreateParams(theCommand, "@Code", SqlDbType.VarChar, Code);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            if (theReader.Read())
                            {
                                // GetBoolean requires a SQL bit column and throws on NULL or on
                                // any other type.
                                result = theReader.GetBoolean(0);
                            }
                        }
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// Returns a new, empty ResultList without querying. All three arguments are ignored.
        /// </summary>
        public ResultList GetResults(int WSID, float Width, float Height)
        {
            return new ResultList();
        }
        /// <summary>
        /// Builds the workstation list for a route in two passes. The first pass reads the routing
        /// rows into Workstation objects. The second pass runs one extra procedure per workstation
        /// to fill in its name, capacity and description. The list keeps the order the routing
        /// procedure returned.
        /// </summary>
        public ArrayList GetRouting(string RouteCode)
        {
            lock (m_sLocker)
            {
                ArrayList wsArray = new ArrayList();
                using (SqlConnection theConnection = GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (theConnection != null)
                    {
                        SqlCommand theCommand;

                        // Runs on the Scheduler connection, the same one the second pass reuses.
                        theCommand = new SqlCommand("GetRoutingByRouteCode", theConnection);
                        CreateParams(theCommand, "@RouteCode", SqlDbType.VarChar, RouteCode);
                        theCommand.CommandType = CommandType.StoredProcedure;
                        theCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                        // This reader must be closed before the per-workstation commands run,
                        // because a SqlConnection allows only one open reader unless MARS is
                        // enabled. That is why the rows are collected first and enriched
                        // afterwards.
                        using (SqlDataReader theReader = theCommand.ExecuteReader())
                        {
                            while (theReader.Read())
                            {
                                Workstation tmpWorkstation = new Workstation();

                                tmpWorkstation.CapacityUsed = Convert.ToSingle(theReader["CapacityUsed"]);
                                tmpWorkstation.ID = (int)theReader["WorkCenterID"];
                                // The hard cast requires Sequence to arrive as a SQL tinyint. Any
                                // other column type throws InvalidCastException. The byte is then
                                // stored as text, for example 3 becomes "3".
                                tmpWorkstation.Sequence = ((byte)theReader["Sequence"]).ToString();

                                wsArray.Add(tmpWorkstation);
                            }
                        }

                        // Changing the objects' properties inside the foreach is allowed, because
                        // the list itself is not changed.
                        foreach (Workstation tmpWorkstation in wsArray)
                        {
                            // One round trip per workstation, so a route with n steps costs n + 1
                            // procedure calls on one connection.
                            SqlCommand wsInfoCommand = new SqlCommand("GetWorkstationInfoByWorkstationID", theConnection);
                            CreateParams(wsInfoCommand, "@ID", SqlDbType.Int, tmpWorkstation.ID);
                            wsInfoCommand.CommandType = CommandType.StoredProcedure;
                            wsInfoCommand.CommandTimeout = m_oAppConfig.CommandTimeOut;

                            using (SqlDataReader reader = wsInfoCommand.ExecuteReader())
                            {
                                if (reader.Read())
                                {
                                    tmpWorkstation.Name = reader.GetString(0);
                                    // The columns are read by position, so the procedure must
                                    // return Name, a float capacity, and Description in that
                                    // order. GetDouble throws if the second column is not a SQL
                                    // float.
                                    tmpWorkstation.MaxCapacity = Convert.ToSingle(reader.GetDouble(1));
                                    tmpWorkstation.Description = reader.GetString(2);
                                }
                            }
                        }
                    }
                }

                // A workstation with no info row keeps only its ID, capacity used and sequence.
                // Any database error stops the method with an exception rather than returning a
                // partial list.
                return wsArray;
            }
        }

        #endregion
    }
}
