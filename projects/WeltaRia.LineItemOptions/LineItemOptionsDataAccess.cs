using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Transactions;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using WeltaRia.Log;
using System.Globalization;

namespace WeltaRia.LineItemOptions
{
  /// <summary>Manages reading and writing line item options to the LineItemOptions database that aren't handled by the LineItemOptions object.</summary>
  public class LineItemOptionsDataAccess : IDisposable
  {
    #region Member Variables
    private const string ERROR_LOG_FILE = "LineItemOptionsExtract_Errors.log";
    private const string LOG_FILE = "LineItemOptionsExtract.log";
    private const string NEW_LINE = "\r\n";
    private static LogUtility m_oErrorLog;
    private static string m_sAppPath;
    private SqlConnection m_oLineItemOptionsConnection;
    private string m_sCurrentBrandParadigmPlusPKVersionConnectionString;
    private int m_iCurrentPKVersion = -1;
    private int m_iCurrentBrandID = -1;
    #endregion
    #region Properties
    /// <summary>Gets the connection to the Braberen or FENMERO database</summary>
    public SqlConnection BraberenOrFENMEROConnection { get; private set; }
    /// <summary>Gets or sets BraberenOrFENMEROConnectionString</summary>
    private string BraberenOrFENMEROConnectionString { get; set; }
    /// <summary>Gets or sets ParadigmMasterConnectionString</summary>
    private string ParadigmMasterConnectionString { get; set; }
    /// <summary>Gets the ParadigmMaster database name being used.</summary>    
    public string ParadigmMasterDatabaseName { get; private set; }
    /// <summary>Gets or sets ParadigmPlusConnectionString</summary>
    private string ParadigmPlusConnectionString { get; set; }
    /// <summary>Gets the connection to the line item options database</summary>
    public SqlConnection ParadigmMasterConnection
    {
      get
      {
        // This getter requires a ParadigmMaster string. LineItemOptionsConnection falls back to
        // the Braberen or FENMERO connection when none is given.
        if (string.IsNullOrEmpty(ParadigmMasterConnectionString))
        {
          throw new Exception("No ParadigmMaster database specified, but the ParadigmMaster database is required.");
        }

        return LineItemOptionsConnection;
      }
    }

    /// <summary>Gets the connection to the line item options database</summary>
    public SqlConnection LineItemOptionsConnection
    {
      get
      {
        // The connection is created lazily. Without a ParadigmMaster string it is the same object
        // as BraberenOrFENMEROConnection, not a second connection.
        if (m_oLineItemOptionsConnection == null)
        {
          if (string.IsNullOrEmpty(ParadigmMasterConnectionString))
          {
            m_oLineItemOptionsConnection = BraberenOrFENMEROConnection;
          }
          else
          {
            m_oLineItemOptionsConnection = new SqlConnection(ParadigmMasterConnectionString);
            m_oLineItemOptionsConnection.Open();
          }
        }
        return m_oLineItemOptionsConnection;
      }
    }
    #endregion
    #region Constructor

    /// <summary>Initializes this class.</summary>    
    public LineItemOptionsDataAccess(string BraberenOrFENMEROConnectionString, string ParadigmMasterConnectionString, string ParadigmPlusConnectionString)
    {
      //track these strings we might need to retrieve with other databases
      this.BraberenOrFENMEROConnectionString = BraberenOrFENMEROConnectionString;
      // The Braberen or FENMERO connection is opened immediately and stays open until Dispose.
      this.BraberenOrFENMEROConnection = new SqlConnection(BraberenOrFENMEROConnectionString);
      this.BraberenOrFENMEROConnection.Open();

      this.ParadigmMasterConnectionString = ParadigmMasterConnectionString;
      // ParadigmMasterDatabaseName stays null when no ParadigmMaster string is supplied.
      if (!string.IsNullOrEmpty(ParadigmMasterConnectionString))
      {
        SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(ParadigmMasterConnectionString);
        ParadigmMasterDatabaseName = builder.InitialCatalog;
      }

      this.ParadigmPlusConnectionString = ParadigmPlusConnectionString;
      //initialize logging
      this.Initialize();
    }

    #endregion
    #region Methods
    /// <summary>
    /// Dispose the SQL connections held by this instance
    /// </summary>
    public void Dispose()
    {
      BraberenOrFENMEROConnection.Dispose();

      // The shared connection was already disposed above, so it is only disposed once. A separate
      // ParadigmMaster connection is disposed only if it was ever created.
      if (this.m_oLineItemOptionsConnection != null && this.m_oLineItemOptionsConnection != BraberenOrFENMEROConnection)
      {
        this.m_oLineItemOptionsConnection.Dispose();
      }
    }

    /// <summary>
    /// Get an SQL Connection for a particular version of brand paradigm+ database.
    /// Must call Close on the returned value when done with the connection.
    /// </summary>
    /// <param name="pkVersion">If 0, uses the unversioned database, otherwise, looks for a versioned database.</param>
    /// <param name="configuratorType">The configurator type of the pk to pull from.</param>
    /// <param name="brandID">The Brand to get the database for.  Use 0 to default to the databases with no brand provider.</param>
    /// <param name="AllBrands">A brand list object that represents ALL potential brands.  Pass null if you don't already have it.
    /// This method will call GetBrands to retrieve the potential brands list if null.  If a caller is processing
    /// many line item options at a time it should prefetch its own brand list before iterating the line items.
    /// The data access object itself doesn't store the list because the possibly non-trivial memory overhead of
    /// keeping that around between calls.</param>
    /// <returns>the connection or null if it doesn't exist.</returns>    
    public SqlConnection GetBrandParadigmPlusVersionConnection(int pkVersion, int configuratorType, int brandID, ref BrandList AllBrands)
    {
      SqlConnection conn = null;
      string sqlConnectionString = string.Empty;
      // When pkVersion is 0 or less, brandID is negative, or there is no ParadigmPlus string, no
      // connection string is built and null is returned.
      if (pkVersion > 0 && brandID >= 0 && !string.IsNullOrEmpty(ParadigmPlusConnectionString))
      {
        int brandPKVersion = pkVersion;
        //if we've cached the right brand, use it, otherwise...
        if (this.m_iCurrentPKVersion != pkVersion || this.m_iCurrentBrandID != brandID)
        {
          //find the brand
          if (brandID == 0)
          {
            sqlConnectionString = ParadigmPlusConnectionString;
          }
          else
          {
            //get the brand connection info
            if (AllBrands == null)
            {
              // AllBrands is passed by ref, so a list fetched here goes back to the caller and can
              // be reused on the next call.
              AllBrands = BrandsHelper.GetBrands(ParadigmPlusConnectionString, true, BrandStatus.OptedIn, null, false, null);
            }
            Brand brand = AllBrands.Find(brandID);
            // An unknown brandID leaves the string empty, and the method returns null without
            // throwing.
            if (brand != null)
            {
              brand.SetSqlConnectionFromParadigmConnection(ParadigmPlusConnectionString);
              sqlConnectionString = brand.SqlConnectionString;
            }
          }

          if (!string.IsNullOrEmpty(sqlConnectionString))
          {
            //now get the version
            brandPKVersion = BrandsHelper.GetBrandPKVersion(configuratorType, pkVersion, brandID, this.BraberenOrFENMEROConnection);
            //build the database connection string (if we have a version, use it, otherwise just leave the database specified
            //in the connection string alone)
            if (brandPKVersion > 0)
            {
              //got a version, get the string again, then replace the initial catalog
              string dataBaseName = SQLHelper.GetConnectionStringField(sqlConnectionString, "database");
              // If the "database" keyword yields "UNKNOWN", the name is read from "initial
              // catalog" instead.
              if (dataBaseName.Equals("UNKNOWN"))
              {
                dataBaseName = SQLHelper.GetConnectionStringField(sqlConnectionString, "initial catalog");
              }
              // Only the catalog field's value is rewritten: with catalog "Brand" and version 7, the
              // catalog becomes "Brand7", and a server or user of the same name stays as it is.
              sqlConnectionString = BrandsHelper.GetSqlConnectionFromParadigmConnection(sqlConnectionString, dataBaseName, dataBaseName + brandPKVersion.ToString()); //bind database with version
              this.m_iCurrentPKVersion = pkVersion;
              this.m_iCurrentBrandID = brandID;
              this.m_sCurrentBrandParadigmPlusPKVersionConnectionString = sqlConnectionString;
            }
            else
            {
              // A brand that resolves to a connection string but has no versioned database is an
              // error, not a null result.
              throw new Exception("Failed to find the versioned PK database for configurator type " + configuratorType.ToString() + ", brand " + brandID.ToString() + ", version " + pkVersion.ToString());
            }
          }
        }
        else
        {
          //use the cached string.
          sqlConnectionString = this.m_sCurrentBrandParadigmPlusPKVersionConnectionString;
        }
      }

      if (!string.IsNullOrEmpty(sqlConnectionString))
      {
        conn = new SqlConnection(sqlConnectionString);
        conn.Open();
      }

      return conn;
    }

