using System;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using TormeVex;

namespace MultiSite
{
  #region Callbacks for serialization progress
  /// <summary>
  /// Progress callback for serializatiion progress.
  /// </summary>
  /// <param name="Progress">Progress, from 0 to 1.</param>
  public delegate void SerializationProgress(float Progress);
  #endregion


  /// <summary>
  /// Serializes records for multi-site synchronization and saves or deletes received records.
  /// </summary>
  public class DataTransferHelper
  {
    #region Stack that keeps track of synced records.
    /// <summary>
    /// Stack class for keeping track of records serialized.
    /// </summary>
    private class RecordStackList
    {
      System.Collections.Generic.Stack<RecordStackItem> m_oStack;
      System.Collections.Generic.Dictionary<string, RecordStackItem> m_oHistory;

      public RecordStackList()
      {
        m_oStack = new System.Collections.Generic.Stack<RecordStackItem>();
        m_oHistory = new System.Collections.Generic.Dictionary<string, RecordStackItem>();
      }

      public void Push(RecordStackItem ri)
      {
        m_oStack.Push(ri);
        string DictionaryKey = GetDictionaryKey(ri);
        if(!m_oHistory.ContainsKey(DictionaryKey))
        {
          m_oHistory.Add(DictionaryKey, ri);
        }
      }

      public RecordStackItem Pop()
      {
        return m_oStack.Pop();
      }

      public int Count
      {
        get
        {
          return m_oStack.Count;
        }
      }

      public System.Collections.Generic.Dictionary<string, RecordStackItem> History()
      {
        return m_oHistory;
      }

      public RecordStackItem Peek()
      {
        if(m_oStack.Count > 0)
        {
          return m_oStack.Peek();
        }
        else
        {
          return null;
        }
      }

      public bool HasBeenSynced(RecordStackItem ri)
      {
        if(ri.PrimaryKeyValueList == null || ri.Table == null)
        {
          return false;
        }
        string DictionaryKey = GetDictionaryKey(ri);
        if(DictionaryKey == null)
        {
          return false;
        }
        return m_oHistory.ContainsKey(DictionaryKey);
      }

      /// <summary>
      /// Returns the key used for the Dictionary.
      /// This is the concatenation of the table name and the primary key.
      /// </summary>
      /// <param name="ri"></param>
      /// <returns></returns>
      private string GetDictionaryKey(RecordStackItem ri)
      {
        if(ri.PrimaryKeyValueList == null || ri.Table == null)
        {
          return null;
        }
        return ri.Table + "__" + ri.PrimaryKeyValueList;
      }
    }

    /// <summary>
    /// RecordStackItem for keeping track of serializations.
    /// </summary>
    private class RecordStackItem
    {
      private string m_sPrimaryKeyValueList;
      private string m_sTable;

      public override string ToString()
      {
        if(m_sPrimaryKeyValueList == null || m_sTable == null)
        {
          return null;
        }
        return m_sTable + ": " + m_sPrimaryKeyValueList;
      }

      public RecordStackItem(){}
      public RecordStackItem(string Table, string PrimaryKey)
      {
        m_sTable = Table;
        m_sPrimaryKeyValueList = PrimaryKey;
      }
      public string Table
      {
        get
        {
          return m_sTable;
        }
        set
        {
          m_sTable = value;
        }
      }
      public string PrimaryKeyValueList
      {
        get
        {
          return m_sPrimaryKeyValueList;
        }
        set
        {
          m_sPrimaryKeyValueList = value;
        }
      }
    }

    #endregion

    private string m_sConnectionString;
    private Configuration m_mconfig;
    private bool m_ThrowErrorForNonExistantRecords;

    /// <summary>
    /// Callback method for serialization progress.
    /// </summary>
    public event SerializationProgress OnSaveSerializationProgress;

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="ConnectionString">MainDb connection string</param>
    /// <param name="Config">Configuration obejct.</param>
    public DataTransferHelper(string ConnectionString, Configuration Config)
    {
      m_sConnectionString = ConnectionString;
      m_mconfig = Config;
    }
    #region Serialization methods
    /// <summary>
    /// Gets serialized data for the primary table and and child tables.
    /// </summary>
    /// <param name="TableName">Primary table name.</param>
    /// <param name="PrimaryKeyValue">Primary key value for serialization.</param>
    /// <param name="Lock"></param>
    /// <returns></returns>
    public string GetRecordSerialization(string TableName, string PrimaryKeyValue, LockOptions Lock)
    {
      RecordStackList RecordStack = new RecordStackList();
      return "<document>" + GetRecordSerializationMultiple(TableName, PrimaryKeyValue, RecordStack, Lock) + "</document>";
    }

    /// <summary>
    /// Gets serialized data for only the primary table.
    /// </summary>
    /// <param name="TableName">Table name.</param>
    /// <param name="PrimaryKeyValue">Primary key value.</param>
    /// <param name="Lock"></param>
    /// <returns></returns>
    public string GetRecordSerializationSingle(string TableName, string PrimaryKeyValue, LockOptions Lock)
    {
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(TableName);
      return "<document>" + GetRecordSerializationSingle(TableName, PrimaryKeyValue, st.PrimaryKey, Lock, "*", null) + "</document>";
    }

