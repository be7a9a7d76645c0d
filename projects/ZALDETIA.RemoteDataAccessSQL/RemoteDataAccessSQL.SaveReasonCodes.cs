/*
 * Reads and writes reason codes, responsibility codes, installers, client-to-installer charges and
 * client lockup settings in SQL Server, and runs caller-supplied queries into DataSets. Most
 * methods open their own SqlConnection from sDataBaseLocation, do their work and dispose it, so no
 * connection or transaction is shared between calls. The list saves follow one pattern: in a
 * transaction, delete the existing rows, fill a schema-only table from a 'WHERE 1 = 0' select, add
 * new rows, let a SqlCommandBuilder generate the INSERTs during DataAdapter.Update, then commit.
 * Reads map SqlDataReader rows onto domain objects, turning DBNull into zero, MinValue or an
 * untouched default.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.ComponentModel.Design.Serialization;

using TormeVex;
using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.RemoteDataAccessSQL
{
  public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
  {
    #region SaveReasonCodes Function
    /// <summary>
    /// Replaces the whole reasoncodes table with the contents of oRCL. The DeleteReasonCodes call
    /// and the inserts share one transaction, so an exception before Commit leaves the old rows in
    /// place once the disposed connection rolls the pending transaction back. An empty list commits
    /// an empty table. UpdateUserLastUpdateDateAllUsers runs only after the commit has succeeded.
    /// </summary>
    public override void SaveReasonCodes(ReasonCodeList oRCL)
    { 
      // first delete the reason codes
      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();
        // Every command on this connection must have this transaction assigned until Commit,
        // because SqlClient refuses to execute a command without it while a local transaction is
        // pending.
        SqlTransaction oTrans = oConn.BeginTransaction();

        using (SqlCommand oCommand = new SqlCommand("DeleteReasonCodes", oConn))
        {
          oCommand.CommandType = CommandType.StoredProcedure;
          oCommand.Transaction = oTrans;
          oCommand.ExecuteNonQuery();
        }

        // then insert them again
        using (SqlCommand oCommand = new SqlCommand("SELECT * FROM reasoncodes WHERE 1=0", oConn))
        {
          // 'WHERE 1=0' returns no rows, only the column layout, so Fill below builds an empty
          // ReasonCodes table with the real column names and types for the new rows.
          oCommand.CommandType = CommandType.Text;
          oCommand.Transaction = oTrans;
          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;

          // The builder is never used by name, but it must exist before Update so the adapter can
          // generate the INSERT statements from the select.
          SqlCommandBuilder oCB = new SqlCommandBuilder(oDA);
          oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;

          DataSet dsSave = new DataSet();
          // The DataSet starts empty, so Tables[0] below is always the ReasonCodes table this Fill
          // creates.
          oDA.Fill(dsSave, "ReasonCodes");

          foreach (ReasonCode oRC in oRCL)
          {
            DataRow oRow = dsSave.Tables[0].NewRow();
            oRow["ID"] = oRC.ID;
            oRow["Code"] = oRC.Code;
            oRow["Description"] = oRC.Description;
            // DateTime.MinValue counts as unset: a code with no start date is stored as starting
            // at the save time. For example, StartDate = MinValue and EndDate = 31 March gives
            // StartDate = now and EndDate = 31 March.
            if (oRC.StartDate == DateTime.MinValue)
              oRow["StartDate"] = DateTime.Now;
            else
              oRow["StartDate"] = oRC.StartDate;
            // The same rule applies to the end date: an unset EndDate is saved as the current time
            // rather than left empty.
            if (oRC.EndDate == DateTime.MinValue)
              oRow["EndDate"] = DateTime.Now;
            else
              oRow["EndDate"] = oRC.EndDate;
            oRow["AllowOnCreditMemo"] = oRC.AllowOnCreditMemo;
            oRow["AllowOnReturns"] = oRC.AllowOnReturns;

            oRow["AllowOnOrderEntry"] = oRC.AllowOnOrderEntry;
            oRow["AllowOnService"] = oRC.AllowOnService;

            oRow["DiscountPct"] = oRC.DiscountPct;
            oRow["DiscountType"] = oRC.DiscountType;
            oRow["MfgDateRequired"] = oRC.MfgDateRequired;
            oRow["ReferenceRequired"] = oRC.ReferenceRequired;
            // Both timestamp columns read DateTime.Now separately while the row is built, so they
            // carry the local server-side time of this save, not anything from oRC.
            oRow["LastUpdated"] = DateTime.Now;
            oRow["GLCode"] = oRC.GLCode;
            oRow["FENMEROLastUpdate"] = DateTime.Now;
            oRow["CommentRequired"] = oRC.CommentRequired;

            oRow["IsActive"] = oRC.IsActive;
            oRow["Deleted"] = oRC.Deleted;
            
            // Rows added through Rows.Add are in the Added state, so Update issues exactly one
            // INSERT per reason code in the list.
            dsSave.Tables[0].Rows.Add(oRow);
          }

          oDA.Update(dsSave, "ReasonCodes");
          // Commit comes only after every insert has succeeded; if Update throws, nothing from
          // either the delete or the inserts is kept.
          oTrans.Commit();
        }




        // Update all users as this is a database setting
        using (SqlCommand oCommand = new SqlCommand("UpdateUserLastUpdateDateAllUsers", oConn))
        {
          // No transaction is assigned because the one above is already committed and the
          // connection has no pending transaction.
          oCommand.CommandType = CommandType.StoredProcedure;
          oCommand.ExecuteNonQuery();
        }
      }
    }
    #endregion
    #region GetNextReasonCodeID Function
    /// <summary>
    /// Returns the highest ID in ReasonCodes plus one. With rows 1, 2 and 41 it returns 42; with an
    /// empty table MAX yields NULL, iNextId stays 0 and the result is 1. The number is only
    /// computed here; no row is written.
    /// </summary>
    public override int  GetNextReasonCodeID()
    {
      int iNextId = 0;

      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        using (SqlCommand oCommand = new SqlCommand("SELECT MAX(id) FROM ReasonCodes", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          using (SqlDataReader oReader = oCommand.ExecuteReader())
          {
            // MAX without GROUP BY returns exactly one row, so this loop runs once; the DBNull
            // check covers the empty-table case.
            while (oReader.Read())
            {
              if (oReader[0] != DBNull.Value)
                iNextId = Convert.ToInt32(oReader[0]);
            }
          }
        }
      }

      iNextId++;
      return iNextId;
    }
    #endregion
    
    #region GetResponsibilityCodes( Function
    /// <summary>
    /// Loads every ResponsibilityCodes row into a new list. Columns that are NULL leave the
    /// matching property at its default; an empty table gives an empty list, never null.
    /// </summary>
    public override ResponsibilityCodeList GetResponsibilityCodes()
    {
      ResponsibilityCodeList oRCL = new ResponsibilityCodeList(); 

      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();


        using (SqlCommand oCommand = new SqlCommand("SELECT ResponsibilityCodes.* FROM ResponsibilityCodes",
                                              oConn))
        {
          oCommand.CommandType = CommandType.Text;
          using (SqlDataReader oReader = oCommand.ExecuteReader())
          {
            while (oReader.Read())
            {
              ResponsibilityCode oRC = new ResponsibilityCode();
              // ID is read through ToString and int.Parse, so a NULL ID becomes an empty string
              // and throws FormatException; the column must be non-null.
              oRC.ID = int.Parse(oReader["ID"].ToString());
              if (oReader["Code"] != DBNull.Value)
                oRC.Code = oReader["Code"].ToString();
              if (oReader["Description"] != DBNull.Value)
                oRC.Description = oReader["Description"].ToString();
              if (oReader["StartDate"] != DBNull.Value)
                oRC.StartDate = DateTime.Parse(oReader["StartDate"].ToString());
              if (oReader["EndDate"] != DBNull.Value)
                oRC.EndDate = DateTime.Parse(oReader["EndDate"].ToString());
              // A bit column prints as "True" or "False", which Convert.ToBoolean(string) accepts.
              if (oReader["AllowOnOrderMgmt"] != DBNull.Value)
                oRC.AllowOnOrderMgmt = Convert.ToBoolean(oReader["AllowOnOrderMgmt"].ToString());
              oRCL.Add(oRC);
            }
          }
        }
      }

      return oRCL;
    }
    #endregion
    #region SumOfLineItems Functions
    /// <summary>
    /// Wraps the single type in a one-element list and defers to the list overload, so both paths
    /// send the same parameters.
    /// </summary>
    public override DataSet SumOfLineItems(Guid oQuoteID, Quotation.ChildQuoteTypes eType)
    {

      List<Quotation.ChildQuoteTypes> lstTypes = new List<Quotation.ChildQuoteTypes>(1);
      lstTypes.Add(eType);

      return this.SumOfLineItems(oQuoteID, lstTypes);

    }

    public override DataSet SumOfLineItems(Guid oQuoteID, List<Quotation.ChildQuoteTypes> TypesList)
    {
      DataSet oDS = new DataSet();

      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();


        using (SqlCommand oCommand = new SqlCommand("dbo.GetSumOfLineItems", oConn))
        {
          oCommand.CommandType = CommandType.StoredProcedure;
          oCommand.Parameters.AddWithValue("@QuoteID", oQuoteID);
          if (TypesList.Contains(Quotation.ChildQuoteTypes.Returns))
            oCommand.Parameters.AddWithValue("@IncludeReturns", 1);
          if (TypesList.Contains(Quotation.ChildQuoteTypes.PC))
            oCommand.Parameters.AddWithValue("@IncludeContractAdjustments", 1);
          if (TypesList.Contains(Quotation.ChildQuoteTypes.CreditMemo))
            oCommand.Parameters.AddWithValue("@IncludeCredits", 1);

          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          oDA.Fill(oDS);
        }
      }

      return oDS;
    }
    #endregion

    #region QuoteChildCountByChildType Function
    /// <summary>
    /// Counts links in QuotesToQuotes whose parent is oQuoteID and whose child type equals the
    /// enum's integer value, counting only children that still exist in Quotes because of the inner
    /// join.
    /// </summary>
    public override int QuoteChildCountByChildType(Guid oQuoteID, Quotation.ChildQuoteTypes eType)
    {
      string sSql;

      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        sSql = "SELECT Count(*) FROM Quotes ";
        sSql += " INNER JOIN QuotesToQuotes on QuoteID = ChildQuoteID ";
        sSql += " WHERE ChildType = @ChildType AND ParentQuoteID = @ParentQuoteID";

        using (SqlCommand oCommand = new SqlCommand(sSql, oConn))
        {
          oCommand.Parameters.AddWithValue("@ChildType", (int)eType);
          oCommand.Parameters.AddWithValue("@ParentQuoteID", oQuoteID);
          using (SqlDataReader oReader = oCommand.ExecuteReader())
          {
            // COUNT(*) always yields one non-null int row, so the 0 branch is only a guard;
            // GetInt32 matches the int that COUNT returns.
            if (oReader.Read() && !oReader.IsDBNull(0))
            {
              return oReader.GetInt32(0);
            }
            else
            {
              return 0;
            }
          }
        }
      }
    }
    #endregion

    #region GetAllInstallers Function
    public override InstallerList GetAllInstallers()
    {
      // No connection is opened here; the call is passed straight to
      // m_oResourceSchedulingDataAccess.
      return m_oResourceSchedulingDataAccess.GetAllInstallers();
    }

    #endregion

    #region GetInstallerClientList Function
    /// <summary>
    /// Returns a DataSet with one table named "ClientsToInstallers", one row per client linked to
    /// the installer, carrying the link's charges and type plus the client's name and
    /// IntegrationID. An unknown installer gives an empty table.
    /// </summary>
    public override DataSet GetInstallerClientList(Guid InstallerID)
    {
      DataSet ds;

      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        // WITH (NOLOCK) lets the read of the link table proceed without waiting on other
        // transactions' locks, so it may include rows that are not yet committed.
        using (SqlCommand oCommand = new SqlCommand("select C.ClientName, C.IntegrationID, CTI.Charge, CTI.CustomerCharge, CTI.ClientID, CTI.ManufacturerCharge, "
          + "CTI.InstallerType from ClientsToInstallers CTI WITH (NOLOCK) INNER JOIN Clients C ON CTI.ClientID = C.ClientID "
          + "where InstallerID = @InstallerID", oConn))
        {
          oCommand.Parameters.AddWithValue("@InstallerID", InstallerID);
          // CommandTimeOut applies only where it is set explicitly; commands that leave it unset
          // keep the SqlClient default of 30 seconds.
          oCommand.CommandTimeout = CommandTimeOut;
          oCommand.CommandType = CommandType.Text;
          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          ds = new DataSet();
          oDA.Fill(ds, "ClientsToInstallers");
        }
      }

      return ds;
    }

    /// <summary>
    /// Collects the ClientID column from the GetAllClientInstallersClientIDs procedure, skipping
    /// NULLs and keeping duplicates in the order returned. The (Guid) cast requires a
    /// uniqueidentifier column.
    /// </summary>
    public override List<Guid> GetAllClientInstallersClientIDs()
    {
      List<Guid> arrClientInstallerIDs = new List<Guid>();

      using (var oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        using (SqlCommand oCommand = new SqlCommand("GetAllClientInstallersClientIDs", oConn))
        {
          oCommand.CommandType = CommandType.StoredProcedure;
          oCommand.CommandTimeout = CommandTimeOut;


          using (SqlDataReader oReader = oCommand.ExecuteReader())
          {
            while (oReader.Read())
            {
              if (oReader["ClientID"] != DBNull.Value)
              {
                arrClientInstallerIDs.Add((Guid)oReader["ClientID"]);
              }
            }
          }
        }
      }

      return arrClientInstallerIDs;
    }

    // Checks whether a client is associated with an installer.
    public override bool GetWhetherClientAssociatedWithInstaller(Guid gClientID)
    {
      // Starts false so an empty Guid returns false without any database call.
      bool clientFound = false;
     
      if (gClientID != Guid.Empty)
      {
        using (SqlConnection oConn = new SqlConnection())
        {
          oConn.ConnectionString = sDataBaseLocation;
          oConn.Open();

          // SELECT TOP 1 1 returns at most one row, so Read() is true exactly when at least one
          // ClientsToInstallers row exists for the client.
          using (SqlCommand oCommand =
            new SqlCommand("SELECT TOP 1 1 FROM ClientsToInstallers WHERE ClientID = @ClientID", oConn))
          {
            var oParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            oParam.Value = gClientID;

            oCommand.Parameters.Add(oParam);
            oCommand.CommandTimeout = CommandTimeOut;
            oCommand.CommandType = CommandType.Text;

            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
              clientFound = oReader.Read();
            }
          }
        }
      }
     
      return clientFound;
    }

    /// <summary>
    /// Builds one ClientInstallers per link row of the client; NULL charges become 0 and a NULL
    /// InstallerType becomes 0. An empty Guid or a client with no links yields an empty list, never
    /// null.
    /// </summary>
    public override ClientInstallersList GetInstallerClientCharges(Guid gClientID)
    {
      ClientInstallersList oCIL = new ClientInstallersList();
      ClientInstallers oCI = null;
      if (gClientID != Guid.Empty)
      {
        using (SqlConnection oConn = new SqlConnection())
        {
          oConn.ConnectionString = sDataBaseLocation;
          oConn.Open();

          using (SqlCommand oCommand =
            new SqlCommand("select CTI.* from ClientsToInstallers CTI " +
                           " WHERE CTI.ClientID = @ClientID", oConn))
          {
            oCommand.Parameters.AddWithValue("@ClientID", gClientID);
            oCommand.CommandTimeout = CommandTimeOut;
            oCommand.CommandType = CommandType.Text;
            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
              while (oReader.Read())
              {
                // A new instance each pass keeps every list entry separate even though the
                // variable is declared outside the loop.
                oCI = new ClientInstallers();
                oCI.ClientID = gClientID;
                oCI.InstallerID = (Guid)oReader["InstallerID"];
                if (oReader["Charge"] != DBNull.Value)
                  oCI.Charge = Convert.ToDouble(oReader["Charge"]);
                else
                  oCI.Charge = 0;
                if (oReader["CustomerCharge"] != DBNull.Value)
                  oCI.CustomerCharge = Convert.ToDouble(oReader["CustomerCharge"]);
                else
                  oCI.CustomerCharge = 0;
                if (oReader["ManufacturerCharge"] != DBNull.Value)
                  oCI.ManufacturerCharge = Convert.ToDouble(oReader["ManufacturerCharge"]);
                else
                  oCI.ManufacturerCharge = 0;
                // The stored value is parsed as a short and cast to InstallationLineType, so a
                // stored 2 becomes (InstallationLineType)2 whether or not that value is named in
                // the enum.
                if (oReader["InstallerType"] != DBNull.Value)
                  oCI.InstallerType = (InstallationLineType)short.Parse(oReader["InstallerType"].ToString());
                else
                  oCI.InstallerType = 0;
                oCIL.Add(oCI);
              }
            }
          }
        }
      }

      return oCIL;
    }
    #endregion

    #region SaveInstaller Function
    /// <summary>
    /// Upserts one installer keyed by InstallerToSave.ID. If the select finds the row, its fields
    /// are overwritten and Update sends an UPDATE; otherwise a new row is added and Update sends an
    /// INSERT. The InstallerID of an existing row is never changed. No transaction is used; it is a
    /// single statement.
    /// </summary>
    public override void SaveInstaller(Installer InstallerToSave)
    {
      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        using (SqlCommand oCommand = new SqlCommand("select * from Installers where InstallerID = @InstallerID", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Parameters.AddWithValue("@InstallerID", InstallerToSave.ID);
          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          // AddWithKey loads the table's key and constraint information along with the row during
          // Fill.
          oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
          SqlCommandBuilder oCB = new SqlCommandBuilder(oDA);
          DataSet ds = new DataSet();
          oDA.Fill(ds, "Installers");

          // InstallerID selects at most one row in practice, so only Rows[0] is edited when a
          // match exists.
          if (ds.Tables[0].Rows.Count > 0)
          {
            ds.Tables[0].Rows[0]["InstallerName"] = InstallerToSave.Name;
            ds.Tables[0].Rows[0]["Address1"] = InstallerToSave.Address1;
            ds.Tables[0].Rows[0]["Address2"] = InstallerToSave.Address2;
            ds.Tables[0].Rows[0]["City"] = InstallerToSave.City;
            ds.Tables[0].Rows[0]["State"] = InstallerToSave.State;
            ds.Tables[0].Rows[0]["Zip"] = InstallerToSave.Zip;
            ds.Tables[0].Rows[0]["Phone"] = InstallerToSave.Phone;
            ds.Tables[0].Rows[0]["Fax"] = InstallerToSave.Fax;
            ds.Tables[0].Rows[0]["Email"] = InstallerToSave.Email;
          }
          else  // New
          {
            DataRow dr = ds.Tables[0].NewRow();
            dr["InstallerID"] = InstallerToSave.ID;
            dr["InstallerName"] = InstallerToSave.Name;
            dr["Address1"] = InstallerToSave.Address1;
            dr["Address2"] = InstallerToSave.Address2;
            dr["City"] = InstallerToSave.City;
            dr["State"] = InstallerToSave.State;
            dr["Zip"] = InstallerToSave.Zip;
            dr["Phone"] = InstallerToSave.Phone;
            dr["Fax"] = InstallerToSave.Fax;
            dr["Email"] = InstallerToSave.Email;
            ds.Tables[0].Rows.Add(dr);
          }
          oDA.Update(ds, "Installers");
        }
      }
    }
    #endregion

    #region SaveClientsToInstallers Function
    /// <summary>
    /// Replaces all of an installer's client links with the rows of dsSaveData.Tables[0], which
    /// must contain ClientID, Charge, CustomerCharge, ManufacturerCharge and InstallerType columns.
    /// InstallerID always comes from the argument, never from the source rows. A null dsSaveData
    /// deletes every link and inserts nothing. The delete and inserts share a transaction, and
    /// UpdateUsersLastServerUpdate runs on the same connection after the commit.
    /// </summary>
    public override void SaveClientsToInstallers(Guid InstallerID, DataSet dsSaveData)
    {
      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        // The delete, the schema fill and the inserts must all carry this transaction, or
        // SqlClient rejects the commands while it is pending.
        SqlTransaction oTrans = oConn.BeginTransaction();

        // Delete first
        using (SqlCommand oCommand = new SqlCommand("delete from ClientsToInstallers where InstallerID = @InstallerID", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Transaction = oTrans;
          oCommand.Parameters.AddWithValue("@InstallerID", InstallerID);
          oCommand.ExecuteNonQuery();
        }

        // Then add records back in
        using (SqlCommand oCommand = new SqlCommand("select * from ClientsToInstallers where 1 = 0", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Transaction = oTrans;
          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
          SqlCommandBuilder oCB = new SqlCommandBuilder(oDA);
          DataSet ds = new DataSet();
          oDA.Fill(ds, "ClientsToInstallers");

          if (dsSaveData != null)
          {
            for (int i = 0; i < dsSaveData.Tables[0].Rows.Count; i++)
            {
              // Tables["ClientsToInstallers"] and Tables[0] below are the same table, the only one
              // the Fill created.
              DataRow dr = ds.Tables["ClientsToInstallers"].NewRow();
              dr["ClientID"] = dsSaveData.Tables[0].Rows[i]["ClientID"];
              dr["InstallerID"] = InstallerID;
              dr["Charge"] = dsSaveData.Tables[0].Rows[i]["Charge"];
              dr["CustomerCharge"] = dsSaveData.Tables[0].Rows[i]["CustomerCharge"];
              dr["ManufacturerCharge"] = dsSaveData.Tables[0].Rows[i]["ManufacturerCharge"];
              dr["InstallerType"] = dsSaveData.Tables[0].Rows[i]["InstallerType"];
              ds.Tables[0].Rows.Add(dr);
            }
          }
          oDA.Update(ds, "ClientsToInstallers");
          oTrans.Commit();
        }

        // Runs after Commit, with no transaction pending on the connection.
        UpdateUsersLastServerUpdate(oConn, true);
      }

    }
    #endregion

    #region DeleteInstaller Function
    /// <summary>
    /// Deletes the installer's client links first, then the installer row. The two statements run
    /// without a transaction, so each one commits on its own when it executes.
    /// </summary>
    public override void DeleteInstaller(Guid InstallerID)
    {
      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        using (SqlCommand oCommand = new SqlCommand("delete from ClientsToInstallers where InstallerID = @InstallerID", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Parameters.AddWithValue("@InstallerID", InstallerID);
          oCommand.ExecuteNonQuery();
        }

        using (SqlCommand oCommand = new SqlCommand("delete from Installers where InstallerID = @InstallerID", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Parameters.AddWithValue("@InstallerID", InstallerID);
          oCommand.ExecuteNonQuery();
        }
      }

    }
    #endregion

    #region GetClientInstallation Function
    /// <summary>
    /// Returns the client's Installation value as an int. An empty Guid, an unknown client or a
    /// NULL value all return 0; if several rows matched, the last non-null one would win.
    /// </summary>
    public override int GetClientInstallation(Guid ClientID)
    {
      int InstallationMethod = 0;
      if (ClientID != Guid.Empty)
      {
        using (SqlConnection oConn = new SqlConnection())
        {
          oConn.ConnectionString = sDataBaseLocation;
          oConn.Open();

          using (SqlCommand oCommand =
            new SqlCommand("Select Installation from Clients where ClientID = @ClientID", oConn))
          {
            var oParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            oParam.Value = ClientID;

            oCommand.Parameters.Add(oParam);
            oCommand.CommandTimeout = CommandTimeOut;
            oCommand.CommandType = CommandType.Text;
            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
              while (oReader.Read())
              {
                if (oReader["Installation"] != DBNull.Value)
                  InstallationMethod = Convert.ToInt32(oReader["Installation"]);
              }
            }
          }
        }
      }
      return InstallationMethod;
    }
    #endregion

    /// <summary>
    /// Always returns an object with ClientID set; the three integration strings are filled only
    /// from the first row and only when non-null, otherwise they keep their defaults.
    /// GetSqlConnection must hand back an open connection, since ExecuteReader is called without
    /// opening it here.
    /// </summary>
    public override ClientOrderIntegrationData GetClientOrderIntegrationData(Guid clientID)
    {
      ClientOrderIntegrationData retVal = new ClientOrderIntegrationData();
      retVal.ClientID = clientID;
      using (SqlConnection oConn = this.GetSqlConnection())
      {
        SqlCommand cmd = new SqlCommand("GetClientOrderIntegrationData", oConn);
        cmd.CommandType = CommandType.StoredProcedure;
        cmd.Parameters.AddWithValue("@ClientID", clientID);
        using (SqlDataReader sqlReader = cmd.ExecuteReader())
        {
          if (sqlReader.Read())
          {
            if (sqlReader["OrderIntegrationAssembly"] != DBNull.Value)
            {
              // The direct string cast requires these columns to be character types; another type
              // would throw InvalidCastException.
              retVal.OrderIntegrationAssembly = (string)sqlReader["OrderIntegrationAssembly"];
            }
            if (sqlReader["OrderIntegrationClass"] != DBNull.Value)
            {
              retVal.OrderIntegrationClass = (string)sqlReader["OrderIntegrationClass"];
            }
            if (sqlReader["OrderIntegrationCaption"] != DBNull.Value)
            {
              retVal.OrderIntegrationCaption = (string)sqlReader["OrderIntegrationCaption"];
            }
          }
        }
      }
      return retVal;
    }


    #region GetDataSetFromQuery Function
    /// <summary>
    /// Treats the text as a SQL statement by delegating with CommandType.Text.
    /// </summary>
    public override DataSet GetDataSetFromQuery(string SqlQuery)
    {
      return this.GetDataSetFromQuery(SqlQuery, CommandType.Text);
    }

    /// <summary>
    /// Runs SqlQuery exactly as given, as text or a procedure name depending on eType, and returns
    /// the results in a new DataSet. The first result set lands in a table named "CustomQuery";
    /// further result sets become "CustomQuery1", "CustomQuery2" and so on, as DataAdapter.Fill
    /// names them.
    /// </summary>
    public override DataSet GetDataSetFromQuery(string SqlQuery, CommandType eType)
    {
      DataSet dsQueryData = new DataSet();
      using (SqlConnection oConn = new SqlConnection(this.sDataBaseLocation))
      {
        oConn.Open();

        using (SqlCommand oCommand = new SqlCommand(SqlQuery, oConn))
        {
          oCommand.CommandType = eType;
          oCommand.CommandTimeout = CommandTimeOut;

          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          oDA.Fill(dsQueryData, "CustomQuery");
        }
      }
      return dsQueryData;
    }
    #endregion
    #region GetDataSetFromLicensedProcedure Function
    public override DataSet GetDataSetFromLicensedProcedure(string procedure, int iLicenseID)
    {
      DataSet dsQueryData = new DataSet();
      using (SqlConnection oConn = new SqlConnection(this.sDataBaseLocation))
      {
        oConn.Open();

        using (SqlCommand oCommand = new SqlCommand(procedure, oConn))
        {
          oCommand.CommandType = CommandType.StoredProcedure;
          oCommand.Parameters.AddWithValue("@LicenseID", iLicenseID);

          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          oDA.Fill(dsQueryData, "CustomQuery");
        }
      }
      return dsQueryData;
    }
    #endregion
    
    #region GetClientsLockup Function
    /// <summary>
    /// Returns null when the client has no ClientsLockup row. If several rows exist, each
    /// overwrites oCL and the last one read is returned. NULL Lockup and Cost become 0, and a NULL
    /// ExpirationDate becomes DateTime.MinValue.
    /// </summary>
    public override ClientsLockup GetClientsLockup(Guid gClientID)
    {
      ClientsLockup oCL = null;
      using (SqlConnection oConn = new SqlConnection())
       {
         oConn.ConnectionString = sDataBaseLocation;
         oConn.Open();

         using (SqlCommand oCommand = new SqlCommand("select CL.* from ClientsLockup CL " +
            " WHERE CL.ClientID = @ClientID", oConn))
        {
          oCommand.Parameters.AddWithValue("@ClientID", gClientID);
          oCommand.CommandTimeout = CommandTimeOut;
          oCommand.CommandType = CommandType.Text;
          using (SqlDataReader oReader = oCommand.ExecuteReader())
          {
            while (oReader.Read())
            {
              oCL = new ClientsLockup();
              oCL.ClientID = gClientID;
              if (oReader["Lockup"] != DBNull.Value)
                oCL.Lockup = (Lockup)Convert.ToInt32(oReader["Lockup"]);
              else
                oCL.Lockup = 0;

              if (oReader["Cost"] != DBNull.Value)
                oCL.Cost = Convert.ToDouble(oReader["Cost"]);
              else
                oCL.Cost = 0;

              if (oReader["ExpirationDate"] != DBNull.Value)
                oCL.ExpirationDate = Convert.ToDateTime(oReader["ExpirationDate"]);
              else
                oCL.ExpirationDate = DateTime.MinValue;
            }
          }
        }
      }

      return oCL;
    }
    #endregion

    #region SaveClientsLockup Function
    /// <summary>
    /// Replaces the client's lockup settings with exactly one row built from oCL, in a single
    /// transaction. oCL must be non-null; otherwise the first access throws after the transaction
    /// has begun, and the disposed connection rolls it back.
    /// </summary>
    public override void SaveClientsLockup(ClientsLockup oCL)
    {
      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        SqlTransaction oTrans = oConn.BeginTransaction();

        // Delete first
        using (SqlCommand oCommand = new SqlCommand("delete from ClientsLockup where ClientID = @ClientID", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Transaction = oTrans;
          oCommand.Parameters.AddWithValue("@ClientID", oCL.ClientID);
          oCommand.ExecuteNonQuery();
        }

        // Then add backes in
        using (SqlCommand oCommand = new SqlCommand("select * from ClientsLockup where 1 = 0", oConn))
        {
          oCommand.CommandType = CommandType.Text;
          oCommand.Transaction = oTrans;
          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
          SqlCommandBuilder oCB = new SqlCommandBuilder(oDA);
          DataSet ds = new DataSet();
          oDA.Fill(ds, "ClientsLockup");

          // ClientID, Cost and ExpirationDate are assigned as strings, and the DataColumn converts
          // them to the column types that Fill loaded from the table schema.
          DataRow dr = ds.Tables["ClientsLockup"].NewRow();
          dr["ClientID"] = oCL.ClientID.ToString();
          // Convert.ToByte on the enum accepts only values from 0 to 255; anything outside that
          // range throws OverflowException before Update runs.
          dr["Lockup"] = Convert.ToByte(oCL.Lockup);
          dr["Cost"] = oCL.Cost.ToString();
          dr["ExpirationDate"] = oCL.ExpirationDate.ToString();
          ds.Tables[0].Rows.Add(dr);
          oDA.Update(ds, "ClientsLockup");
          oTrans.Commit();
        }
      }
    }
    #endregion

    #region GetAllValidClientsLockup Function
    /// <summary>
    /// Returns lockup rows, with client name and IntegrationID, for clients that have at least one
    /// service order whose Ordered value is not 1. Rows with Ordered NULL do not qualify, because
    /// NULL &lt;&gt; 1 is not true. DISTINCT collapses the duplicates that several qualifying
    /// orders would produce; results are sorted by ClientName in a table named "ClientLockups".
    /// </summary>
    public override DataSet GetAllValidClientsLockup()
    {
      DataSet dsAllValidClientsLockup;
      using (SqlConnection oConn = new SqlConnection())
      {
        oConn.ConnectionString = sDataBaseLocation;
        oConn.Open();

        using (SqlCommand oCommand =
          new SqlCommand("select DISTINCT CL.*, C.ClientName, C.IntegrationID from ClientsLockup CL WITH (NOLOCK)" +
            " INNER JOIN (Clients C WITH (NOLOCK) INNER JOIN ServiceOrders SO ON (C.ClientID = SO.ClientID AND SO.Ordered <> 1))" +
            " ON CL.ClientID = C.ClientID" +
            " ORDER BY ClientName", oConn))
        {
          oCommand.CommandTimeout = CommandTimeOut;
          oCommand.CommandType = CommandType.Text;
          SqlDataAdapter oDA = new SqlDataAdapter(oCommand);
          dsAllValidClientsLockup = new DataSet();
          oDA.Fill(dsAllValidClientsLockup, "ClientLockups");
        }
      }
      return dsAllValidClientsLockup;
    }
    #endregion
  }
}