    /// <summary>Deletes bom data for the lines indicated.</summary>
    /// <param name="Connection">SqlConnection</param>
    /// <param name="CommandTimeout">SqlCommand command timeout</param>
    /// <param name="lineItemIDs">lineItemIDs</param>
    public static void DeleteBOMDataForLines(SqlConnection Connection, int CommandTimeout, List<Guid> lineItemIDs)
    {
      string sqlString;
      //build comma delimited list of lineItemID strings, actually its quoted.
      string lineItemStrings = "";
      foreach (Guid lineItemID in lineItemIDs)
      {
        if (lineItemStrings.Length > 0)
        {
          lineItemStrings = lineItemStrings + ",'" + lineItemID.ToString() + "'";
        }
        else
        {
          lineItemStrings = "'" + lineItemID.ToString() + "'";
        }
      }
      // An empty ID list sends no statement at all.
      if (lineItemStrings.Length > 0)
      {
        // Rows are deleted from the leaves upward: part instructions, parts, routings, assembly
        // instructions, then assemblies. Each subselect still finds the BOMAssemblies rows it
        // depends on, and no child row outlives its parent.
        sqlString = "DELETE FROM BOMPartInstructions WHERE PartID in (SELECT PartID FROM BOMParts WHERE ParentAssmID in (SELECT AssemblyID FROM BOMAssemblies WHERE LineItemID in (" + lineItemStrings + ")))";
        SqlCommand sqlCommand = new SqlCommand(sqlString, Connection);
        sqlCommand.CommandType = CommandType.Text;
        sqlCommand.CommandTimeout = CommandTimeout;
        sqlCommand.ExecuteNonQuery();

        sqlString = "DELETE FROM BOMParts WHERE ParentAssmID in (SELECT AssemblyID FROM BOMAssemblies WHERE LineItemID in (" + lineItemStrings + "))";
        sqlCommand.CommandText = sqlString;
        sqlCommand.ExecuteNonQuery();

        sqlString = "DELETE FROM BOMRoutings WHERE ParentAssmID in (SELECT AssemblyID FROM BOMAssemblies WHERE LineItemID in (" + lineItemStrings + "))";
        sqlCommand.CommandText = sqlString;
        sqlCommand.ExecuteNonQuery();

        sqlString = "DELETE FROM BOMAssemblyInstructions WHERE AssemblyID in (SELECT AssemblyID FROM BOMAssemblies WHERE LineItemID in (" + lineItemStrings + "))";
        sqlCommand.CommandText = sqlString;
        sqlCommand.ExecuteNonQuery();

        sqlString = "DELETE FROM BOMAssemblies WHERE LineItemID in (" + lineItemStrings + ")";
        sqlCommand.CommandText = sqlString;
        sqlCommand.ExecuteNonQuery();
      }
    }

    /// <summary>
    /// Gets a set of empty BOM tables
    /// </summary>
    /// <param name="Connection">Connection</param>
    /// <param name="CommandTimeout">Command timeout</param>
    /// <returns>DataSet containing the emtpy bom tables from the database</returns>
    public static DataSet GetBOMTables(SqlConnection Connection, int CommandTimeout)
    {
      string sqlCommandBaseString;
      SqlCommand sqlCommand;
      SqlDataAdapter sqlDataAdapter;
      DataSet BomTables = null;
      // WHERE 1=0 returns no rows, only the column schema, so each table comes back empty but
      // typed.
      sqlCommandBaseString = "SELECT * FROM {0} WHERE 1=0";

      BomTables = new DataSet();

      sqlCommand = new SqlCommand(sqlCommandBaseString.Replace("{0}", "BOMAssemblies"), Connection);
      sqlCommand.CommandType = CommandType.Text;
      sqlCommand.CommandTimeout = CommandTimeout;
      sqlDataAdapter = new SqlDataAdapter(sqlCommand);
      SqlCommandBuilder builder = new SqlCommandBuilder(sqlDataAdapter);
      // AddWithKey also brings in the primary keys, which the relations below rely on. The same
      // adapter is reused for the remaining tables, so they get keys too.
      sqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
      DataTable dt1 = new DataTable("BOMAssemblies");
      sqlDataAdapter.Fill(dt1);
      BomTables.Tables.Add(dt1);

      AddTableToDataSet("BOMAssemblyInstructions", sqlCommandBaseString, sqlDataAdapter, sqlCommand, ref BomTables);
      AddTableToDataSet("BOMParts", sqlCommandBaseString, sqlDataAdapter, sqlCommand, ref BomTables);
      AddTableToDataSet("BOMPartInstructions", sqlCommandBaseString, sqlDataAdapter, sqlCommand, ref BomTables);
      AddTableToDataSet("BOMRoutings", sqlCommandBaseString, sqlDataAdapter, sqlCommand, ref BomTables);

      //REQUIRED (master/detail) for saving the BomTables off of their connection
      BomTables.Relations.Add(BomTables.Tables["BOMAssemblies"].Columns["AssemblyID"], BomTables.Tables["BOMAssemblies"].Columns["ParentAssemblyID"]);
      // Each relation adds a foreign key constraint whose default update rule cascades. Key
      // changes written back on insert flow from parent rows to child rows before the children are
      // saved.
      BomTables.Relations.Add(BomTables.Tables["BOMAssemblies"].Columns["AssemblyID"], BomTables.Tables["BOMAssemblyInstructions"].Columns["AssemblyID"]);
      BomTables.Relations.Add(BomTables.Tables["BOMAssemblies"].Columns["AssemblyID"], BomTables.Tables["BOMParts"].Columns["ParentAssmID"]);
      BomTables.Relations.Add(BomTables.Tables["BOMAssemblies"].Columns["AssemblyID"], BomTables.Tables["BOMRoutings"].Columns["ParentAssmID"]);
      BomTables.Relations.Add(BomTables.Tables["BOMParts"].Columns["PartID"], BomTables.Tables["BOMPartInstructions"].Columns["PartID"]);

      return BomTables;
    }