    /// <summary>
    /// Gets serialized data for only one field (but all keys) of the primary table.
    /// </summary>
    /// <param name="TableName"></param>
    /// <param name="PrimaryKeyValue"></param>
    /// <param name="FieldToReturn"></param>
    /// <param name="OverrideFieldValue"></param>
    /// <returns></returns>
    public string GetRecordSerializationSingleField(string TableName, string PrimaryKeyValue, string FieldToReturn, string OverrideFieldValue)
    {
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(TableName);
      return "<document>" + GetRecordSerializationSingle(TableName, PrimaryKeyValue, st.PrimaryKey, LockOptions.NoChange, FieldToReturn, OverrideFieldValue) + "</document>";
    }

    /// <summary>
    /// Gets serialized data recursively for the primary table and all related tables
    /// </summary>
    /// <param name="TableName">Name of the table being serialized</param>
    /// <param name="PrimaryKeyValue">Value of from the table's primary key indicating the 
    /// record to be serialized.</param>
    /// <param name="RecordStack">List of tables already serialized.</param>
    /// <param name="Lock"></param>
    /// <returns>The serialized data as an string.</returns>
    private string GetRecordSerializationMultiple(string TableName,
                                                  string PrimaryKeyValue,
                                                  RecordStackList RecordStack,
                                                  LockOptions Lock)
    {
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(TableName);

      if(st != null)
      {
        string m_sPrimaryKeyField = st.PrimaryKey;

        //check for junction table
        //get the PK from the config, using the peek function as the table name from the RecordStackItem
        //the peek method is used as the LINQ method ToArray does not peek
        if(st.IsJunction)
        {
          RecordStackItem ri = RecordStack.Peek();
          if(ri != null)
          {
            string parentTable = ri.Table;
            m_sPrimaryKeyField = m_mconfig.SyncTables.GetSyncTable(parentTable).PrimaryKey;
          }
        }

        if(m_sPrimaryKeyField != null && m_sPrimaryKeyField.Length > 0)
        {
          string sReturn = "";

          //Serialize FKs first
          SyncForeignKeys(st, PrimaryKeyValue, ref sReturn, RecordStack, Lock);

          //then serialize self
          sReturn += GetRecordSerializationSingle(TableName, PrimaryKeyValue, m_sPrimaryKeyField, Lock, "*", null);

          //serialize referencing records last
          if(!st.Static)
            SyncReferences(st, PrimaryKeyValue, ref sReturn, RecordStack, Lock);

          return sReturn;
        }
        //debug error, this should not happen
        string errorMsg = "Record serialization error: Primary key is not set for table " + TableName;
        m_mconfig.LogError(errorMsg);

        throw new Exception(errorMsg);
      }
      //debug error, this should not happen
      string msg = "Record serialization error: Table " + TableName + " not found. Check global configuration.";
      m_mconfig.LogError(msg);

      throw new Exception(msg);
    }

    /// <summary>
    /// Gets the serialized data for foreign keys.
    /// </summary>
    /// <param name="st"></param>
    /// <param name="PrimaryKeyValue"></param>
    /// <param name="sReturn"></param>
    /// <param name="RecordStack"></param>
    /// <returns></returns>
    private string SyncForeignKeys(SyncTable st, string PrimaryKeyValue, ref string sReturn, RecordStackList RecordStack, LockOptions Lock)
    {
      if(st.ForeignKeys.Count > 0)
      {
        string pkName = st.PrimaryKey;
        //if this is a junction table
        //get the parent table PK name
        if(st.IsJunction)
        {
          string parentTable = RecordStack.Peek().Table;
          pkName = m_mconfig.SyncTables.GetSyncTable(parentTable).PrimaryKey;
        }

        string sql = "select ";
        foreach(string value in st.ForeignKeysReversed.Keys)
        {
          sql += value + ",";
        }

        sql = sql.Substring(0, sql.Length - 1);
        sql += " \r\n FROM " + st.Name + " WHERE " + pkName + " = @PrimaryKeyValue";

        SqlConnection conn = null;
        DataTable dtSerialize = new DataTable();
        try
        {
          //Serialize foreign key constraints first
          conn = new SqlConnection(m_sConnectionString);
          conn.Open();
          SqlCommand xcmd = new SqlCommand(sql, conn);
          xcmd.CommandTimeout = 540;
          AddParameter(xcmd, "@PrimaryKeyValue", PrimaryKeyValue);
          SqlDataAdapter da = new SqlDataAdapter(xcmd);
          da.Fill(dtSerialize);
        }
        catch(Exception ex)
        {
          m_mconfig.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
        }
        finally
        {
          if(conn != null)
          {
            conn.Close();
          }
        }

        if(dtSerialize.Rows.Count > 0)
        {
          DataRow row = dtSerialize.Rows[0];
          foreach(string fk in st.ForeignKeysReversed.Keys)
          {
            //not a junction table or the field is not the pk name
            if(!(st.IsJunction && fk == pkName))
            {
              if(row[fk] != DBNull.Value)
              {
                string name = ((string)st.ForeignKeysReversed[fk]);
                string value = row[fk].ToString();

                if(!RecordStack.HasBeenSynced(new RecordStackItem(name, value)))
                {
                  RecordStack.Push(new RecordStackItem(st.Name, PrimaryKeyValue));
                  sReturn += GetRecordSerializationMultiple(name, value, RecordStack, Lock);
                  RecordStack.Pop();
                }
              }
            }
          }
        }
      }

      return "";
    }

