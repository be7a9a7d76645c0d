/*
 * Reads and saves the system-wide markup bounds, exposes the offline identity and session
 * properties, loads user records into clsUser objects, and looks up client integration IDs and
 * other client columns in SQL Server. Every method opens its own connection, either through
 * GetSqlConnection or straight from sDataBaseLocation, runs one query or stored procedure, and
 * lets using blocks dispose the connection, command and reader. Several of the methods serialize
 * on the shared m_oLockObject. The two margin methods share one convention: Double.MinValue for a
 * minimum and Double.MaxValue for a maximum mean "no bound", so values read back unchanged are
 * skipped again when saved.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Configuration;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using ZALDETIA.StockUnitDataAccess;
using System.Windows.Forms;

namespace ZALDETIA.RemoteDataAccessSQL
{
  public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
  {
    #region "Markup Settings"

    /// <summary>
    /// Reads the single row of SystemPricingSettings into the four out values. The connection from
    /// GetSqlConnection must already be open, because ExecuteReader runs on it with no Open call
    /// here.
    /// </summary>
    public override void GetSystemMarginSettings(out double dMinPct, out double dMaxPct, out double dMinAmt, out double dMaxAmt)
    {
      // The sentinels are set before any database work, so an empty table or a NULL column leaves
      // that bound unlimited. For example, a row of (5, NULL, NULL, 200) yields dMinPct 5, dMaxPct
      // Double.MaxValue, dMinAmt Double.MinValue and dMaxAmt 200.
      dMinPct = Double.MinValue;
      dMaxPct = Double.MaxValue;
      dMinAmt = Double.MinValue;
      dMaxAmt = Double.MaxValue;

      using (SqlConnection oPPlusSQLConnection = GetSqlConnection())
      {
        using (SqlCommand command = new SqlCommand("SELECT MinMarkupPct, MaxMarkupPct, MinMarkupAmt, MaxMarkupAmt FROM SystemPricingSettings", oPPlusSQLConnection))
        {
          command.CommandType = CommandType.Text;
          command.CommandTimeout = CommandTimeOut;
          using (SqlDataReader oSimpleReader = command.ExecuteReader())
          {
            // Only the first row is read; any further rows in the table are ignored.
            if (oSimpleReader.Read())
            {
              if (!oSimpleReader.IsDBNull(0))
                dMinPct = Convert.ToDouble(oSimpleReader[0]);
              if (!oSimpleReader.IsDBNull(1))
                dMaxPct = Convert.ToDouble(oSimpleReader[1]);
              if (!oSimpleReader.IsDBNull(2))
                dMinAmt = Convert.ToDouble(oSimpleReader[2]);
              if (!oSimpleReader.IsDBNull(3))
                dMaxAmt = Convert.ToDouble(oSimpleReader[3]);
            }
          }
        }
      }
    }

    /// <summary>
    /// Sends the bounds to the UpdateSystemMarginSettings procedure, then stamps the user's last
    /// server update on the same connection. The method returns true on every path that finishes;
    /// failures surface as exceptions from ExecuteNonQuery or the update call.
    /// </summary>
    public override bool SaveSystemMarginSettings(double dMinPct, double dMaxPct, double dMinAmt, double dMaxAmt)
    {
      using (SqlConnection oPPlusSQLConnection = GetSqlConnection())
      {
        using (SqlCommand command = new SqlCommand("UpdateSystemMarginSettings", oPPlusSQLConnection))
        {
          command.CommandType = CommandType.StoredProcedure;
          command.CommandTimeout = CommandTimeOut;
          // A value that still equals its sentinel is left out of the call entirely, so the
          // procedure falls back on whatever default it declares for that parameter. Passing back
          // the unchanged output of GetSystemMarginSettings therefore sends only the bounds that
          // had values in the database.
          if (dMinPct != Double.MinValue)
            command.Parameters.AddWithValue("@MinPct", dMinPct);
          if (dMaxPct != Double.MaxValue)
            command.Parameters.AddWithValue("@MaxPct", dMaxPct);
          if (dMinAmt != Double.MinValue)
            command.Parameters.AddWithValue("@MinAmt", dMinAmt);
          if (dMaxAmt != Double.MaxValue)
            command.Parameters.AddWithValue("@MaxAmt", dMaxAmt);
          command.ExecuteNonQuery();
        }

        // This runs only after ExecuteNonQuery returns. If the procedure throws, the last-update
        // stamp is not written.
        this.UpdateUsersLastServerUpdate(oPPlusSQLConnection);
      }

      return true;
    }    
    #endregion

    #region Offline

    /// <summary>
    /// Plain read/write wrapper around gUserID, with no validation.
    /// </summary>
    public override Guid UserID
    {
      get
      {
        return gUserID;
      }

      set
      {
        gUserID = value;
      }
    }

    public override Guid MachineID
    {
      get
      {
        return gMachineID;
      }

      set
      {
        gMachineID = value;
      }
    }

    /// <summary>
    /// Read-only; the stock unit data access object is whatever m_oSKUDataAccess holds, and this
    /// property gives no way to replace it.
    /// </summary>
    public override IStockUnitDataAccess StockUnitDataAccess
    {
      get
      {
        return m_oSKUDataAccess;
      }
    }

    public override bool RunningFromApplication
    {
      get
      {
        return m_bRunningFromApplication;
      }

      set
      {
        m_bRunningFromApplication = value;
      }
    }
    #endregion

    #region User

    /// <summary>
    /// Returns true only when a Users row exists for the ID, its Manufacturer value is not NULL,
    /// and the value read as an int equals exactly 1. A missing user, a NULL, or a value such as 0
    /// or 2 all give false. GetInt32 needs the column to be an int type; any other column type
    /// throws.
    /// </summary>
    public override bool GetUserManufacturerFlag(Guid UserID)
    {
      lock (m_oLockObject)
      {
        using (SqlConnection oConn = new SqlConnection())
        {
          oConn.ConnectionString = sDataBaseLocation;
          oConn.Open();

          using (SqlCommand command =
            new SqlCommand("Select Manufacturer from users where userid = @UserID", oConn))
          {
            SqlParameter param = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
            param.Value = UserID;
            command.Parameters.Add(param);
            command.CommandType = CommandType.Text;
            command.CommandTimeout = CommandTimeOut;

            using (SqlDataReader oReader = command.ExecuteReader())
            {
              bool bRetVal = false;
              if (oReader.Read() && !oReader.IsDBNull(0) &&
                oReader.GetInt32(0) == 1)
                bRetVal = true;
              oReader.Close();
              oConn.Close();
              return bRetVal;
            }
          }
        }
      }
    }


    /// <summary>
    /// Fills an existing clsUser in two steps: first its security XML comes from
    /// LoadAndMergeSecurityXml, then the profile, markup and company fields come from the user's
    /// Users row. Fields whose column is NULL keep whatever value the object already had.
    /// </summary>
    public void FillUserAndSecurity(clsUser user, Guid? clientID)
    {
      using (SqlConnection oPPlusSQLConnection = GetSqlConnection())
      {
        // A null clientID skips the configurator security lookup and leaves
        // user.ConfiguratorSecurityXML untouched.
        bool findConfigSecurity = clientID != null;
        string userSecurityXml;
        string userConfigSecurityXml;

        this.LoadAndMergeSecurityXml(oPPlusSQLConnection, user.UserID, clientID, true, findConfigSecurity, out userSecurityXml, out userConfigSecurityXml);

        user.SecurityXML = userSecurityXml;
        if (findConfigSecurity)
        {
          user.ConfiguratorSecurityXML = userConfigSecurityXml;
        }
        string sqlCmdTxt = "Select UserName, UserFirstName, UserLastName, Manufacturer, QuoteHeaderConfig, lastupdated, userProjects, " +
                "MinMarkupPct, MaxMarkupPct, MinMarkupAmt, MaxMarkupAmt, TwoStepMarkupAmt, TwoStepMarkupPct, Email, MarkupDisplayType, " +
                "SalesRepID, groupid, WindowStoreDefaultID, BusinessSegmentDefaultID, ClientDefaultID, " +
                "companyaddress1, companyaddress2, companyaddress3, companycity, companyemail, " +
                "companyfax, companyname, companyphone, companystate, companyzip, " +
                "PasswordExpirationDate, FullName, ContactID, Custom6, UserContext, IntegrationID, TwoStep, ManufacturerRestrictedClients from Users with (NOLOCK) where UserID = @UserID";
        using (SqlCommand oCommand = CreateCommand(oPPlusSQLConnection, sqlCmdTxt, CommandType.Text))
        {
          oCommand.Parameters.AddWithValue("@UserID", user.UserID);

          using (var oReader = oCommand.ExecuteReader())
          {
            // With no matching row, only the security XML set above has changed on the user
            // object.
            if (oReader.Read())
            {
              // UserName, QuoteHeaderConfig and LastUpdated are cast with no NULL check, so a NULL
              // in any of them throws InvalidCastException partway through filling the object.
              user.UserName = (string)oReader["UserName"];
              if (oReader["UserFirstName"] != DBNull.Value)
                user.UserFirstName = (string)oReader["UserFirstName"];
              if (oReader["UserLastName"] != DBNull.Value)
                user.UserLastName = (string)oReader["UserLastName"];
              // Manufacturer is the one flag that is reset to false on NULL instead of being left
              // as it was.
              if (oReader["Manufacturer"] == DBNull.Value)
                user.Manufacturer = false;
              else
                user.Manufacturer = Convert.ToBoolean(oReader["Manufacturer"]);
              user.QuoteHeaderConfigXML = (string)oReader["QuoteHeaderConfig"];
              // A value of only whitespace counts as absent, so ProjectsXML keeps its previous
              // value.
              if (oReader["userProjects"] != DBNull.Value && oReader["userProjects"].ToString().Trim() != "")
                user.ProjectsXML = (string)oReader["userProjects"];
              user.LastUpdate = (DateTime)oReader["LastUpdated"];
              if (oReader["MinMarkupPct"] != DBNull.Value)
                user.MinMarkupPct = Convert.ToSingle(oReader["MinMarkupPct"]);
              if (oReader["MaxMarkupPct"] != DBNull.Value)
                user.MaxMarkupPct = Convert.ToSingle(oReader["MaxMarkupPct"]);
              if (oReader["MinMarkupAmt"] != DBNull.Value)
                user.MinMarkupAmt = Convert.ToSingle(oReader["MinMarkupAmt"]);
              if (oReader["MaxMarkupAmt"] != DBNull.Value)
                user.MaxMarkupAmt = Convert.ToSingle(oReader["MaxMarkupAmt"]);
              if (oReader["Email"] != DBNull.Value)
                user.Email = (string)oReader["Email"];
              // The date goes through ToString and DateTime.Parse, so it round-trips through the
              // current culture's date format. A NULL becomes DateTime.MaxValue.
              if (oReader["PasswordExpirationDate"] != DBNull.Value)
                user.PasswordExpirationDate = DateTime.Parse(oReader["PasswordExpirationDate"].ToString());
              else
                user.PasswordExpirationDate = DateTime.MaxValue;
              if (oReader["TwoStepMarkupAmt"] != DBNull.Value)
                user.TwoStepMarkupAmt = Convert.ToSingle(oReader["TwoStepMarkupAmt"]);
              if (oReader["TwoStepMarkupPct"] != DBNull.Value)
                user.TwoStepMarkupPct = Convert.ToSingle(oReader["TwoStepMarkupPct"]);
              // The direct (int) unboxing works only if the column is exactly an int; a smallint
              // or tinyint column throws here, while the Convert.ToInt32 calls below accept any
              // numeric type.
              if (oReader["MarkupDisplayType"] != DBNull.Value)
                user.MarkupDisplayType = (MarkupDisplayTypes)(int)oReader["MarkupDisplayType"];
              if (oReader["SalesRepID"] != DBNull.Value)
                user.SalesRepID = (Guid)oReader["SalesRepID"];
              if (oReader["groupid"] != DBNull.Value)
                user.GroupID = (Guid)oReader["groupid"];
              if (oReader["companyaddress1"] != DBNull.Value)
                user.CompanyAddress1 = (string)oReader["companyaddress1"];
              if (oReader["companyaddress2"] != DBNull.Value)
                user.CompanyAddress2 = (string)oReader["companyaddress2"];
              if (oReader["companyaddress3"] != DBNull.Value)
                user.CompanyAddress3 = (string)oReader["companyaddress3"];
              if (oReader["companycity"] != DBNull.Value)
                user.CompanyCity = (string)oReader["companycity"];
              if (oReader["companyemail"] != DBNull.Value)
                user.CompanyEmail = (string)oReader["companyemail"];
              if (oReader["companyfax"] != DBNull.Value)
                user.CompanyFax = (string)oReader["companyfax"];
              if (oReader["companyname"] != DBNull.Value)
                user.CompanyName = (string)oReader["companyname"];
              if (oReader["companyphone"] != DBNull.Value)
                user.CompanyPhone = (string)oReader["companyphone"];
              if (oReader["companystate"] != DBNull.Value)
                user.CompanyState = (string)oReader["companystate"];
              if (oReader["companyzip"] != DBNull.Value)
                user.CompanyZip = (string)oReader["companyzip"];
              if (oReader["ClientDefaultID"] != DBNull.Value)
                user.ClientDefaultID = (Guid)oReader["ClientDefaultID"];
              if (oReader["WindowStoreDefaultID"] != DBNull.Value)
                user.WindowStoreDefaultID = Convert.ToInt32(oReader["WindowStoreDefaultID"]);
              if (oReader["BusinessSegmentDefaultID"] != DBNull.Value)
                user.BusinessSegmentDefaultID = Convert.ToInt32(oReader["BusinessSegmentDefaultID"]);
              if (oReader["Custom6"] != DBNull.Value)
                user.Custom6 = (string)oReader["Custom6"];
              if (oReader["FullName"] != DBNull.Value)
                user.UserFullName = oReader["FullName"].ToString();
              if (oReader["UserContext"] != DBNull.Value)
                user.UserContext = (UserContexts)Convert.ToInt32(oReader["UserContext"]);
              if (oReader["IntegrationID"] != DBNull.Value)
                user.IntegrationID = (string)oReader["IntegrationID"];
              if (oReader["TwoStep"] != DBNull.Value)
                user.TwoStep = Convert.ToBoolean(oReader["TwoStep"]);
              if (oReader["ManufacturerRestrictedClients"] != DBNull.Value)
                user.ManufacturerRestrictedClients = Convert.ToBoolean(oReader["ManufacturerRestrictedClients"]);
            }
          }
        }
      }
    }

    /// <summary>
    /// Returns the user's lastupdated value, or DateTime.MinValue when no Users row matches. A NULL
    /// lastupdated makes GetDateTime throw instead of falling back.
    /// </summary>
    public override DateTime GetUserLastUpdated(Guid userId)
    {
      using (SqlConnection oPPlusSQLConnection = GetSqlConnection())
      {
        string sqlCmdTxt = "Select lastupdated from Users where UserID = @UserID";
        using (SqlCommand oCommand = CreateCommand(oPPlusSQLConnection, sqlCmdTxt, CommandType.Text))
        {
          oCommand.Parameters.AddWithValue("@UserID", userId);
          using (var oReader = oCommand.ExecuteReader())
          {
            if (oReader.Read())
            {
              return oReader.GetDateTime(0);
            }
          }
        }
      }
      return DateTime.MinValue;
    }


    /// <summary>
    /// Iterator method, so nothing runs until enumeration starts. The connection then stays open
    /// while the caller walks the results and closes once enumeration ends or the enumerator is
    /// disposed. Each row of GetAllUsersInformation becomes a new clsUser. Only UserID and UserName
    /// are required non-NULL; every other column is copied only when present.
    /// </summary>
    public override IEnumerable<clsUser> GetAllUsersForSync()
    {
      using (var pplusConn = new SqlConnection(this.sDataBaseLocation))
      {
        pplusConn.Open();
        var command = new SqlCommand("GetAllUsersInformation", pplusConn) { CommandType = CommandType.StoredProcedure };

        using (SqlDataReader reader = command.ExecuteReader())
        {
          while (reader.Read())
          {
            // A new object per row, so users yielded earlier are never changed by later rows.
            clsUser user = new clsUser();
            user.UserID = (Guid)reader["UserID"];
            user.UserName = (string)reader["UserName"];
            // The Salt column is stored in Salt and the HashedPassword column in HashedPassword.
            if (reader["Salt"] != DBNull.Value)
              user.Salt = (byte[])reader["Salt"];
            if (reader["HashedPassword"] != DBNull.Value)
              user.HashedPassword = (byte[])reader["HashedPassword"];
            if (reader["Email"] != DBNull.Value)
              user.Email = (string)reader["Email"];

            if (reader["LastUpdated"] != DBNull.Value)
              user.LastUpdate = (DateTime)reader["LastUpdated"];
            if (reader["Manufacturer"] != DBNull.Value)
              user.Manufacturer = Convert.ToBoolean(reader["Manufacturer"]);
            if (reader["GroupID"] != DBNull.Value)
              user.GroupID = (Guid)reader["GroupID"];
            if (reader["MinMarkupPct"] != DBNull.Value)
              user.MinMarkupPct = Convert.ToSingle(reader["MinMarkupPct"]);
            if (reader["MaxMarkupPct"] != DBNull.Value)
              user.MaxMarkupPct = Convert.ToSingle(reader["MaxMarkupPct"]);
            if (reader["MinMarkupAmt"] != DBNull.Value)
              user.MinMarkupAmt = Convert.ToSingle(reader["MinMarkupAmt"]);
            if (reader["MaxMarkupAmt"] != DBNull.Value)
              user.MaxMarkupAmt = Convert.ToSingle(reader["MaxMarkupAmt"]);
            if (reader["TwoStepMarkupAmt"] != DBNull.Value)
              user.TwoStepMarkupAmt = Convert.ToSingle(reader["TwoStepMarkupAmt"]);
            if (reader["TwoStepMarkupPct"] != DBNull.Value)
              user.TwoStepMarkupPct = Convert.ToSingle(reader["TwoStepMarkupPct"]);
            if (reader["MarkupDisplayType"] != DBNull.Value)
              user.MarkupDisplayType = (MarkupDisplayTypes)Convert.ToInt32(reader["MarkupDisplayType"]);
            // DefaultProfile is used only when PerformanceProfile is NULL. If both are NULL, the
            // property keeps the clsUser default.
            if (reader["PerformanceProfile"] != DBNull.Value)
              user.PerformanceProfile = (string)reader["PerformanceProfile"];
            else if (reader["DefaultProfile"] != DBNull.Value)
              user.PerformanceProfile = (string)reader["DefaultProfile"];
            if (reader["RemoteSQLServerID"] != DBNull.Value)
              user.RemoteSQLServerID = Convert.ToInt32(reader["RemoteSQLServerID"]);
            if (reader["SalesRepID"] != DBNull.Value)
              user.SalesRepID = (Guid)reader["SalesRepID"];
            // These two IDs use direct (int) unboxing, while FillUserAndSecurity uses
            // Convert.ToInt32 for the same properties. Here the column type must be exactly int.
            if (reader["WindowStoreDefaultID"] != DBNull.Value)
              user.WindowStoreDefaultID = (int)reader["WindowStoreDefaultID"];
            if (reader["ClientDefaultID"] != DBNull.Value)
              user.ClientDefaultID = (Guid)reader["ClientDefaultID"];
            if (reader["BusinessSegmentDefaultID"] != DBNull.Value)
              user.BusinessSegmentDefaultID = (int)reader["BusinessSegmentDefaultID"];
            if (reader["IntegrationID"] != DBNull.Value)
              user.IntegrationID = (string)reader["IntegrationID"];

            if (reader["CompanyName"] != DBNull.Value)
              user.CompanyName = (string)reader["CompanyName"];
            if (reader["CompanyAddress1"] != DBNull.Value)
              user.CompanyAddress1 = (string)reader["CompanyAddress1"];
            if (reader["CompanyAddress2"] != DBNull.Value)
              user.CompanyAddress2 = (string)reader["CompanyAddress2"];
            if (reader["CompanyAddress3"] != DBNull.Value)
              user.CompanyAddress3 = (string)reader["CompanyAddress3"];
            if (reader["CompanyCity"] != DBNull.Value)
              user.CompanyCity = (string)reader["CompanyCity"];
            if (reader["CompanyEmail"] != DBNull.Value)
              user.CompanyEmail = (string)reader["CompanyEmail"];
            if (reader["CompanyFax"] != DBNull.Value)
              user.CompanyFax = (string)reader["CompanyFax"];
            if (reader["CompanyPhone"] != DBNull.Value)
              user.CompanyPhone = (string)reader["CompanyPhone"];
            if (reader["CompanyState"] != DBNull.Value)
              user.CompanyState = (string)reader["CompanyState"];
            if (reader["CompanyZip"] != DBNull.Value)
              user.CompanyZip = (string)reader["CompanyZip"];
            // Here a NULL expiration date leaves the property at the clsUser default, while
            // FillUserAndSecurity sets DateTime.MaxValue.
            if (reader["PasswordExpirationDate"] != DBNull.Value)
              user.PasswordExpirationDate = (DateTime)reader["PasswordExpirationDate"];

            if (reader["Custom6"] != DBNull.Value)
              user.Custom6 = (string)reader["Custom6"];
            if (reader["FullName"] != DBNull.Value)
              user.UserFullName = (string)reader["FullName"];
            if (reader["UserContext"] != DBNull.Value)
              user.UserContext = (UserContexts)Convert.ToInt32(reader["UserContext"]);
            if (reader["TwoStep"] != DBNull.Value)
              user.TwoStep = Convert.ToBoolean(reader["TwoStep"]);

            if (reader["CellPhone"] != DBNull.Value)
              user.CellPhoneNumber = (string)reader["CellPhone"];

            if (reader["QuoteHeaderConfig"] != DBNull.Value)
              user.QuoteHeaderConfigXML = (string)reader["QuoteHeaderConfig"];
            if (reader["SecurityXML"] != DBNull.Value)
              user.SecurityXML = (string)reader["SecurityXML"];

            // The reader and connection stay open while the caller handles this user. Slow work
            // inside the caller's loop keeps the connection held that long.
            yield return user;
          }
        }
      }
    }
    #endregion

    #region Clients
    /// <summary>
    /// Runs GetClientShipAddrForIntegration for the given integration ID and returns its rows in a
    /// new DataSet, under a table named ClientsShipAddresses. Because the connection is already
    /// open, Fill leaves it open, and the explicit Close and the using block end it.
    /// </summary>
    public override DataSet GetClientShipping(string IntegrationID)
    {
      DataSet oRetDataSet;

      using (SqlConnection oSQLConn = new SqlConnection())
      {
        oSQLConn.ConnectionString = sDataBaseLocation;
        oSQLConn.Open();

        using (SqlCommand oSQLCommand = new SqlCommand("dbo.GetClientShipAddrForIntegration", oSQLConn))
        {
          oSQLCommand.CommandType = CommandType.StoredProcedure;
          oSQLCommand.CommandTimeout = CommandTimeOut;
          oSQLCommand.Parameters.AddWithValue("@IntegrationID", IntegrationID);


          SqlDataAdapter oDataAdapter = new SqlDataAdapter(oSQLCommand);

          oRetDataSet = new DataSet();
          oDataAdapter.Fill(oRetDataSet, "ClientsShipAddresses");
          oSQLConn.Close();
        }
      }

      return oRetDataSet;
    }

    /// <summary>
    /// Returns the client's IntegrationID, or the string "0" when no client matches or the value is
    /// NULL. GetClientIntegrationID returns "" in the same cases. GetString needs a character
    /// column.
    /// </summary>
    public override string GetIntegrationID(Guid clientID)
    {
      string integrationID = "0";
      using (SqlConnection oSQLConn = new SqlConnection())
      {
        oSQLConn.ConnectionString = sDataBaseLocation;
        oSQLConn.Open();

        using (SqlCommand oSQLCommand = new SqlCommand("Select IntegrationID from Clients where ClientID = @ClientID", oSQLConn))
        {
          SqlParameter oParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
          oParam.Value = clientID;
          oSQLCommand.Parameters.Add(oParam);

          oSQLCommand.CommandTimeout = CommandTimeOut;
          oSQLCommand.CommandType = CommandType.Text;

          using (SqlDataReader oSQLReader = oSQLCommand.ExecuteReader())
          {
            if (oSQLReader.Read() && !oSQLReader.IsDBNull(0))
            {
              integrationID = oSQLReader.GetString(0);
            }

            oSQLReader.Close();
            oSQLConn.Close();
          }
        }
      }

      return integrationID;
    }

    /// <summary>
    /// Gets the next client integration ID from getNextClientIntegrationID as a string. The lock
    /// serializes callers only within this object's process; it does not reach other processes that
    /// use the same database.
    /// </summary>
    public override string GetNewClientIntegrationID()
    {
      lock (m_oLockObject)
      {
        string strNewID = "";

        using (SqlConnection oSQLConn = new SqlConnection(sDataBaseLocation))
        {
          oSQLConn.Open();
          using (SqlCommand command = new SqlCommand("getNextClientIntegrationID", oSQLConn))
          {
            command.CommandType = CommandType.StoredProcedure;
            command.CommandTimeout = CommandTimeOut;
            using (SqlDataReader reader = command.ExecuteReader())
            {
              // If the procedure returns several rows, the value from the last row wins.
              while (reader.Read())
              {
                strNewID = reader.GetValue(0).ToString();
              }
              reader.Close();
            }
          }

          // An empty result, or a DBNull (whose ToString is ""), means the counter has no row yet.
          // In that case it is seeded with 1 and "1" is returned without calling the procedure
          // again.
          if ((strNewID == "") || (strNewID == null))
          {
            using (SqlCommand command = new SqlCommand("INSERT INTO ClientIntegrationID (LastIntegrationID) VALUES (1)", oSQLConn))
            {
              command.CommandType = CommandType.Text;
              command.ExecuteNonQuery();
            }
            strNewID = "1";
          }

          oSQLConn.Close();

        }

        return strNewID;
      }
    }

    /// <summary>
    /// Reads the client's IntegrationID through a DataSet. Guid.Empty returns "" at once without
    /// touching the database, and so do a missing client and a NULL value. No CommandTimeout is
    /// set, so the SqlCommand default applies.
    /// </summary>
    public override string GetClientIntegrationID(Guid ClientID)
    {
      lock (m_oLockObject)
      {
        if (ClientID != Guid.Empty)
        {
          DataSet mydataset;
          string myID = "";
          using (SqlConnection oSQLConn = new SqlConnection(sDataBaseLocation))
          {
            oSQLConn.Open();
            using (SqlCommand oSQLCommand = new SqlCommand("select IntegrationID from Clients where ClientID = @ClientID", oSQLConn))
            {
              SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
              param.Value = ClientID;
              oSQLCommand.Parameters.Add(param);
              oSQLCommand.CommandType = CommandType.Text;
              SqlDataAdapter myDataAdapter = new SqlDataAdapter(oSQLCommand);
              mydataset = new DataSet();
              myDataAdapter.Fill(mydataset, "Clients");
              // Tables[0] is the "Clients" table that Fill just created. The row check guards the
              // index, and the DBNull check guards the string cast.
              if ((mydataset.Tables[0].Rows.Count > 0) && (mydataset.Tables[0].Rows[0][0] != DBNull.Value))
              {
                myID = (string)mydataset.Tables[0].Rows[0][0];
              }
              oSQLConn.Close();
            }
          }
          return myID;
        }
        return string.Empty;
      }
    }

    /// <summary>
    /// Same lookup as GetClientIntegrationID, but on IntegrationID2 and without the Guid.Empty
    /// shortcut. An empty ID goes to the query and normally finds no row, giving "".
    /// </summary>
    public override string GetClientIntegrationID2(Guid ClientID)
    {
      lock (m_oLockObject)
      {
        DataSet mydataset;
        string myID = "";
        using (SqlConnection oSQLConn = new SqlConnection(sDataBaseLocation))
        {
          oSQLConn.Open();
          using (SqlCommand oSQLCommand = new SqlCommand("select IntegrationID2 from Clients where ClientID = @ClientID", oSQLConn))
          {
            SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            param.Value = ClientID;
            oSQLCommand.Parameters.Add(param);
            oSQLCommand.CommandType = CommandType.Text;
            SqlDataAdapter myDataAdapter = new SqlDataAdapter(oSQLCommand);
            mydataset = new DataSet();
            myDataAdapter.Fill(mydataset, "Clients");
            if ((mydataset.Tables[0].Rows.Count > 0) && (mydataset.Tables[0].Rows[0][0] != DBNull.Value))
            {
              myID = (string)mydataset.Tables[0].Rows[0][0];
            }
            oSQLConn.Close();
          }
        }
        return myID;
      }
    }

    /// <summary>
    /// Same lookup on IntegrationID3, also without the Guid.Empty shortcut.
    /// </summary>
    public override string GetClientIntegrationID3(Guid ClientID)
    {
      lock (m_oLockObject)
      {
        DataSet mydataset;
        string myID = "";
        using (SqlConnection oSQLConn = new SqlConnection(sDataBaseLocation))
        {
          oSQLConn.Open();
          using (SqlCommand oSQLCommand = new SqlCommand("select IntegrationID3 from Clients where ClientID = @ClientID", oSQLConn))
          {
            SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            param.Value = ClientID;
            oSQLCommand.Parameters.Add(param);
            oSQLCommand.CommandType = CommandType.Text;
            SqlDataAdapter myDataAdapter = new SqlDataAdapter(oSQLCommand);
            mydataset = new DataSet();
            myDataAdapter.Fill(mydataset, "Clients");
            if ((mydataset.Tables[0].Rows.Count > 0) && (mydataset.Tables[0].Rows[0][0] != DBNull.Value))
            {
              myID = (string)mydataset.Tables[0].Rows[0][0];
            }
            oSQLConn.Close();
          }
        }
        return myID;
      }
    }

    /// <summary>
    /// Returns any single Clients column named by Field, converted with ToString, or "" when the
    /// client is missing or the value is NULL. For example, an int column holding 42 gives "42".
    /// </summary>
    public override string GetClientFieldAsString(Guid ClientID, string Field)
    {
      lock (m_oLockObject)
      {
        DataSet mydataset;
        string myID = "";
        using (SqlConnection oSQLConn = new SqlConnection(sDataBaseLocation))
        {
          oSQLConn.Open();
          string sQuotedField;
          // QuoteIdentifier wraps the name in brackets and doubles any closing bracket, so Field
          // is always taken as one column name. For example, Name becomes [Name]. An unknown
          // column still makes Fill throw a SqlException.
          using (SqlCommandBuilder oBuilder = new SqlCommandBuilder())
          {
            sQuotedField = oBuilder.QuoteIdentifier(Field.ToString());
          }
          using (SqlCommand oSQLCommand = new SqlCommand("SELECT TOP 1 " + sQuotedField + " FROM Clients WHERE ClientID = @ClientID", oSQLConn))
          {
            SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            param.Value = ClientID;
            oSQLCommand.Parameters.Add(param);

            oSQLCommand.CommandType = CommandType.Text;
            SqlDataAdapter myDataAdapter = new SqlDataAdapter(oSQLCommand);
            mydataset = new DataSet();
            myDataAdapter.Fill(mydataset, "Clients");
            if ((mydataset.Tables[0].Rows.Count > 0) && (mydataset.Tables[0].Rows[0][0] != DBNull.Value))
            {
              myID = mydataset.Tables[0].Rows[0][0].ToString();
            }
          }
        }
        return myID;
      }
    }

    public override string GetClientExtraField(Guid ClientID, int Field)
    {
      lock (m_oLockObject)
      {
        DataSet mydataset;
        string myField = "";
        using (SqlConnection oSQLConn = new SqlConnection(sDataBaseLocation))
        {
          oSQLConn.Open();
          int iWhichField = 1;  //default to 1
          if ((Field > 1) && (Field <= NumberOfExtraFields))
            iWhichField = Field;   //make sure it's one of the NumberOfExtraFields to allow for future expansion...
          // Only the clamped integer is added to the SQL text, so the column name is always
          // ExtraField followed by a number from 1 to NumberOfExtraFields. For example, with
          // NumberOfExtraFields 5, Field 3 reads ExtraField3, while 0, 1, 6 and -2 all read
          // ExtraField1.
          using (SqlCommand oSQLCommand = new SqlCommand("SELECT TOP 1 ExtraField" + iWhichField.ToString() + " FROM Clients WHERE ClientID = @ClientID", oSQLConn))
          {
            SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            param.Value = ClientID;
            oSQLCommand.Parameters.Add(param);
            oSQLCommand.CommandType = CommandType.Text;
            SqlDataAdapter myDataAdapter = new SqlDataAdapter(oSQLCommand);
            mydataset = new DataSet();
            myDataAdapter.Fill(mydataset, "Clients");
            if ((mydataset.Tables[0].Rows.Count > 0) && (mydataset.Tables[0].Rows[0][0] != DBNull.Value))
            {
              myField = mydataset.Tables[0].Rows[0][0].ToString();
            }
          }
          oSQLConn.Close();
        }
        return myField;
      }
    }

    /// <summary>
    /// Returns every non-NULL initial stored for the client, upper-cased with the current culture.
    /// Rows come back in whatever order the server returns, and duplicates are kept. A client with
    /// no initials, or an unknown ID, gives an empty list, not null.
    /// </summary>
    public override List<string> GetClientInitials(Guid ClientID)
    {
      lock (m_oLockObject)
      {
        List<string> oRetList = new List<string>();

        using (SqlConnection oSQLConn = new SqlConnection())
        {
          oSQLConn.ConnectionString = sDataBaseLocation;
          oSQLConn.Open();
          using (SqlCommand oSQLCommand = new SqlCommand("SELECT Initial FROM ClientsInitials WHERE ClientID = @ClientID", oSQLConn))
          {
            SqlParameter param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            param.Value = ClientID;
            oSQLCommand.Parameters.Add(param);
            oSQLCommand.CommandTimeout = CommandTimeOut;
            oSQLCommand.CommandType = CommandType.Text;

            using (SqlDataReader oReader = oSQLCommand.ExecuteReader())
            {
              while (oReader.Read())
              {
                if (!oReader.IsDBNull(0))
                  oRetList.Add(oReader.GetString(0).ToUpper());
              }

              oReader.Close();
              oSQLConn.Close();
            }
          }
        }

        return oRetList;
      }
    }

    #endregion

  }
}