    private static void AddTableToDataSet(string tableName, string baseQuery, SqlDataAdapter sqlDataAdapter, SqlCommand command, ref DataSet bomTables)
    {
      DataTable table = new DataTable(tableName);
      command.CommandText = baseQuery.Replace("{0}", tableName);
      // The same command object is reused, so its text is overwritten for each table in turn.
      sqlDataAdapter.SelectCommand = command;
      sqlDataAdapter.Fill(table);
      bomTables.Tables.Add(table);
    }

    /// <summary>
    /// Saves BOM data to the source (database).  This method uses the bomTables object to gather the data it saves.
    /// This method fills in the keys that SQL generates for the added records
    /// With these keys available, then the detail tables are added.
    /// </summary>
    /// <param name="Connection">Connection</param>
    /// <param name="CommandTimeout">Command timeout</param>
    /// <param name="bomTables">DataSet containing the bom tables</param>
    public static void UpdateBOMTables(SqlConnection Connection, int CommandTimeout, DataSet bomTables)
    {
      string baseCommandText = "SELECT * FROM {0} WHERE 1=0";
      // Order is fixed: assemblies first, so their new keys cascade into assembly instructions and
      // routings. Parts go next, after their ParentAssmID has been rewritten. Part instructions
      // come last, after parts have received their keys.
      AddBomAssemblyRecordToDatabaseAndUpdateKeys(Connection, bomTables, CommandTimeout);
      AddRecordsToDatabaseTable(baseCommandText, "BOMAssemblyInstructions", Connection, bomTables, CommandTimeout);
      AddRecordsToDatabaseTable(baseCommandText, "BOMRoutings", Connection, bomTables, CommandTimeout);
      //the bom part record has to be done after the bom assemblies table (because of the dependent key requirement)
      AddBomPartRecordToDatabaseAndUpdateKeys(Connection, bomTables, CommandTimeout);
      AddRecordsToDatabaseTable(baseCommandText, "BOMPartInstructions", Connection, bomTables, CommandTimeout);
    }

    /// <summary>
    /// Deletes any record in the LineItemOptions table with the given lineItemIDs
    /// </summary>
    /// <param name="Connection">Connection</param>
    /// <param name="CommandTimeout">Command timeout</param>
    /// <param name="lineItemIDs">lineItemIDs</param>
    public static void DeleteLIOptions(SqlConnection Connection, int CommandTimeout, List<Guid> lineItemIDs)
    {
      string sqlString;
      string lineItemStrings = "";
      foreach (Guid lineItemID in lineItemIDs)
      {
        if (lineItemStrings.Length > 0)
        {
          lineItemStrings = lineItemStrings + ",'" + lineItemID.ToString() + "'";
        }
        else
        {
          lineItemStrings = "'" + lineItemID.ToString() + "'";
        }
      }
      // An empty ID list sends no statement.
      if (lineItemStrings.Length > 0)
      {
        sqlString = "DELETE FROM LineItemOptions WHERE LineItemID in (" + lineItemStrings + ")";
        SqlCommand sqlCommand = new SqlCommand(sqlString, Connection);
        sqlCommand.CommandType = CommandType.Text;
        sqlCommand.CommandTimeout = CommandTimeout;
        sqlCommand.ExecuteNonQuery();
      }
    }

    /// <summary>
    /// Gets the schema of the LineItemOptions table
    /// </summary>
    /// <param name="Connection">Connection</param>
    /// <param name="CommandTimeout">Command timeout</param>
    /// <param name="LineItemOptionsSchema">Schema placed here</param>
    /// <param name="LineItemOptionsDataAdapter">Data adapter with default commands generated</param>
    public static void GetLIOptionsSchemaInformation(SqlConnection Connection, int CommandTimeout, ref DataTable LineItemOptionsSchema, ref SqlDataAdapter LineItemOptionsDataAdapter)
    {
      string sqlString = @"SELECT * FROM LineItemOptions WHERE 1=0";
      var sqlCommand = new SqlCommand(sqlString, Connection);
      sqlCommand.CommandType = CommandType.Text;
      sqlCommand.CommandTimeout = CommandTimeout;
      LineItemOptionsDataAdapter = new SqlDataAdapter(sqlCommand);
      LineItemOptionsDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
      LineItemOptionsSchema = new DataTable();
      LineItemOptionsDataAdapter.Fill(LineItemOptionsSchema);
    }