    /// <summary>
    ///Gets the serialized data for references.
    /// </summary>
    /// <param name="st">Primary table.</param>
    /// <param name="PrimaryKeyValue">Primary key value for the table.</param>
    /// <param name="sReturn">Serialization string to be returned.</param>
    /// <param name="RecordStack">Stack of already synced values.</param>
    private void SyncReferences(SyncTable st, string PrimaryKeyValue, ref string sReturn, RecordStackList RecordStack, LockOptions Lock)
    {
      if(st != null)
      {
        foreach(string m_sRef in st.References)
        {
          SyncTable sRef = m_mconfig.SyncTables.GetSyncTable(m_sRef);
          string m_sPrimaryKeyField = sRef.PrimaryKey;

          if(sRef.IsJunction)
            m_sPrimaryKeyField = st.PrimaryKey;

          string sqlReferences =
            @"select " + m_sPrimaryKeyField + @" from " + m_sRef +
            @" where " + sRef.ForeignKeys[st.Name] + @" = @PrimaryKeyValue";

          SqlConnection conn = new SqlConnection(m_sConnectionString);
          DataTable dResponse = new DataTable();
          try
          {
            //Get IDs of all references
            conn.Open();
            SqlCommand xcmd = new SqlCommand(sqlReferences, conn);
            xcmd.CommandTimeout = 540;
            AddParameter(xcmd, "@PrimaryKeyValue", PrimaryKeyValue);
            SqlDataAdapter daResponse = new SqlDataAdapter(xcmd);
            daResponse.Fill(dResponse);
          }
          catch(Exception ex)
          {
            m_mconfig.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
          }
          finally
          {
            conn.Close();
          }

          //recursion
          foreach(DataRow row in dResponse.Rows)
          {
            string value = row[m_sPrimaryKeyField].ToString();
            string name = (string)sRef.Name;
            if(!RecordStack.HasBeenSynced(new RecordStackItem(name, value)))
            {
              RecordStack.Push(new RecordStackItem(st.Name, PrimaryKeyValue));
              sReturn += GetRecordSerializationMultiple(name, value, RecordStack, Lock);
              RecordStack.Pop();
            }
          }
        }
      }
    }