    /// <summary>
    /// Updates the LineItemOptions table with the given data
    /// In order to increase performance, Insert, Update, and Delete statements are batched as the data table is iterated.
    /// Inserts are batched all into one statement - individual insert statements are not required.
    /// </summary>
    /// <param name="Connection">Connection</param>
    /// <param name="CommandTimeout">Command timeout</param>
    /// <param name="dtLIOptions">Data table with data to save</param>
    public static void UpdateLineItemOptions(SqlConnection Connection, int CommandTimeout, DataTable dtLIOptions)
    {
      bool isFirstInsert = true;
      StringBuilder dataInsert = new StringBuilder();
      StringBuilder dataUpdate = new StringBuilder();
      StringBuilder dataDelete = new StringBuilder();


      TransactionOptions transactionOptions = new TransactionOptions();
      transactionOptions.IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted;
      using (TransactionScope scope = new TransactionScope(TransactionScopeOption.Required, transactionOptions))
      {
        Transaction tr = Transaction.Current;
        // The connection is opened outside the scope, so it has to be enlisted explicitly. Every
        // batch sent below then commits together at Complete, or is rolled back when the scope is
        // disposed without Complete, for example after an exception.
        Connection.EnlistTransaction(tr);

        foreach (DataRow row in dtLIOptions.Rows)
        {
          //id field is treated differently
          string id = GetFieldValue(row.RowState == DataRowState.Deleted ? row[0, DataRowVersion.Original] : row.ItemArray[0]);
          switch (row.RowState)
          {
            case DataRowState.Added:
              //batch insert into database
              if (isFirstInsert)
              {
                // Inserts build one INSERT ... SELECT with each added row as a SELECT joined by
                // UNION ALL. Two rows (a,b) and (c,d) give INSERT INTO [LineItemOptions] ([ID],
                // [X]) SELECT 'a', 'b' UNION ALL SELECT 'c', 'd'.
                dataInsert.Append(@"INSERT INTO [LineItemOptions] ([ID]");
                for (int iCounter = 1; iCounter < row.ItemArray.Length; iCounter++)
                {
                  dataInsert.Append(", [" + dtLIOptions.Columns[iCounter].ColumnName + "]");
                }
                dataInsert.Append(")\nSELECT ");
                isFirstInsert = false;
              }
              else
              {
                dataInsert.Append(@" UNION ALL SELECT ");
              }
              dataInsert.Append(id);

              for (int iCounter = 1; iCounter < row.ItemArray.Length; iCounter++)
              {
                dataInsert.Append(", " + GetFieldValue(row.ItemArray[iCounter]));
              }

              break;
            case DataRowState.Deleted:
              dataDelete.AppendLine(@"DELETE FROM [LineItemOptions] WHERE [ID] = " + id + ";");
              break;
            case DataRowState.Modified:
              dataUpdate.Append(@"UPDATE [LineItemOptions] SET ");
              //i = 1 as first item is the ID, which cannot be adjusted
              for (int iCounter = 1; iCounter < row.ItemArray.Length; iCounter++)
              {
                if (iCounter > 1) { dataUpdate.Append(", "); }
                dataUpdate.Append("[" + dtLIOptions.Columns[iCounter].ColumnName + "] = " + GetFieldValue(row.ItemArray[iCounter]));
              }
              dataUpdate.AppendLine(" WHERE [ID] = " + id + ";");
              break;
          } //switch

          // The insert buffer is one statement that grows across rows. Once it passes 32768
          // characters it is sent, and the next added row must start a fresh INSERT header.
          // SendCommand empties the buffer, which is why isFirstInsert is reset here.
          if (dataInsert.Length > 32768)
          {
            SendCommand(dataInsert, Connection);
            isFirstInsert = true;//NEXT TIME THROUGH IS A FIRST INSERT!
          }
          // Updates and deletes are separate statements each ending in ";", so their buffers can
          // be sent at any row boundary.
          if (dataUpdate.Length >= 32768)
          {
            SendCommand(dataUpdate, Connection);
          }
          if (dataDelete.Length >= 32768)
          {
            SendCommand(dataDelete, Connection);
          }
        } //foreach

        //clear out whatever remains in the dataInsert/dataUpdate/dataDelete
        if (dataInsert.Length > 0)
        {
          SendCommand(dataInsert, Connection);
        }
        if (dataUpdate.Length > 0)
        {
          SendCommand(dataUpdate, Connection);
        }
        if (dataDelete.Length > 0)
        {
          SendCommand(dataDelete, Connection);
        }

        scope.Complete();
      } //using
    }

    /// <summary>
    /// Purges old data from the LineItemOptions and LineItemOptionsSessionLog tables
    /// </summary>
    /// <param name="openSQlConnection">Open connection to the database</param>
    /// <param name="purgeDate">Purges everything older than this date</param>
    /// <returns>Count of records removed</returns>
    public static int PurgeLineItemOptionsTables(SqlConnection openSQlConnection, DateTime purgeDate)
    {
      // Only an already open connection is accepted. The method never opens or closes it.
      if (openSQlConnection.State != ConnectionState.Open)
      {
        throw new ArgumentException("You must pass in an open SQL connection");
      }

      // Session log rows are removed first. The returned count covers only rows deleted from
      // LineItemOptions.
      using (SqlCommand comm = new SqlCommand("DELETE FROM [LineItemOptionsSessionLog] WHERE StartTime < @PurgeDate", openSQlConnection))
      {
        comm.CommandType = CommandType.Text;
        comm.Parameters.Add(new SqlParameter("@PurgeDate", purgeDate));
        comm.ExecuteNonQuery();
      }

      using (SqlCommand comm = new SqlCommand("DELETE FROM [LineItemOptions] WHERE CreationTimeStamp < @PurgeDate", openSQlConnection))
      {
        comm.CommandType = CommandType.Text;
        comm.Parameters.Add(new SqlParameter("@PurgeDate", purgeDate));
        return comm.ExecuteNonQuery();
      }
    }

    /// <summary>
    /// Gets the current value for QuoteLastModified from the Quotes table
    /// </summary>
    /// <param name="connection">SQL Connection to use</param>
    /// <param name="quoteID">QuoteID to lookup</param>
    /// <returns>Value set for QuoteLastModified or DateTime.MinValue if not found</returns>
    public static DateTime GetQuoteLastModified(SqlConnection connection, Guid quoteID)
    {
      string sqlString = @"SELECT QuoteLastModified From Quotes WHERE QuoteID = @QuoteID";
      DateTime result = DateTime.MinValue;

      using (SqlCommand sqlCommand = new SqlCommand(sqlString, connection))
      {
        sqlCommand.CommandType = CommandType.Text;
        sqlCommand.Parameters.AddWithValue("@QuoteID", quoteID);

        DateTime resultDatetime = DateTime.Today; //this default value is ignored

        object temp = sqlCommand.ExecuteScalar();
        // ExecuteScalar returns null when no quote matches. A NULL column gives an empty string
        // that fails TryParse, so both cases return DateTime.MinValue.
        if (temp != null && DateTime.TryParse(temp.ToString(), out resultDatetime))
        {
          result = resultDatetime;
        }
      }
      return result;
    }

    /// <summary>
    /// Gets the greatest value for QuoteLastModified from previous line item options extract sessions from the LineItemOptionsSessionLog table. 
    /// </summary>
    /// <param name="connection">SQL Connection to use</param>
    /// <returns>Greatest value found or the smalldatetime minimum if not found</returns>
    public static DateTime GetGreatestQuoteLastModifiedFromSessions(SqlConnection connection)
    {
      DateTime result = new DateTime();

      // The default is the smalldatetime minimum, so it can be stored back in a smalldatetime
      // column. MAX over an empty log returns NULL, which fails the parse and leaves this default.
      result = result.MinValueForSmallDateTime();

      try
      {
        string sqlString = @"SELECT MAX(GreatestQuoteLastModified) From LineItemOptionsSessionLog";

        using (SqlCommand sqlCommand = new SqlCommand(sqlString, connection))
        {
          sqlCommand.CommandType = CommandType.Text;

          DateTime resultDatetime = DateTime.Today;

          object temp = sqlCommand.ExecuteScalar();
          if (temp != null && DateTime.TryParse(temp.ToString(), out resultDatetime))
          {
            result = resultDatetime;
          }

        }
      }
      catch (Exception ex)
      {
        LogError("Error getting GreatestQuoteLastModified record", ex);
      }
      return result;
    }

    /// <summary> 
    /// Adds a record in the LineItemOptionsSessionLog
    /// </summary>
    /// <param name="connection">SQL Connection to use</param>
    /// <param name="startTime">Start time for the session</param>
    /// <param name="limsProcessed">Lim's processed</param>
    /// <param name="greatestQuoteLastModified">Greatest QuoteLastModified found in the processed LineItemMasters</param>
    public static void AddSessionLog(SqlConnection connection, DateTime startTime, int limsProcessed, DateTime greatestQuoteLastModified)
    {
      try
      {
        string sqlString = @"INSERT INTO  LineItemOptionsSessionLog (StartTime, EndTime, LineItemMastersProcessed, GreatestQuoteLastModified) " +
                         @"VALUES (@StartTime, @EndTime, @LineItemMastersProcessed, @GreatestQuoteLastModified)";

        using (SqlCommand sqlCommand = new SqlCommand(sqlString, connection))
        {
          sqlCommand.Parameters.Add(new SqlParameter("@StartTime", startTime));
          // EndTime is taken when the log row is written, not supplied by the caller.
          sqlCommand.Parameters.Add(new SqlParameter("@EndTime", DateTime.Now));
          sqlCommand.Parameters.Add(new SqlParameter("@LineItemMastersProcessed", limsProcessed));
          sqlCommand.Parameters.Add(new SqlParameter("@GreatestQuoteLastModified", greatestQuoteLastModified));
          sqlCommand.ExecuteNonQuery();
        }
      }
      catch (Exception ex)
      {
        LogError("Error adding session log record", ex);
      }
    }

    /// <summary>
    /// Used to construct SQL commands
    /// </summary>
    /// <param name="Field">Field to convert to a string</param>
    /// <returns>String representing field</returns>
    private static string GetFieldValue(object Field)
    {
      // Null and DBNull become the bare keyword NULL. Every other value is quoted, numbers
      // included, so SQL Server converts the text to the column type.
      if (Field == null || DBNull.Value.Equals(Field))
      {
        return "NULL";
      }
      else
      {
        if (Field.GetType() == typeof(System.DateTime))
        {
          // The invariant culture keeps the date text independent of the machine's regional
          // settings.
          return "'" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(((DateTime)Field).ToString(CultureInfo.InvariantCulture)) + "'";
        }
        else
        {
          return "'" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(Field.ToString()) + "'";
        }
      }
    }

    /// <summary>
    /// Clears out the command lines and sends the command to the database.
    /// </summary>
    /// <param name="CommandText">Commands to send to the database</param>
    /// <param name="Connection">Connection to the database</param>
    private static void SendCommand(StringBuilder CommandText, SqlConnection Connection)
    {
      SqlCommand sqlCommand = new SqlCommand(CommandText.ToString(), Connection);
      // This uses a fixed 300-second timeout, not the CommandTimeout passed to
      // UpdateLineItemOptions.
      sqlCommand.CommandTimeout = 300;
      sqlCommand.ExecuteNonQuery();
      // The builder is emptied so the caller can keep appending to the same instance.
      CommandText.Length = 0;
    }


    /// <summary>
    /// Gets a list of line item masters that have never had their line item options extracted, to be worked on.
    /// </summary>
    /// <param name="QuoteStatusList">If not null, restricts the list to LIMs whose quotes which are the status indicated by one of the values
    /// in this list.</param>
    /// <param name="lastModifiedProcessed">When skipping old lines, only quotes modified on or after this time are returned.</param>
    /// <param name="skipProcessingOldLines">If true, only returns LIMs that are current with their quote and modified since
    /// lastModifiedProcessed, ordered by QuoteLastModified.</param>
    /// <returns>List of LineItems</returns>
    public static List<LineItemMasterForExtract> GetLineItemMastersForLineItemOptionExtract(SqlConnection Connection, int CommandTimeout, int RowCount, List<int> QuoteStatusList,
      DateTime lastModifiedProcessed, bool skipProcessingOldLines)
    {
      List<LineItemMasterForExtract> resultSet = new List<LineItemMasterForExtract>();
      string sqlString = string.Empty;
      sqlString += "SELECT ";
      // RowCount of 0 or less means no TOP clause, so all matching rows are returned.
      if (RowCount > 0)
      {
        sqlString += "TOP " + RowCount.ToString() + " ";
      }
      sqlString += "LIM.LineItemMasterID, LIM.QuoteID, Q.Status, Q.QuoteLastModified ";
      sqlString += "FROM Quotes AS Q WITH (NOLOCK) INNER JOIN LineItemMaster AS LIM WITH (NOLOCK) ON Q.QuoteID = LIM.QuoteID ";
      //only query LIMs for quotes modified since the given start date
      if (skipProcessingOldLines)
      {
        // These filters sit in the INNER JOIN's ON clause, where they act like WHERE conditions.
        // Only LIMs whose QuoteLastModified matches their quote's current value, and that were
        // modified on or after the last processed time, are kept.
        sqlString += "AND Q.QuoteLastModified = LIM.QuoteLastModified ";
        sqlString += "AND Q.QuoteLastModified >= @LastModifiedProcessed ";
      }
      // NULL is treated the same as 0, meaning not yet extracted.
      sqlString += "WHERE (LIM.LineItemOptionsExtracted = 0 ";
      sqlString += "OR LIM.LineItemOptionsExtracted IS NULL) ";
      sqlString += "AND LIM.ConfiguratorID = '201891C3-47B7-4B32-926F-68FA57E4834F' ";

      //add additional restrictions if applicable
      if (QuoteStatusList != null && QuoteStatusList.Count > 0)
      {
        sqlString += "AND (Q.Status IN (";
        for (int i = 0; i < QuoteStatusList.Count; i++)
        {
          sqlString += QuoteStatusList[i].ToString();
          if (i < QuoteStatusList.Count - 1)
          {
            sqlString += ",";
          }
        } // for...
        sqlString += ")) ";
      } //if (QuoteStatusList != null && QuoteStatusList.Count > 0)

      if (skipProcessingOldLines)
      {
        // Ordering by QuoteLastModified lets the caller record the greatest value reached as it
        // works through the list.
        sqlString += "ORDER BY Q.QuoteLastModified";
      }

      SqlCommand sqlCommand = new SqlCommand(sqlString, Connection);
      sqlCommand.CommandTimeout = CommandTimeout;
      sqlCommand.CommandType = CommandType.Text;
      if (skipProcessingOldLines)
      {
        sqlCommand.Parameters.AddWithValue("@LastModifiedProcessed", lastModifiedProcessed);
      }

      using (SqlDataReader dataReader = sqlCommand.ExecuteReader())
      {
        while (dataReader.Read())
        {
          LineItemMasterForExtract lim = new LineItemMasterForExtract();
          lim.LineItemMasterID = (Guid)dataReader["LineItemMasterID"];
          lim.QuoteID = (Guid)dataReader["QuoteID"];
          lim.Status = Convert.ToInt32(dataReader["Status"]);
          // A NULL QuoteLastModified becomes the smalldatetime minimum, matching the default used
          // for session logs.
          if (dataReader["QuoteLastModified"] != System.DBNull.Value)
          {
            lim.QuoteLastModified = Convert.ToDateTime(dataReader["QuoteLastModified"]);
          }
          else
          {
            DateTime tmp = new DateTime();
            tmp = tmp.MinValueForSmallDateTime();
            lim.QuoteLastModified = tmp;
          }

          resultSet.Add(lim);
        }
      }
      return resultSet;
    }