    /// <summary>
    /// Gets serialized data for one record (no recursion)
    /// </summary>
    /// <param name="TableName">Name of table to be serialized.</param>
    /// <param name="PrimaryKeyValue">Primary key value.</param>
    /// <param name="PrimaryKeyField">Primary key field.</param>
    /// <param name="Lock"></param>
    /// <param name="FieldsString">List of fields.</param>
    /// <param name="FieldValue">Single field value.</param>
    /// <returns>Serialized data as a string</returns>
    private string GetRecordSerializationSingle(string TableName,
      string PrimaryKeyValue, string PrimaryKeyField, LockOptions Lock, string FieldsString,
      string FieldValue)
    {
      string FieldOverride = null;

      //save off all globally mapped tables so we can resolve the foreign keys by assinging a single unique identifier
      //for all records globally mapped

      //the primary key is included in the fields string so the use may add/remove it freely
      //the fields string should always be set
      //if it is set to the primary key field, then this scenario needs to be handled,
      //otherwise if it is just a listing of the fields and it does not contain the primary key, then we need to tack this on
      //so that all SQL lookups succeed
      if(FieldsString == null || FieldsString.Length == 0 || FieldsString == "*")
        FieldsString = "*";
      else if(FieldsString != PrimaryKeyField)
      {
        FieldOverride = FieldsString;
        FieldsString = PrimaryKeyField + ", " + FieldsString;
      }

      //I don't know what this is, but there are assumptions made in the code that
      //are necessary to make this work...
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(TableName);
      if(st == null)
        throw new Exception("Cannot get record serialization: Table '" + TableName + "' does not exist in global configuration");

      string sqlSelect =
        @"select " + FieldsString + @" from " + TableName +
        @" where " + PrimaryKeyField + @" = @PrimaryKeyValue";

      // Get the locks
      bool bLockThisRecord = false;
      if(Lock == LockOptions.Lock)
      {
        //if the Table is globally mapped then get the locks from the map table
        if(st.IsGlobalMapped())
          sqlSelect += "\r\n select HaveLock from " + st.GlobalMapTable + " with(nolock) where LocalID = @PrimaryKeyValue";
        //if the table is not a junction table then get the locks from the sync table MultiSiteLocks
        else if(!st.IsJunction)
          sqlSelect += "\r\n select HaveLock from MultiSiteLocks with(nolock) where ID = @PrimaryKeyValue";
        else //junction table never gets locks to save space in the MultiSiteLocks table
          sqlSelect += "\r\n select 0";
      }
      else
      {  // Dummy query as to get the data back
        sqlSelect += "\r\n select 0";
      }

      System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(m_sConnectionString);

      conn.Open();
      System.Data.SqlClient.SqlCommand xcmd = new SqlCommand(sqlSelect, conn);
      xcmd.CommandTimeout = 540;
      AddParameter(xcmd, "@PrimaryKeyValue", PrimaryKeyValue);
      DataSet dsRecord = new System.Data.DataSet();
      DataTable dtRecord = new System.Data.DataTable();
      DataTable dtLocks = new System.Data.DataTable();

      System.Data.SqlClient.SqlDataAdapter daRecord = new System.Data.SqlClient.SqlDataAdapter(xcmd);
      daRecord.Fill(dsRecord);
      dtRecord = dsRecord.Tables[0];
      dtLocks = dsRecord.Tables[1];

      // If there are no Records, lock it just in case
      if(dtLocks.Rows.Count == 0)
      {
        bLockThisRecord = true;
      }
      else
      {
        bLockThisRecord = (dtLocks.Rows[0][0] == DBNull.Value) ? true : Convert.ToBoolean(dtLocks.Rows[0][0]);
      }

      //Serialization Strings
      System.Text.StringBuilder builder = null;
      //create serialized data
      if(dtRecord.Rows.Count == 1)
      {
        //Test if type is GlobalMapped
        bool bMap = st.GlobalMapTable != null;
        string GlobalID = "";

        if(bMap)
        {
          GlobalID = GetGlobalID(TableName, PrimaryKeyValue, bLockThisRecord);
        }
        else
        {
          //creates a record to put the record locks in
          CreateMultiSiteRecordForSend(TableName, PrimaryKeyValue, bLockThisRecord);
        }

        builder = new System.Text.StringBuilder();
        dtRecord.TableName = TableName;
        XmlWriterSettings settings = new XmlWriterSettings();
        settings.OmitXmlDeclaration = true;
        XmlWriter writer = XmlWriter.Create(builder, settings);
        writer.WriteRaw(Environment.NewLine);
        writer.WriteStartElement(TableName);
        if(bLockThisRecord)
          writer.WriteAttributeString("Lock", "1");

        foreach(DataRow row in dtRecord.Rows)
        {
          if(bMap)
          {
            writer.WriteRaw(Environment.NewLine);
            writer.WriteStartElement("GlobalID");
            writer.WriteStartAttribute("global");
            writer.WriteRaw("true");
            writer.WriteEndAttribute();

            writer.WriteRaw(GlobalID);
            writer.WriteEndElement();
          }
          foreach(DataColumn col in dtRecord.Columns)
          {
            writer.WriteRaw(Environment.NewLine);
            writer.WriteStartElement(col.ColumnName);
            SyncTable stRef = null;
            if(st.ForeignKeysReversed.ContainsKey(col.ColumnName))
            {
              string ReferenceTable = (string)st.ForeignKeysReversed[col.ColumnName];
              stRef = m_mconfig.SyncTables.GetSyncTable(ReferenceTable);
            }
            //if overriding the fields, value
            if(string.Compare(FieldOverride, col.ColumnName, true) == 0)
            {
              //value is raw xml, don't escape it
              writer.WriteRaw(FieldValue);
            }
            else if(row[col] == DBNull.Value)
            {
              writer.WriteRaw("NULL");
            }
            else if(stRef != null && stRef.IsGlobalMapped())
            {
              // Create a new GlobalID for each FK
              string GlobalIDforTable = GetGlobalID(stRef.Name, row[col].ToString(), false);
              writer.WriteStartAttribute("global");
              writer.WriteRaw("true");
              writer.WriteEndAttribute();
              writer.WriteRaw(GlobalIDforTable);
            }
            else if(col.DataType == typeof(DateTime))
            {
              writer.WriteRaw(((DateTime)row[col]).ToString("yyyy-MM-dd HH:mm"));
            }
            else if(col.DataType == typeof(byte[]))
            {
              //handle byte arrays
              writer.WriteStartAttribute("type");
              writer.WriteRaw("hex");
              writer.WriteEndAttribute();
              WeltaRia.WebCommon.Encryption.Data d = new WeltaRia.WebCommon.Encryption.Data((byte[])row[col]);
              writer.WriteRaw("0x" + d.ToHex());
            }
            else if(col.DataType == typeof(string))
            {
              writer.WriteCData(row[col].ToString());
            }
            else
            {
              writer.WriteRaw(row[col].ToString());
            }
            writer.WriteEndElement();
          }
        }
        writer.WriteRaw(Environment.NewLine);
        writer.WriteEndElement();
        writer.Flush();
        writer.Close();
      }
      else
      {
        //Debug
        if(m_ThrowErrorForNonExistantRecords)
          throw new Exception(TableName + " record does not exist\r\nSQL: " + sqlSelect);
        else
          m_mconfig.LogError(GenerateErrorMessage(new Exception(TableName + " record does not exist\r\nSQL: " + sqlSelect), TableName, PrimaryKeyValue));
      }
      conn.Close();

      return builder != null ? builder.ToString() : "";
    }

    /// <summary>
    /// Creates a multi-site record for tables that are not globally mapped.
    /// </summary>
    /// <param name="TableName">Name of table with primary key.</param>
    /// <param name="PrimaryKeyValue">PK value.</param>
    /// <param name="Lock">Lock it for transfer.</param>
    private void CreateMultiSiteRecordForReceive(string TableName, string PrimaryKeyValue, bool Lock)
    {
      CreateMultiSiteRecord(TableName, PrimaryKeyValue, Lock ? "1" : "");
    }
    /// <summary>
    /// Creates a multisite record for tables that are not globally mapped.
    /// </summary>
    /// <param name="TableName"></param>
    /// <param name="PrimaryKeyValue"></param>
    private void CreateMultiSiteRecordForSend(string TableName, string PrimaryKeyValue, bool Unlock)
    {
      CreateMultiSiteRecord(TableName, PrimaryKeyValue, Unlock ? "0" : "");
    }

    /// <summary>
    /// Create a PK value in MultiSiteLocks for tables that are not globally mapped.
    /// </summary>
    /// <param name="TableName">Table name.</param>
    /// <param name="PrimaryKeyValue">Primary key value.</param>
    /// <param name="LockVal">If not provided, then it is NOT locked, otherwise it is locked.</param>
    private void CreateMultiSiteRecord(string TableName, string PrimaryKeyValue, string LockVal)
    {
      string sqlMSRecord =
        @"declare @found bit 
select @found = 1 
from MultiSiteLocks 
where TableName = @TableName and ID = @ID 
if (@found IS NULL) 
begin 
  insert into MultiSiteLocks (ID, TableName) 
  values (@ID, @TableName) 
end 
";

      if(LockVal != null && LockVal.Length > 0)
        sqlMSRecord += "Update MultiSiteLocks set HaveLock = " + LockVal + " where TableName = @TableName and ID = @ID \r\n";

      SqlConnection conn = null;
      try
      {
        conn = new SqlConnection(m_sConnectionString);
        conn.Open();
        SqlCommand xcmd = new SqlCommand(sqlMSRecord, conn);
        xcmd.CommandTimeout = 540;
        AddParameter(xcmd, "@TableName", TableName);
        AddParameter(xcmd, "@ID", PrimaryKeyValue);
        string LocalID = xcmd.ExecuteNonQuery().ToString();
      }
      catch(Exception ex)
      {
        m_mconfig.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
      }
      finally
      {
        if(conn != null)
        {
          conn.Close();
        }
      }
    }

    /// <summary>
    /// Gets the unique identifier (GUID) for the row.
    /// </summary>
    /// <param name="TableName">Name of the table.</param>
    /// <param name="LocalID">Primary key value.</param>
    /// <param name="Unlock">#True unlocks the record.</param>
    /// <returns>GUID for the primary key.</returns>
    private string GetGlobalID(string TableName, string LocalID, bool Unlock)
    {
      string MultiSiteTable = "";
      string MultiSiteID = "";

      MultiSiteTable = GetMultiSiteTable(TableName);
      if(MultiSiteTable.Length > 0)
      {
        string sqlMSRecord =
          @"declare @MultiSiteID uniqueidentifier 
select @MultiSiteID = MultiSiteID 
from {0} 
where LocalID = @LocalID 
if (@MultiSiteID IS NULL) 
  begin 
  set @MultiSiteID = newid() 
  insert into {0} (LocalID, MultiSiteID) 
  values (@LocalID, @MultiSiteID) 
  end 
select @MultiSiteID 
";
        //Unlock this record, it has already be sent.
        if(Unlock)
          sqlMSRecord += "Update {0} set HaveLock = 0 where MultiSiteID = @MultiSiteID \r\n";

        sqlMSRecord = string.Format(sqlMSRecord, MultiSiteTable);

        SqlConnection conn = null;
        try
        {
          conn = new SqlConnection(m_sConnectionString);
          conn.Open();
          SqlCommand xcmd = new SqlCommand(sqlMSRecord, conn);
          xcmd.CommandTimeout = 540;
          AddParameter(xcmd, "@LocalID", LocalID);
          MultiSiteID = xcmd.ExecuteScalar().ToString();
        }
        catch(Exception ex)
        {
          m_mconfig.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
        }
        finally
        {
          if(conn != null)
          {
            conn.Close();
          }
        }
      }
      return MultiSiteID;
    }

    /// <summary>
    /// Gets the primary key value from the GlobalID
    /// </summary>
    /// <param name="TableName">Table name.</param>
    /// <param name="GlobalID">GUID, unique identifier.</param>
    /// <param name="Lock">#True to lock the record at the same time as getting the primary key.</param>
    /// <returns>Primary key value.</returns>
    private string GetLocalID(string TableName, string GlobalID, bool Lock, SqlTransaction stx)
    {
      string MultiSiteTable = "";
      string LocalID = "";

      MultiSiteTable = GetMultiSiteTable(TableName);
      if(MultiSiteTable != null && MultiSiteTable.Length > 0)
      {
        string txt =
          @"select LocalID 
from {0} with(nolock) 
where MultiSiteID = @GlobalID 
";
        if(Lock)
          txt += @"update {0} set HaveLock = 1 where MultiSiteID = @GlobalID";

        txt = string.Format(txt, MultiSiteTable);

        SqlConnection conn = null;
        SqlCommand xcmd = null;
        SqlDataReader drMultiSite = null;

        try
        {
          if(stx == null)
          {
            conn = new SqlConnection(m_sConnectionString);
            conn.Open();
            xcmd = new SqlCommand(txt, conn);
          }
          else
          {
            conn = stx.Connection;
            xcmd = new SqlCommand(txt, stx.Connection, stx);
          }
          xcmd.CommandTimeout = 540;
          AddParameter(xcmd, "@GlobalID", GlobalID);

          drMultiSite = xcmd.ExecuteReader();
          if(drMultiSite.Read())
          {
            if(drMultiSite[0] != DBNull.Value)
            {
              LocalID = drMultiSite[0].ToString();
            }
          }
          return LocalID;
        }
        catch(Exception ex)
        {
          m_mconfig.LogError(ex.Message + Environment.NewLine + ex.Source);
          return LocalID;
        }
        finally
        {
          if(drMultiSite != null)
          {
            drMultiSite.Close();
          }
          if(conn != null && stx == null)
          {
            conn.Close();
          }
        }
      }
      return GlobalID;
    }