    /// <summary>
    /// Gets a list of orphaned or canceled line item options based on a value flagged in the table, to be removed.
    /// </summary>
    /// <param name="quoteID">Quote to process.  Pass empty guid to process all line item options.</param>
    /// <param name="LineItemOptionsDatabase">Name of the line item options database - either line item options originally, or paradigmmaster in the 3045 and later architecture.  Pass null to omit database name in query.</param>
    /// <returns></returns>
    public static List<Guid> GetListOfOrphanedAndCanceledLineItemOptionsToBeRemoved(SqlConnection Connection, int CommandTimeout, Guid quoteID, string LineItemOptionsDatabase)
    {
      List<Guid> results = new List<Guid>();
      // Without a database name the table is resolved in the connection's current database.
      // Otherwise it is qualified as name.dbo.lineitemoptions.
      string dbName = string.IsNullOrEmpty(LineItemOptionsDatabase) ? "lineitemoptions" : LineItemOptionsDatabase + ".dbo.lineitemoptions";
      string sqlString;
      SqlCommand command = new SqlCommand();
      command.Connection = Connection;
      command.CommandTimeout = CommandTimeout;
      // For all quotes, the LEFT JOIN also returns options whose line item no longer exists. For
      // one quote the joins are INNER, so only canceled or deleted line items of that quote are
      // returned.
      if (quoteID == Guid.Empty)
      {
        sqlString =
          @"SELECT LIO.ID FROM " + dbName + " LIO WITH (NOLOCK) " +
          @"LEFT OUTER JOIN LineItems WITH (NOLOCK) ON LineItems.LineItemID = LIO.LineItemID " +
          @"WHERE LineItems.LineItemID IS NULL OR LineItems.CanceledTiny = 1 OR LineItems.Deleted = 1";
      }
      else
      {
        sqlString = 
          @"SELECT LIO.ID FROM " + dbName + " LIO WITH (NOLOCK) " +
          @"INNER JOIN LineItems WITH (NOLOCK) ON LineItems.LineItemID = LIO.LineItemID " +
          @"INNER JOIN LineItemMaster WITH (NOLOCK) ON LineItemMaster.LineItemMasterID = LineItems.LineItemMasterID " +
          @"INNER JOIN Quotes WITH (NOLOCK) ON Quotes.QuoteID = LineItemMaster.QuoteID " +
          @"WHERE (LineItems.CanceledTiny = 1 OR LineItems.Deleted = 1) AND Quotes.QuoteID = @QuoteID";
        command.Parameters.AddWithValue("@QuoteID", quoteID);
      }

      command.CommandText = sqlString;

      using (SqlDataReader dataReader = command.ExecuteReader())
      {
        while (dataReader.Read())
        {
          // The ID is read through its string form to build the Guid.
          results.Add(new Guid(dataReader["ID"].ToString()));
        }
      }
      return results;
    }

    /// <summary>
    /// Sets the LineItemOptionsExtracted field of the LineItemMaster table
    /// </summary>
    /// <param name="LineItemMasterID">LineItemMasterID to set the status for</param>
    /// <param name="Status">Status to set LIM status to.</param>
    public static void SetLIMLineItemOptionsExtracted(SqlConnection Connection, int CommandTimeout, Guid LineItemMasterID, LineItemOptionsExtractedStatus Status)
    {
      string sqlString = @"UPDATE LineItemMaster SET LineItemOptionsExtracted = @Status WHERE LineItemMasterID = @LineItemMasterID";
      SqlCommand sqlCommand = new SqlCommand(sqlString, Connection);
      sqlCommand.CommandTimeout = CommandTimeout;
      SqlParameter sqlParameter = new SqlParameter("@Status", SqlDbType.TinyInt);
      // The enum is sent as its integer value in a TinyInt parameter, so its values must fit 0 to
      // 255.
      sqlParameter.Value = (int)Status;
      sqlCommand.Parameters.Add(sqlParameter);
      SqlParameter sqlParameter2 = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
      sqlParameter2.Value = LineItemMasterID;
      sqlCommand.Parameters.Add(sqlParameter2);
      sqlCommand.ExecuteNonQuery();
    }

    /// <summary>
    /// Gets the unit configuration data for a given line item master
    /// </summary>
    /// <param name="Connection">Connection to use</param>
    /// <param name="CommandTimeout">Command timeout in seconds</param>
    /// <param name="LineItemMasterID">The LineItemID to get unit configuration information for</param>
    /// <param name="UnitConfiguration">Returns the byte array that was stored for this line item master's unit configuration</param>
    /// <param name="HashingUsed">Set to a boolean value depending on whether or not hashing was used or not</param>
    public static void GetLIMUnitConfiguration(SqlConnection Connection, int CommandTimeout, Guid LineItemMasterID, out byte[] UnitConfiguration, out bool HashingUsed)
    {
      string sqlString = @"dbo.GetUnitConfigurationForLIM";
      SqlCommand sqlCommand = new SqlCommand(sqlString, Connection);
      sqlCommand.CommandType = CommandType.StoredProcedure;
      sqlCommand.CommandTimeout = CommandTimeout;

      SqlParameter sqlParameter1 = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
      sqlParameter1.Value = LineItemMasterID;
      sqlCommand.Parameters.Add(sqlParameter1);

      // int.MaxValue as the size lets the output parameter carry varbinary(max).
      SqlParameter sqlParameter2 = new SqlParameter("@UnitConfigurationComp", SqlDbType.VarBinary, int.MaxValue);
      sqlParameter2.Direction = ParameterDirection.Output;
      sqlCommand.Parameters.Add(sqlParameter2);

      SqlParameter sqlParameter3 = new SqlParameter("@HashingUsed", SqlDbType.Bit);
      sqlParameter3.Direction = ParameterDirection.Output;
      sqlCommand.Parameters.Add(sqlParameter3);

      sqlCommand.ExecuteNonQuery();

      object temp = sqlParameter2.Value;
      // A NULL configuration comes back as null, not as an empty array.
      UnitConfiguration = (temp == null || temp == DBNull.Value) ? null : (byte[])temp;
      HashingUsed = Convert.ToBoolean(sqlParameter3.Value);
    }

    /// <summary>
    /// Gets the line item records associated with the given string of line item IDs
    /// </summary>
    /// <param name="Connection">Connection to use</param>
    /// <param name="ListOfLineItemIDs">Comma delimited string of line item IDs with which to get line item records for</param>
    /// <param name="TimeoutPeriod">Time to wait for completion</param>
    /// <returns>The filled line item records associated with the given string of line item IDs</returns>
    public static DataSet GetLineItemRecords(SqlConnection Connection, string ListOfLineItemIDs, int TimeoutPeriod)
    {
      using (SqlCommand cmd = new SqlCommand(@"dbo.GetLineItemRecords", Connection))
      {
        cmd.CommandType = CommandType.StoredProcedure;
        cmd.CommandTimeout = TimeoutPeriod;
        cmd.Parameters.AddWithValue("@ListOfLineItemIDs", ListOfLineItemIDs);
        cmd.ExecuteNonQuery();

        using (SqlDataAdapter adap = new SqlDataAdapter(cmd))
        {
          DataSet ds = new DataSet();
          adap.Fill(ds);

          return ds;
        }
      }
    }

    /// <summary>
    /// Saves the given images for it's associated line item in the database
    /// </summary>
    /// <param name="Connection">Connection to use</param>
    /// <param name="ConfigurationData">LineItemOptionsConfig configuration (for CommandTimeOut)</param>
    /// <param name="LineItemID">LineItemID (the PRIMARY KEY)</param>
    /// <param name="ImageData">Image data to save for this Line Item</param>
    public static void SaveLineItemUnitDrawingImageOverlay(SqlConnection Connection, LineItemOptionsConfig ConfigurationData, Guid LineItemID, byte[] ImageData)
    {
      // Missing or empty image data is logged and skipped, never thrown.
      if ((ImageData == null) || (ImageData != null && ImageData.Length == 0))
      {
        LogError("Could not save Line Item Unit Drawing Image Overlay for line item '" + LineItemID.ToString() + "'. Ensure that the line item has images associated with it.", null);
        return;
      }

      // 1 renders to a PNG file and 2 stores the raw bytes in the database. Any other value does
      // nothing.
      switch (ConfigurationData.ExportLineItemImagesMethod)
      {
        case 1: //file system
          {
            string savePath = System.IO.Path.Combine(ConfigurationData.ExportLineItemImagesFilePath, LineItemID.ToString());

            //initialize a new instance of the render drawing object and initialize the 
            RenderDrawing renderObject = new RenderDrawing();
            renderObject.RemoveLeadingSpace = true;
            renderObject.HideDimensions = ConfigurationData.ExportLineItemImagesHideDimensions;
            renderObject.HideTextPrimes = ConfigurationData.ExportLineItemImagesHideText;
            renderObject.Margin = ConfigurationData.ExportLineItemImagesMargin;
                     
            try             
            {
              // A conversion failure is only logged. Rendering and saving still run with whatever
              // primes the render object holds.
              renderObject.PrimeContainers = new PrimeConverter().ConvertStreamToPrimes(DrawingPrimesSerialization(ImageData));
            }
            catch (Exception ex)
            {
              LogError("Exception while initializing LineItemOptionsExtractManager", ex);
            }
            
            // The bitmap size comes straight from configuration, so width and height must be
            // positive.
            using (System.Drawing.Image image = new System.Drawing.Bitmap(ConfigurationData.ExportLineItemImagesResolutionWidth, ConfigurationData.ExportLineItemImagesResolutionHeight))
            using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(image))
            {
              renderObject.DrawOnMe(graphics, image.Width, image.Height, true, true);

              try
              {
                // An existing PNG for the line item is never overwritten.
                if (!System.IO.File.Exists(savePath + ".png")) //only save it if it's not there.
                {
                  image.Save(savePath + ".png", System.Drawing.Imaging.ImageFormat.Png);
                }
              }
              catch (Exception ex)
              {
                LogError("Exception while saving image", ex);
              }
            }
          }
          break;
        case 2: //database
          {
            string sqlString = @"dbo.SaveLineItemUnitDrawingImageOverlay";
            SqlCommand sqlCommand = new SqlCommand(sqlString, Connection);
            sqlCommand.CommandType = CommandType.StoredProcedure;
            sqlCommand.CommandTimeout = ConfigurationData.CommandTimeOut;

            sqlCommand.Parameters.AddWithValue("@LineItemID", LineItemID);
            sqlCommand.Parameters.AddWithValue("@LineItemImageOverlay", ImageData);

            sqlCommand.ExecuteNonQuery();
          }
          break;
      }
    }

    /// <summary>
    /// Returns null when the procedure yields no row or NULL. Otherwise the scalar must be a byte
    /// array.
    /// </summary>
    public static byte[] LoadHashData(string StoredProcedure, string HashCode, int CheckDigit, System.Data.SqlClient.SqlConnection ConnectionObject, int CommandTimeOut)
    {
      object returnData;

      using (SqlCommand command = new SqlCommand(StoredProcedure, ConnectionObject))
      {
        command.CommandTimeout = CommandTimeOut;
        command.CommandType = CommandType.StoredProcedure;

        command.Parameters.AddWithValue("@CheckDigit", CheckDigit);
        command.Parameters.AddWithValue("@HashCode", HashCode);

        returnData = command.ExecuteScalar();
      }

      if (returnData != null && returnData != DBNull.Value)
      {
        return (byte[])returnData;
      }
      
      return null;
    }
    #endregion
    #region Private Methods
    /// <summary>Initializes error logging.</summary>    
    private void Initialize()
    {
      try
      {
        m_sAppPath = typeof(LineItemOptionsDataAccess).Assembly.Location;
        // This keeps the directory of the assembly, without the trailing backslash. Log files are
        // written there.
        m_sAppPath = m_sAppPath.Substring(0, m_sAppPath.LastIndexOf("\\"));
        m_oErrorLog = new LogUtility(m_sAppPath, ERROR_LOG_FILE, false);
      }
      catch (Exception ex)
      {
        // If setup fails, m_oErrorLog is still null, so LogError falls back to the text file under
        // m_sAppPath.
        LogError("Exception while initializing LineItemOptionsDataAccess", ex);
      } 
    }

    private static Stream DrawingPrimesSerialization(byte[] DrawingPrimesObject)
    {
      Stream zippedDataStream = null;

      // Null or empty input returns a null stream. The data is unzipped before being read into a
      // stream.
      if (DrawingPrimesObject != null && DrawingPrimesObject.Length != 0)
      {
        zippedDataStream = BaseSerializationHelper.ReadFully(Zip.UnZipDataByte(DrawingPrimesObject));
      }

      return zippedDataStream;
    }

    private static void LogError(string ErrorMessage, Exception ex)
    {
      string sLogMessage = "Error: " + ErrorMessage;
      if (ex != null)
      {
        sLogMessage += NEW_LINE + "Exception detail: " + LogUtility.GetMessageFromException(ex);
      }

      // The log object is static and shared by all instances. The last constructed instance sets
      // it.
      if (m_oErrorLog != null)
      {
        m_oErrorLog.PostMessage(sLogMessage);
        return;
      }

      WriteToTextFile(ERROR_LOG_FILE, sLogMessage);
    }