    /// <summary>
    /// Sets the Global ID to point to the proper local ID.
    /// </summary>
    /// <param name="TableName">Table name.</param>
    /// <param name="GlobalID">GUID unique identifier.</param>
    /// <param name="LocalID">Primary key value.</param>
    /// <param name="stx">Sql transaction.</param>
    private void SetGlobalID(string TableName, string GlobalID, string LocalID, SqlTransaction stx)
    {
      string MultiSiteTable = "";

      MultiSiteTable = GetMultiSiteTable(TableName);
      if(MultiSiteTable.Length > 0)
      {
        string txt =
          @"declare @LocalID uniqueidentifier 
select LocalID 
from {0} 
where MultiSiteID = @GlobalID 
if (@LocalID IS NULL) 
  begin 
  insert into {0} (MultiSiteID, LocalID) 
  values (@GlobalID, @MappedLocalID) 
  end 
";
        txt = string.Format(txt, MultiSiteTable);

        SqlConnection conn = null;
        try
        {
          SqlCommand xcmd = null;
          if(stx == null)
          {
            conn = new SqlConnection(m_sConnectionString);
            xcmd = new SqlCommand(txt, conn);
          }
          else
          {
            conn = stx.Connection;
            xcmd = new SqlCommand(txt, conn, stx);
          }
          xcmd.CommandTimeout = 540;
          AddParameter(xcmd, "@GlobalID", GlobalID);
          AddParameter(xcmd, "@MappedLocalID", LocalID);

          if(xcmd.ExecuteNonQuery() != 1)
          {
            throw new Exception("SetGlobalID failed");
          }
        }
        catch(Exception ex)
        {
          m_mconfig.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
        }
        finally
        {
          if(conn != null && stx == null)
          {
            conn.Close();
          }
        }
      }
    }
    #endregion
    #region Save serialization
    /// <summary>
    /// Saves multi-table serialized data into the database.  This will lock for receiving and read the GlobalID nodes.
    /// </summary>
    /// <param name="serializedData">Serialized data.</param>
    /// <param name="TransferStatement">#Out All sql transfer statements appended into a single spring.</param>
    /// <param name="ErrorMessage">#out Error messages, if return false.</param>
    /// <param name="Lock">Lock the data for receiving (or for unlocking)</param>
    /// <returns>False if there is an error when saving serialized data.</returns>
    public bool SaveSerialization(string serializedData, LockOptions Lock, ref string TransferStatement, ref string ErrorMessage)
    {
      //Connect to MainDB.
      SqlConnection conn = new SqlConnection(m_sConnectionString);
      conn.Open();

      //Load serialized data into an XmlDocument.
      XmlDocument doc = new XmlDocument();
      doc.LoadXml(serializedData);

      XmlNode nResponse = doc.FirstChild;
      SqlTransaction stx = conn.BeginTransaction("MultiSite Sync");
      bool success = true;
      TransferStatement = "";

      //loop through all the XmlNodes
      int i = 0;
      int count = nResponse.ChildNodes.Count;

      if(OnSaveSerializationProgress != null)
      {
        OnSaveSerializationProgress(0.0f);
      }

      foreach(XmlNode xnRecord in nResponse.ChildNodes)
      {
        //Saves data to the database.
        success = SaveData(xnRecord.Name, xnRecord, Lock, stx, ref TransferStatement, ref ErrorMessage);

        ++i;
        if(OnSaveSerializationProgress != null)
        {
          OnSaveSerializationProgress((float)i / (float)count);
        }

        if(!success)
        {
          break;
        }
      }
      if(OnSaveSerializationProgress != null)
      {
        OnSaveSerializationProgress(1.0f);
      }

      //if there is an error, reverse the changes and return false
      if(!success)
      {
        stx.Rollback();
      }
      else
      {
        //Save all the changes in the serialized data if no errors occur.
        stx.Commit();
      }

      //Close the database connection.
      conn.Close();

      return success;
    }

    #region Delete Routine
    /// <summary>
    /// Loops through all the XmlNodes
    /// Primay Table has to be first.  Locks must be last.
    /// </summary>
    /// <param name="serializedData">Serialized data in XML as a string.</param>
    /// <param name="TransferStatement">#out Sql transfers as a string.</param>
    /// <param name="ErrorMessage">#out Error message, if occurs, as a string.</param>
    /// <returns>True if delete executed properly.</returns>
    public bool DeleteRecord(string serializedData, ref string TransferStatement, ref string ErrorMessage)
    {
      SqlConnection conn = new SqlConnection(m_sConnectionString);
      conn.Open();

      XmlDocument doc = new XmlDocument();
      doc.LoadXml(serializedData);
      XmlNode nResponse = doc.FirstChild;
      SqlTransaction stx = conn.BeginTransaction("MultiSite Sync");
      bool success = true;
      TransferStatement = "";

      //loop through all the XmlNodes
      if(OnSaveSerializationProgress != null)
      {
        OnSaveSerializationProgress(0.0f);
      }
      foreach(XmlNode xnRecord in nResponse.ChildNodes)
      {
        success = DeleteData(xnRecord.Name, xnRecord, stx, ref TransferStatement, ref ErrorMessage);
        if(!success)
        {
          break;
        }
      }

      //if there is an error, reverse the changes and return false
      if(!success)
      {
        stx.Rollback();
      }
      else
      {
        //if the transfer is successful save the changes to the database.
        stx.Commit();
      }

      conn.Close();
      return success;
    }