    private static void WriteToTextFile(string FileName, string FileText)
    {
      // m_sAppPath comes from Initialize. It is static and shared by all instances.
      FileInfo TextFile = new FileInfo(m_sAppPath + @"\" + FileName);
      StreamWriter Output;
      if (!TextFile.Exists)
      {
        Output = TextFile.CreateText();
      }
      else
      {
        Output = TextFile.AppendText();
      }

      Output.WriteLine("[" + DateTime.Now.ToString() + "] " + FileText);
      Output.Flush();
      Output.Close();
    }

    /// <summary>
    /// Adds records to a database table. Gets a table schema and then adds the rows.
    /// </summary>
    /// <param name="baseCommandText">The base string for the select statement used to prefix the table name</param>
    /// <param name="tableName">The table name to use when getting the schema</param>
    /// <param name="bomTables">The tables that contain the row to update, with the appropriate schema set on it.</param>    
    private static void AddRecordsToDatabaseTable(string baseCommandText, string tableName, SqlConnection connection, DataSet bomTables, int CommandTimeout)
    {
      //run query to acquire table schema, so we can get the update commands
      SqlDataAdapter detailsTable = new SqlDataAdapter(new SqlCommand(baseCommandText.Replace("{0}", tableName), connection) { CommandType = CommandType.Text, CommandTimeout = CommandTimeout });
      // Attaching the builder lets Update generate insert, update and delete commands from the
      // schema query.
      SqlCommandBuilder detailsCommandBuilder = new SqlCommandBuilder(detailsTable);

      //save the data back to the database
      detailsTable.Update(bomTables.Tables[tableName]);
    }

    /// <summary>
    /// Adds the bom assembly record to the database and updates the primary key on it to match the database generated id.
    /// </summary>
    private static void AddBomAssemblyRecordToDatabaseAndUpdateKeys(SqlConnection connection, DataSet bomTables, int CommandTimeout)
    {
      // The schema query returns no rows. It only gives the builder column information for the
      // update and delete commands.
      string baseCommandText = "SELECT * FROM {0} WHERE 1=0";
      //run query to acquire table schema, so we can get the update commands      
      SqlDataAdapter bomAssembliesTable = new SqlDataAdapter(new SqlCommand(baseCommandText.Replace("{0}", "BOMAssemblies"), connection) { CommandType = CommandType.Text, CommandTimeout = CommandTimeout });
      SqlCommandBuilder bomAssembliesCommandBuilder = new SqlCommandBuilder(bomAssembliesTable);

      //Changing the SQL insert command to grab the generated key and return it (so we can update our BOMAssemblies tables surrogate key).
      //This has to be done first, because the assembly record will have child parts underneath it.
      string command = @"INSERT INTO [BOMAssemblies] ([AssemblyID], [Type], [ParentAssemblyID], [LineItemID], [Name], [AssmValue], [Description], [SpecialOrder], [Rush], [WindowSetNumber], [WindowNumber], [GlassNumber]) 
                  OUTPUT inserted.*
                  SELECT COALESCE(MAX(AssemblyID), 0) + 1, @Type, @ParentAssemblyID, @LineItemID, @Name, @AssmValue, @Description, @SpecialOrder, @Rush, @WindowSetNumber, @WindowNumber, @GlassNumber
                  FROM [BOMAssemblies]";
      // The builder's own INSERT is replaced by this one. The key is computed as MAX(AssemblyID)+1
      // from BOMAssemblies at the time each row is inserted, so an empty table starts at 1 and a
      // table whose highest key is 41 gets 42. OUTPUT inserted.* sends the stored row back so the
      // adapter can copy the database key onto the in-memory row.
      SqlCommand insertAssembly = new SqlCommand(command, connection);

      //specify parameter values
      insertAssembly.Parameters.Add("@Type", System.Data.SqlDbType.Int, 3, "Type");
      insertAssembly.Parameters.Add("@ParentAssemblyID", System.Data.SqlDbType.Int, 19, "ParentAssemblyID");
      insertAssembly.Parameters.Add("@LineItemID", System.Data.SqlDbType.UniqueIdentifier, 0, "LineItemID");
      insertAssembly.Parameters.Add("@Name", System.Data.SqlDbType.VarChar, 100, "Name");
      insertAssembly.Parameters.Add("@AssmValue", System.Data.SqlDbType.Float, 53, "AssmValue");
      insertAssembly.Parameters.Add("@Description", System.Data.SqlDbType.VarChar, 100, "Description");
      insertAssembly.Parameters.Add("@SpecialOrder", System.Data.SqlDbType.Bit, 1, "SpecialOrder");
      insertAssembly.Parameters.Add("@Rush", System.Data.SqlDbType.Bit, 1, "Rush");
      insertAssembly.Parameters.Add("@WindowSetNumber", System.Data.SqlDbType.Int, 3, "WindowSetNumber");
      insertAssembly.Parameters.Add("@WindowNumber", System.Data.SqlDbType.Int, 3, "WindowNumber");
      insertAssembly.Parameters.Add("@GlassNumber", System.Data.SqlDbType.Int, 3, "GlassNumber");

      //returned value handling
      insertAssembly.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord; //without this, it doesn't check the row source value of the InsertQuery command.
      // With FirstReturnedRecord, Update writes the new AssemblyID into the DataRow. The relations
      // built in GetBOMTables cascade that change to ParentAssemblyID,
      // BOMAssemblyInstructions.AssemblyID, BOMParts.ParentAssmID and BOMRoutings.ParentAssmID.
      // This is why the assembly rows must be saved before any detail table.
      bomAssembliesTable.InsertCommand = insertAssembly;

      //save the data back to the database
      bomAssembliesTable.Update(bomTables.Tables["BOMAssemblies"]);
      //at this point, the auto-incremented values will have been set to record above so we have the record for the next round.
    }

    /// <summary>
    /// Adds the bom part record to the database and updates the primary key on it to match the database generated id.  The part represents a component of 
    /// an assembly.
    /// </summary>
    private static void AddBomPartRecordToDatabaseAndUpdateKeys(SqlConnection connection, DataSet bomTables, int CommandTimeout)
    {
      string baseCommandText = "SELECT * FROM {0} WHERE 1=0";
      //run query to acquire table schema, so we can get the update commands      
      SqlDataAdapter bomPartsTable = new SqlDataAdapter(new SqlCommand(baseCommandText.Replace("{0}", "BomParts"), connection) { CommandType = CommandType.Text, CommandTimeout = CommandTimeout });
      SqlCommandBuilder bomPartsCommandBuilder = new SqlCommandBuilder(bomPartsTable);
      // The builder still has to be attached so the adapter has update and delete commands. The
      // insert it generates is superseded by the assignment below.
      bomPartsCommandBuilder.GetInsertCommand();      

      //Changing the SQL insert command to grab the generated key and return it (so we can update our BOMParts table surrogate key).
      string command = @"INSERT INTO [BomParts] ([PartID], [ParentAssmID], [Code], [PartValue], [SpecialOrder], [Description]) 
                  OUTPUT inserted.*
                  SELECT COALESCE(MAX(PartID), 0) + 1, @ParentAssmID, @Code, @PartValue, @SpecialOrder, @Description
                  FROM [BomParts]";
      // Parts use the same MAX+1 scheme on PartID, so a table whose highest PartID is 9 gets 10.
      // The returned row cascades the new PartID into BOMPartInstructions through the
      // BOMParts/BOMPartInstructions relation.
      SqlCommand insertBomPart = new SqlCommand(command, connection);

      //specify parameter values
      insertBomPart.Parameters.Add("@ParentAssmID", System.Data.SqlDbType.Int, 19, "ParentAssmID");
      insertBomPart.Parameters.Add("@Code", System.Data.SqlDbType.VarChar, 100, "Code");
      insertBomPart.Parameters.Add("@PartValue", System.Data.SqlDbType.Float, 53, "PartValue");
      insertBomPart.Parameters.Add("@SpecialOrder", System.Data.SqlDbType.Bit, 1, "SpecialOrder");
      insertBomPart.Parameters.Add("@Description", System.Data.SqlDbType.VarChar, 200, "Description");
      
      //returned value handling
      insertBomPart.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord; //without this, it doesn't check the row source value of the InsertQuery command.
      bomPartsTable.InsertCommand = insertBomPart;

      //save the data back to the database
      bomPartsTable.Update(bomTables.Tables["BomParts"]);
      //at this point, the auto-incremented values will have been set to record above so we have the record for the next round.
    }   
    #endregion
  }
}