    /// <summary>
    /// Deletes the data from the database.
    /// </summary>
    /// <param name="table">Table name.</param>
    /// <param name="xnRecord">XmlNode that stores four pieces of data used for the sql delete statement (table, pk name, local id).</param>
    /// <param name="stx">Sql Transaction that prevents partial updates to the database.</param>
    /// <param name="TransferStatement">#out Transfer sql statement as string.</param>
    /// <param name="ErrorMessage">#out Error message as string.</param>
    /// <returns>True if record was deleted properly.</returns>
    private bool DeleteData(string table, XmlNode xnRecord, SqlTransaction stx, ref string TransferStatement, ref string ErrorMessage)
    {
      string PkValue = "";
      bool GlobalID = false;
      string GlobalIDval = "";

      //get the SyncTable element with the child of name = table
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(table);
      bool success = true;

      if(st == null)
      {
        throw new Exception("Cannot delete data: Table '" + table + "' is not configured for synchronization.");
      }

      //primary key name specified in the SyncTable element.
      string PKName = st.PrimaryKey;
      foreach(XmlNode e in xnRecord)
      {
        if(e.Name == "GlobalID")
        {
          GlobalID = true;
          GlobalIDval = e.InnerText;
        }
        else if(e.Name == PKName)
        {
          if(!GlobalID)
          {
            PkValue = e.InnerText;
          }
          else
          {
            //gets the local ID from the MultiSiteSequence table.
            PkValue = GetLocalID(table, GlobalIDval, false, stx);
          }
        }
      }
      string sqldelete = "";
      if(PkValue.Length > 0)
      {
        sqldelete =
          @"delete 
from {0} 
where {1} = '{2}'";
      }
      sqldelete = string.Format(sqldelete, table, PKName, PkValue.Replace("'", "''"));

      if(TransferStatement != null)
      {
        TransferStatement = TransferStatement + "\r\n" + sqldelete;
      }
      else
      {
        TransferStatement = sqldelete;
      }

      SqlConnection conn = null;
      try
      {
        SqlCommand cmd = null;
        if(stx == null)
        {
          conn = new SqlConnection(m_sConnectionString);
          cmd = new SqlCommand(sqldelete, conn);
        }
        else
        {
          conn = stx.Connection;
          cmd = new SqlCommand(sqldelete, conn, stx);
        }
        cmd.CommandTimeout = 540;
        string LocalID = cmd.ExecuteNonQuery().ToString();
      }
      catch(SqlException ex)
      {
        ErrorMessage = GenerateErrorMessage(ex, table, (GlobalID == true) ? GlobalIDval : PkValue);
        success = false;
      }
      catch(Exception ex)
      {
        ErrorMessage = GenerateErrorMessage(ex, table, (GlobalID == true) ? GlobalIDval : PkValue);
        success = false;
      }
      finally
      {
        if(conn != null && stx == null)
        {
          //close the SQL connection
          conn.Close();
        }
      }
      return success;
    }
    #endregion
    #region Save Routine
    /// <summary>
    /// Saves the data to the database.
    /// This routine also creates globalsyncitem and multisitelock records.
    /// </summary>
    /// <param name="table">Table name.</param>
    /// <param name="xnRecord">XML.</param>
    /// <param name="Lock">Locking the record</param>
    /// <param name="stx">Needs a SqlTransaction for consistency</param>
    /// <param name="TransferStatement">Transfer sql statement as string.</param>
    /// <param name="ErrorMessage">Error message as string.</param>
    /// <returns>True if saved to database successfully.</returns>
    private bool SaveData(string table, XmlNode xnRecord, LockOptions Lock, SqlTransaction stx, ref string TransferStatement, ref string ErrorMessage)
    {
      string PkValue = "";
      string fieldsstr = "";
      string valuesstr = "";
      string updatestr = "";
      bool Ignore = false;
      bool GlobalID = false;
      string GlobalIDval = "";

      //gets the SyncTable element with the data from the reference file.
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(table);
      bool success = true;

      bool bLock = xnRecord.Attributes["Lock"] != null;

      // Temporarily locking all tables
      bLock = true;

      if(st == null)
      {
        throw new Exception("Cannot save data: Table '" + table + "' is not configured for synchronization.");
      }

      string PKName = st.PrimaryKey;

      foreach(XmlNode e in xnRecord)
      {
        if(e.Name == "GlobalID")
        {
          GlobalID = true;
          GlobalIDval = e.InnerText;
        }
        else
        {
          //Ignore the exclude field elements
          if(!st.ExcludeFields.Contains(e.Name))
          {
            if(e.Name == PKName)
            {
              if(!GlobalID)
              {
                PkValue = e.InnerText;
                fieldsstr += PKName + ", ";
                valuesstr += "'" + PkValue.Replace("'", "''") + "', ";

                //Creates global multi-site record to store locks
                //Multisite records are based on the primary key.
                if(!st.IsJunction)
                  CreateMultiSiteRecordForReceive(table, PkValue, bLock);
              }
              else
              {
                //gets the local ID from the MultiSiteSequence table.
                PkValue = GetLocalID(table, GlobalIDval, bLock, stx);
              }
            }
            else
            {
              string val = e.InnerText;
              fieldsstr += e.Name + ", ";

              if(val == "NULL")
              {
                valuesstr += "NULL, ";
                updatestr += e.Name + " = NULL, ";
              }
              else
              {
                if(e.Attributes["type"] != null)
                {
                  if(e.Attributes["type"].Value == "hex")
                  {
                    valuesstr += val + ", ";
                    updatestr += e.Name + " = " + val + ", ";
                  }
                }
                else
                {
                  //if the xml element has a foreign key attribute, find attribute reference
                  if(st.ForeignKeysReversed.ContainsKey(e.Name))
                  {
                    // FK to a table must have previously been saved in SaveRecordXML
                    string csTable = (string)st.ForeignKeysReversed[e.Name];
                    //gets the synctable element reference from the FK.
                    SyncTable stRef = m_mconfig.SyncTables.GetSyncTable(csTable);

                    if(stRef == null)
                    {
                      string msg = "SaveData: Cannot find referenced table. Table '" + csTable + "' (referenced by table: '" + table + "') is not configured for synchronization.";
                      m_mconfig.LogError(msg);
                      throw new Exception(msg);
                    }
                    if(stRef.IsGlobalMapped())
                      val = GetLocalID(csTable, val, false, stx);
                  }
                  valuesstr += "'" + val.Replace("'", "''") + "', ";
                  updatestr += e.Name + " = '" + val.Replace("'", "''") + "', ";
                }
              }
              Ignore = true;
            }
          }
        }
      }

      if(Ignore)
      {
        fieldsstr = fieldsstr.Substring(0, fieldsstr.Length - 2);
        valuesstr = valuesstr.Substring(0, valuesstr.Length - 2);
        updatestr = updatestr.Substring(0, updatestr.Length - 2);
      }

      //upsert statement, uses the global primary key and inserts if its not there. 
      string sql = "";
      if(PkValue.Length > 0)
      {
        sql =
          @"declare @cnt int 
select @cnt = count(1)  
from {0} 
where {1} = '{2}' 
if (@cnt = 0) 
  begin 
  insert into {0} ({3}) 
  values ({4}) 
  select @@identity 
  end 
else 
  begin 
  update {0} set 
{5}  where {1} = '{2}'   select NULL 
  end 
";
      }
      else
      {
        sql =
          @"  insert into {0} ({3}) 
  values ({4}) 
  select @@identity 
";
      }

      sql = string.Format(sql, table, PKName, PkValue.Replace("'", "''"), fieldsstr, valuesstr, updatestr);

      if(TransferStatement != null)
      {
        TransferStatement = TransferStatement + "\r\n" + sql;
      }
      else
      {
        TransferStatement = sql;
      }

      SqlConnection conn = null;
      try
      {
        SqlCommand cmd = null;
        if(stx == null)
        {
          conn = new SqlConnection(m_sConnectionString);
          cmd = new SqlCommand(sql, conn);
        }
        else
        {
          conn = stx.Connection;
          cmd = new SqlCommand(sql, conn, stx);
        }
        cmd.CommandTimeout = 540;
        PkValue = cmd.ExecuteScalar().ToString();

        if(PkValue.Length > 0)
        {
          SetGlobalID(table, GlobalIDval, PkValue, stx);
        }
      }
      catch(SqlException ex)
      {
        ErrorMessage = GenerateErrorMessage(ex, table, (GlobalID == true) ? GlobalIDval : PkValue);
        success = false;
      }
      catch(Exception ex)
      {
        ErrorMessage = GenerateErrorMessage(ex, table, (GlobalID == true) ? GlobalIDval : PkValue);
        success = false;
      }
      finally
      {
        if(conn != null && stx == null)
        {
          conn.Close();
        }
      }

      return success;
    }

    /// <summary>
    /// Executes a SQL statement.
    /// </summary>
    /// <param name="SqlStatement"></param>
    /// <param name="TransferStatement"></param>
    /// <param name="ErrorMessage"></param>
    /// <returns></returns>
    public bool ExecuteSql(string SqlStatement, ref string TransferStatement, ref string ErrorMessage)
    {
      SqlConnection conn = null;
      bool bSuccess = true;
      try
      {
        conn = new SqlConnection(m_sConnectionString);
        conn.Open();

        TransferStatement = SqlStatement;

        SqlCommand cmd = new SqlCommand(SqlStatement, conn);
        cmd.ExecuteNonQuery();
      }
      catch(Exception ex)
      {
        ErrorMessage = ex.Message + "\r\n\r\n" + ex.StackTrace;
        bSuccess = false;
      }
      finally
      {
        if(conn != null)
        {
          conn.Close();
        }
      }
      return bSuccess;
    }
    #endregion
    #endregion
    #region Helper Methods

    /// <summary>
    /// Generates error string.
    /// </summary>
    /// <param name="ex">Exception.</param>
    /// <returns>Error string.</returns>
    private string GenerateErrorMessage(Exception ex, string table, string primarykeyvalue)
    {
      return "Table = '" + table + "'; PrimaryKeyValue = '" + primarykeyvalue + "'" + Environment.NewLine +
        ex.Message + Environment.NewLine + ex.StackTrace;
    }

    /// <summary>
    /// Gets the sync table.
    /// </summary>
    /// <param name="TableName">Table name.</param>
    /// <returns>Multisite table name.</returns>
    private string GetMultiSiteTable(string TableName)
    {
      SyncTable st = m_mconfig.SyncTables.GetSyncTable(TableName);
      return st != null ? st.GlobalMapTable : null;
    }

    /// <summary>
    /// Adds a string parameter to a command; a null value is sent as an empty string.
    /// </summary>
    /// <param name="cmd">Command.</param>
    /// <param name="Name">Parameter name.</param>
    /// <param name="Value">Parameter value.</param>
    private static void AddParameter(SqlCommand cmd, string Name, string Value)
    {
      cmd.Parameters.AddWithValue(Name, Value ?? "");
    }

    #endregion

    #region Deprecated Method

    /// <summary>
    /// Zips a string (value) into a byte array using a password.
    /// </summary>
    /// <param name="value"></param>
    /// <param name="password"></param>
    /// <returns></returns>
    public static byte[] GetZippedString(string value, string password)
    {
      return Zip.ZipData(value, password);
    }
    /// <summary>
    /// Unzips a byte array into a string using a password.
    /// </summary>
    /// <param name="value"></param>
    /// <param name="password"></param>
    /// <returns></returns>
    public static string GetUnZippedString(byte[] value, string password)
    {
      return Zip.UnZipData(value, password);
    }
    #endregion
  }
}
