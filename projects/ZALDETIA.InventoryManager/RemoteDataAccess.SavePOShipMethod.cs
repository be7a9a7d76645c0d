/*
 * Saves and deletes purchase-order ship methods, checks a proposed container parent for cycles,
 * and loads container and tool-assembly lists. Each data method tests
 * m_oSchedulerConfig.UseFENMEROSchema on every call. When it is set, the method opens its own
 * connection through GetFENMEROConn, calls a stored procedure whose parameters are added by
 * CreateParams and timed by SetCommandTimeout, and closes the connection in finally. Otherwise it
 * builds SQL text and runs it through the shared m_oConn, ExecuteRecord or ExecuteNonQuery. Public
 * entry points take IDs as strings and convert them to int or Guid before calling a private
 * overload of the same name.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using Microsoft.Win32;

using ZALDETIA.Errorhandler;
using TormeVex;
using ZALDETIA.SchedulerNET;
using TormeVex.Scheduling;
using System.Reflection;

namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Declares variables for connection description, source for
	/// updates and the source types for connecting to SQL
	/// database. Includes all public functions to be able to access
	/// SQL data.
	/// Creation Date: 7/17/2003.
	/// </summary>
	public partial class RemoteDataAccess
	{
		#region Purchasing Module
        /// <summary>
        /// Returns true only when the insert or update finished. In the FENMERO branch the
        /// ShipMethodID that the procedure returns is written back into oPOShipMethod.
        /// </summary>
        public bool SavePOShipMethod(
             POShipMethod oPOShipMethod)
        {
            // Locking the instance stops two saves on the same object from interleaving on the
            // shared m_oConn opened by OpenConnection below.
            lock (this)
            {
                bool bSave = false;
                string sSql = string.Empty;

                bool bNew = false;
                SqlCommand oCommand = null;
                SqlDataAdapter oSQLAdapter = null;
                SqlCommandBuilder oSQLBuilder = null;
                DataSet oDSSQL = null;
                DataRow oRow = null;

                #region FENMEROSchema

                // This branch always returns at its end, so the adapter-based code below runs only
                // for the other schema.
                if (this.m_oSchedulerConfig.UseFENMEROSchema)
                {
                    SqlConnection fenmeroConn = null;
                    SqlCommand sqlComm = null;
                    try
                    {
                        fenmeroConn = this.GetFENMEROConn();

                        sqlComm = new SqlCommand("SavePOShipMethod", fenmeroConn);
                        sqlComm.CommandType = CommandType.StoredProcedure;
                        
                        // The ID must be text that parses as an integer, for example "12". Any
                        // other text throws inside the try, so the error dialog shows it and the
                        // method returns false.
                        CreateParams(
                            ref sqlComm,
                            "@ShipMethodID",
                            SqlDbType.Int,
                            Convert.ToInt32(oPOShipMethod.ShipMethodID));

                        CreateParams(
                            ref sqlComm,
                            "@Name",
                            SqlDbType.VarChar,
                            oPOShipMethod.Name);

                        SetCommandTimeout(ref sqlComm);

                        // The procedure's first column of its first row becomes the object's ID.
                        // For a new ship method this is how the caller learns the key that the
                        // database assigned.
                        oPOShipMethod.ShipMethodID = Convert.ToString(sqlComm.ExecuteScalar());

                        bSave = true;
                    }
                    catch (Exception oException)
                    {
                        // Errors are shown to the user and not rethrown, so the caller sees only
                        // the false result.
                        ErrorHandler oErrorHandler = new ErrorHandler(oException);
                        oErrorHandler.ShowDialog();
                        oErrorHandler.Dispose();
                    }
                    finally
                    {
                        if (fenmeroConn != null)
                        {
                            fenmeroConn.Close();
                            fenmeroConn.Dispose();
                        }
                    }
                    return bSave;
                }

                #endregion FENMEROSchema

                try
                {
                    // OpenConnection must run before the command is built, because the command is
                    // bound to m_oConn. The finally block pairs it with CloseConnection.
                    OpenConnection();
                    sSql = "SELECT * FROM POShipMethod WHERE ShipMethodID = @ShipMethodID";
                    oCommand = new SqlCommand(sSql, m_oConn);
                    // The ID goes in as a string parameter, so one text value covers both the
                    // lookup and the later insert or update.
                    oCommand.Parameters.AddWithValue("@ShipMethodID", oPOShipMethod.ShipMethodID.ToString());
                    oCommand.CommandTimeout = this.CommandTimeOut;
                    oSQLAdapter = new SqlDataAdapter(oCommand);
                    // The command builder derives the INSERT and UPDATE commands from this SELECT.
                    // It must be created before Update is called, and the selected columns must
                    // include the table's key for the update case.
                    oSQLBuilder = new SqlCommandBuilder(oSQLAdapter);
                    oDSSQL = new DataSet();
                    // "Items" is only the DataTable's name inside the DataSet. The database table
                    // is still POShipMethod.
                    oSQLAdapter.Fill(oDSSQL, "Items");
                    //Check if exists
                    if (oDSSQL.Tables["Items"].Rows.Count > 0)
                    {
                        // An existing row is edited in place, so Update sends an UPDATE. A new row
                        // goes through Rows.Add and is sent as an INSERT.
                        oRow = oDSSQL.Tables["Items"].Rows[0];
                        bNew = false;
                    }
                    else
                    {
                        oRow = oDSSQL.Tables["Items"].NewRow();
                        bNew = true;
                    }

                    // The ID is written even on an existing row. This keeps the same code path for
                    // both cases, and it leaves the value unchanged because the row was found by
                    // that ID.
                    oRow["ShipMethodID"] = oPOShipMethod.ShipMethodID;
                    oRow["Name"] = oPOShipMethod.Name;

                    // A row from NewRow is detached until it is added. Without this line Update
                    // would send nothing for a new ship method.
                    if (bNew) oDSSQL.Tables["Items"].Rows.Add(oRow);

                    oSQLAdapter.Update(oDSSQL, "Items");
                    bSave = true;
                }
                catch { }
                finally
                {
                    if (oSQLAdapter != null)
                    {
                        oSQLAdapter.Dispose();
                        oSQLAdapter = null;
                    }
                    if (oCommand != null)
                    {
                        oCommand.Dispose();
                        oCommand = null;
                    }
                    if (oSQLBuilder != null)
                    {
                        oSQLBuilder.Dispose();
                        oSQLBuilder = null;
                    }
                    // The connection is closed even when the save failed, so the next call to
                    // OpenConnection starts from a closed state.
                    CloseConnection();
                }

                // The empty catch above swallows every exception without a message. Any failure in
                // this branch therefore reaches the caller only as false.
                return bSave;
            }
        }

        /// <summary>
        /// This method takes no lock, unlike SavePOShipMethod. The FENMERO branch reports success
        /// from the procedure's row count, and the other branch returns whatever
        /// this.ExecuteNonQuery returns.
        /// </summary>
        public bool DeletePOShipMethod(
             POShipMethod oPOShipMethod)
        {
            if (this.m_oSchedulerConfig.UseFENMEROSchema)
            {
                bool bRes = false;
                SqlConnection fenmeroConn = null;
                SqlCommand sqlComm = null;
                try
                {
                    fenmeroConn = this.GetFENMEROConn();

                    sqlComm = new SqlCommand("DeletePOShipMethod", fenmeroConn);
                    sqlComm.CommandType = CommandType.StoredProcedure;

                    CreateParams(
                        ref sqlComm,
                        "@ShipMethodID",
                        SqlDbType.Int,
                        Convert.ToInt32(oPOShipMethod.ShipMethodID));

                    SetCommandTimeout(ref sqlComm);

                    // The affected-row count converts to true for any nonzero value. For example,
                    // 1 gives true and 0 gives false, and a -1 count, which ADO.NET returns when
                    // no row count is reported, also gives true.
                    bRes = Convert.ToBoolean(sqlComm.ExecuteNonQuery());
                }
                catch (Exception oException)
                {
                    ErrorHandler oErrorHandler = new ErrorHandler(oException);
                    oErrorHandler.ShowDialog();
                    oErrorHandler.Dispose();
                }
                finally
                {
                    if (fenmeroConn != null)
                    {
                        fenmeroConn.Close();
                        fenmeroConn.Dispose();
                    }
                }
                return bRes;
            }
            else
            {
                // Each single quote in the ID is doubled so that the ID stays inside the string
                // literal. For example, a'b becomes 'a''b'.
                string sSql = "Delete FROM POShipMethod WHERE ShipMethodID = '" + oPOShipMethod.ShipMethodID.ToString().Replace("'", "''") + "'";
                return this.ExecuteNonQuery(this.m_sConnectionString, sSql);
            }
        }
		#endregion

		#region Set Container Methods

		/// <summary>
		/// This function checks for a circular reference.
		/// </summary>
		/// <param name="oContainer"></param>
		/// <param name="oParent"></param>
		/// <returns></returns>
		private bool CheckCircular(Container oContainer, Container oParent)
		{
			// m_alContainer and m_alParent are used as parallel lists: the entry at index i of
			// m_alParent is the parent ID of the container at index i of m_alContainer. With no
			// container list the method reports no cycle.
			bool bCircular = false;
			if(this.m_alContainer != null)
			{
				// The result starts as true, and only a walk that leaves the list clears it. A
				// walk that never escapes therefore counts as a cycle.
				bCircular = true;
				// A container that is not in the list has no recorded chain, so it is reported as
				// not circular and the list is left unchanged.
				int iIndex = m_alContainer.IndexOf(oContainer.ContainerID);	
				if(iIndex != -1)
				{
					int iGrandParentIndex = iIndex; 

					// This writes the proposed parent into the shared m_alParent list. The change
					// stays after the method returns only when no cycle is found.
					int iOrigIndex = iIndex;
					// RemoveAt followed by Insert at the same index replaces the parent entry and
					// keeps both lists aligned.
					object oOldParent = m_alParent[iIndex];
					m_alParent.RemoveAt(iIndex);
					m_alParent.Insert(iGrandParentIndex, oParent.ContainerID);

					// Count steps are enough. An acyclic chain through all Count entries finds a
					// parent outside the list on the last step. Example: containers [A,B] with
					// parents [X,A]. Setting A's parent to B walks A→B→A for two steps without
					// escaping, so it is circular. Setting B's parent to X finds X missing on the
					// first step, so it is not circular.
					for (int j = 0; j < m_alContainer.Count;j++)
					{
						// Each step moves up one level: it looks up where the current container's
						// parent sits in the container list and continues from that index.
						iIndex = m_alContainer.IndexOf(m_alParent[iGrandParentIndex]);
						iGrandParentIndex = iIndex;	
						
						// A parent that is not among the containers ends the chain. A container
						// made its own parent never gets here, so it is reported as circular.
						if(iIndex == -1)
						{
							bCircular = false;
							break;
						}
					}
					// Only a rejected parent is rolled back. An accepted parent stays in
					// m_alParent for later checks.
					if (bCircular)
					{
						m_alParent[iOrigIndex] = oOldParent;
					}
				}
				else
				{
					bCircular = false;
				}
			}
			return bCircular;
		}

		#endregion Set Container Methods

		#region Get Container Methods

		/// <summary>
		/// This function select all containers with Quantity's.
		/// </summary>
		/// <param name="pContainerList">List to be filled with containers.</param>
		/// <param name="itemID">ID of the item containers are linked to.</param>
		public void GetAllContainersToItems(ref ContainerList pContainerList, string itemID)
		{
			// The ID arrives as a string for both schemas. The FENMERO schema needs an integer and the
			// other needs a GUID. A malformed value throws here, before any error dialog is shown,
			// so the exception reaches the caller.
			if (this.m_oSchedulerConfig.UseFENMEROSchema)
			{
				// Exceptions in the FENMERO branch are shown in a dialog and not rethrown. The list
				// then keeps whatever rows were added before the failure.
				this.GetAllContainersToItems(ref pContainerList, Convert.ToInt32(itemID));
			}
			else
			{
				// The Guid overload has no try/catch, so any error while querying or reading its
				// rows reaches the caller directly.
				this.GetAllContainersToItems(ref pContainerList, new Guid(itemID));
			}
		}

		/// <summary>
		/// The list is appended to and never cleared, so rows add to whatever the caller passed in.
		/// A failure part-way keeps the containers already added.
		/// </summary>
		private void GetAllContainersToItems(ref ContainerList pContainerList, int itemID)
		{
			DataTable oRecord = null;

			SqlConnection fenmeroConn = null;
			SqlCommand sqlComm = null;
			SqlDataAdapter sqlAdapter = null;

			try
			{
				fenmeroConn = this.GetFENMEROConn();

				oRecord = new DataTable();

				sqlComm = new SqlCommand("GetAllContainersToItems", fenmeroConn);
				sqlComm.CommandType = CommandType.StoredProcedure;
				this.CreateParams(ref sqlComm, "@ItemMasterID", SqlDbType.Int, itemID);
				this.SetCommandTimeout(ref sqlComm);
				sqlAdapter = new SqlDataAdapter(sqlComm);


				sqlAdapter.Fill(oRecord);
				
				foreach(DataRow oDR in oRecord.Rows)
				{
					Container oContainer = new Container(this.m_oSchedulerConfig);
					oContainer.ContainerID = Convert.ToString(oDR["ContainerID"]);
					oContainer.ContainerCode = oDR["ContainerCode"].ToString();

					// Null IDs become the Guid.Empty text in both schemas, so callers can test one
					// "none" value. GetAllContainers turns that same text back into 0 for this
					// schema.
					if(oDR["ContainerType"] != DBNull.Value)
						oContainer.ContainerTypeID = Convert.ToString(oDR["ContainerType"]);
					else
						oContainer.ContainerTypeID = Guid.Empty.ToString();

					if(oDR["LocationID"] != DBNull.Value)
						oContainer.LocationID = Convert.ToString(oDR["LocationID"]);
					else
						oContainer.LocationID = Guid.Empty.ToString();

					if(oDR["Description"] != DBNull.Value)
						oContainer.Description = oDR["Description"].ToString();
					else
						oContainer.Description = "";

					// IsActive has no null check. A DBNull value makes Convert.ToBoolean throw,
					// which ends the loop and shows the dialog.
					oContainer.IsActive = Convert.ToBoolean(oDR["IsActive"]);

					if(oDR["DateCreated"] != DBNull.Value)
						oContainer.DateCreated = Convert.ToDateTime(oDR["DateCreated"]);
					else
						oContainer.DateCreated = System.DateTime.Today;

					if(oDR["ParentContainerID"] != DBNull.Value)
						oContainer.ParentID = Convert.ToString(oDR["ParentContainerID"]);
					else
						oContainer.ParentID = Guid.Empty.ToString();

					if(oDR["Name"] != DBNull.Value)
						oContainer.BranchName = oDR["Name"].ToString();
					else
						oContainer.BranchName = "";

					// The value is formatted and then parsed with the same current culture, so it
					// round-trips. For example, 12.50 becomes "12.50" and then 12.5, or "12,50"
					// and then 12.5 under a comma-decimal culture.
					if(oDR["OnHandQuantity"] != DBNull.Value)
						oContainer.QtyOnHand = double.Parse(oDR["OnHandQuantity"].ToString());
					else
						oContainer.QtyOnHand = 0;

					pContainerList.Add(oContainer); // add to collection
				}//foreach
			}
			catch (Exception oException)
			{
				// The dialog is modal, so the method returns only after the user closes it, and
				// the list holds whatever was added before the failure.
				ErrorHandler oErrorHandler = new ErrorHandler(oException);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if (fenmeroConn != null)
				{
					fenmeroConn.Close();
					fenmeroConn.Dispose();
				}
			}
		}

		/// <summary>
		/// Query select all containers with qty's
		/// </summary>
		/// <param name="pContainerList">In parameter.|Container list.</param>
		/// <param name="itemID">Item GUID.</param>
		private void GetAllContainersToItems(ref ContainerList pContainerList, Guid itemID)
		{
			string sSQL;

			// m_sSchedulerDatabase qualifies ParentBranch with another database's name. The inner
			// join keeps only containers linked to the item, and the left joins keep containers
			// that have no branch or no type. NOLOCK reads without waiting on locks. Guid.ToString
			// gives the unbraced form, so braces are added, and SQL Server accepts that form for a
			// uniqueidentifier comparison.
			sSQL = "SELECT     Container.*, " + m_sSchedulerDatabase +
				".dbo.ParentBranch.Name , ContainerType.Name AS CName, ContainersToItems.OnHandQuantity FROM         Container INNER JOIN ContainersToItems WITH(NOLOCK) ON " +
				"Container.ContainerID = ContainersToItems.ContainerID LEFT OUTER JOIN " +  m_sSchedulerDatabase +
				".dbo.ParentBranch WITH(NOLOCK) ON Container.LocationID = " + 
                m_sSchedulerDatabase + ".dbo.ParentBranch.BranchID " +
				"LEFT OUTER JOIN ContainerType WITH(NOLOCK) ON Container.ContainerType = ContainerType.ContainerType " +
				"WHERE     (ContainersToItems.ItemID = '{" + itemID.ToString() + "}')" ;

			//fill Datatable
			DataTable oRecord = new DataTable();
			oRecord = ExecuteRecord(sSQL);
			// The row mapping and its null defaults match the FENMERO overload, so both schemas
			// give the same Container values for the same data.
			foreach(DataRow oDR in oRecord.Rows)
			{
				Container oContainer = new Container(this.m_oSchedulerConfig);
				oContainer.ContainerID = Convert.ToString(oDR["ContainerID"]);
				oContainer.ContainerCode = oDR["ContainerCode"].ToString();
				
				if(oDR["ContainerType"] != DBNull.Value)
					oContainer.ContainerTypeID = Convert.ToString(oDR["ContainerType"]);
				else
					oContainer.ContainerTypeID = Guid.Empty.ToString();

				if(oDR["LocationID"] != DBNull.Value)
					oContainer.LocationID = Convert.ToString(oDR["LocationID"]);
				else
					oContainer.LocationID = Guid.Empty.ToString();

				if(oDR["Description"] != DBNull.Value)
					oContainer.Description = oDR["Description"].ToString();
				else
					oContainer.Description = "";

				oContainer.IsActive = Convert.ToBoolean(oDR["IsActive"]);

				if(oDR["DateCreated"] != DBNull.Value)
					oContainer.DateCreated = Convert.ToDateTime(oDR["DateCreated"]);
				else
					oContainer.DateCreated = System.DateTime.Today;

				if(oDR["ParentContainerID"] != DBNull.Value)
					oContainer.ParentID = Convert.ToString(oDR["ParentContainerID"]);
				else
					oContainer.ParentID = Guid.Empty.ToString();

				if(oDR["Name"] != DBNull.Value)
					oContainer.BranchName = oDR["Name"].ToString();
				else
					oContainer.BranchName = "";

				if(oDR["OnHandQuantity"] != DBNull.Value)
					oContainer.QtyOnHand = double.Parse(oDR["OnHandQuantity"].ToString());
				else
					oContainer.QtyOnHand = 0;

				pContainerList.Add(oContainer); // add to collection
			}
	
		}
		

		/// <summary>
		/// This function select all containers.
		/// </summary>
		/// <param name="pContainerList">List to be filled with containers.</param>
		/// <param name="ParentBranchID">Filter, location.</param>
		public void GetAllContainers(ref ContainerList pContainerList, string ParentBranchID)
		{
			if (this.m_oSchedulerConfig.UseFENMEROSchema)
			{
				// The Guid.Empty text stands for "no branch". In this schema it is sent to the
				// procedure as 0, because that text would not parse as an integer.
				if (ParentBranchID == System.Guid.Empty.ToString())
				{
					ParentBranchID = "0";
				}

				this.GetAllContainers(ref pContainerList, Convert.ToInt32(ParentBranchID));
			}
			else
			{
				// Any text that is not a GUID throws here to the caller. Guid.Empty itself is
				// valid and means no location filter in the Guid overload.
				this.GetAllContainers(ref pContainerList, new Guid(ParentBranchID));
			}
		}

		/// <summary>
		/// The mapping matches GetAllContainersToItems, except that QtyOnHand is never set here, so
		/// it keeps the value that Container gives it on construction.
		/// </summary>
		private void GetAllContainers(ref ContainerList pContainerList, int ParentBranchID)
		{
			DataTable oRecord = null;

			SqlConnection fenmeroConn = null;
			SqlCommand sqlComm = null;
			SqlDataAdapter sqlAdapter = null;

			try
			{
				fenmeroConn = this.GetFENMEROConn();

				oRecord = new DataTable();

				// The procedure's own rules decide what a ParentBranchID of 0 returns.
				sqlComm = new SqlCommand("GetAllContainersByParentLocation", fenmeroConn);
				sqlComm.CommandType = CommandType.StoredProcedure;
				this.CreateParams(ref sqlComm, "@ParentBranchID", SqlDbType.Int, ParentBranchID);
				this.SetCommandTimeout(ref sqlComm);
				sqlAdapter = new SqlDataAdapter(sqlComm);


				sqlAdapter.Fill(oRecord);
				
				foreach(DataRow oDR in oRecord.Rows)
				{
					Container oContainer = new Container(this.m_oSchedulerConfig);
					oContainer.ContainerID = Convert.ToString(oDR["ContainerID"]);
					oContainer.ContainerCode = oDR["ContainerCode"].ToString();

					if(oDR["ContainerType"] != DBNull.Value)
						oContainer.ContainerTypeID = Convert.ToString(oDR["ContainerType"]);
					else
						oContainer.ContainerTypeID = Guid.Empty.ToString();

					if(oDR["LocationID"] != DBNull.Value)
						oContainer.LocationID = Convert.ToString(oDR["LocationID"]);
					else
						oContainer.LocationID = Guid.Empty.ToString();

					if(oDR["Description"] != DBNull.Value)
						oContainer.Description = oDR["Description"].ToString();
					else
						oContainer.Description = "";

					oContainer.IsActive = Convert.ToBoolean(oDR["IsActive"]);

					if(oDR["DateCreated"] != DBNull.Value)
						oContainer.DateCreated = Convert.ToDateTime(oDR["DateCreated"]);
					else
						oContainer.DateCreated = System.DateTime.Today;

					if(oDR["ParentContainerID"] != DBNull.Value)
						oContainer.ParentID = Convert.ToString(oDR["ParentContainerID"]);
					else
						oContainer.ParentID = Guid.Empty.ToString();

					if(oDR["Name"] != DBNull.Value)
						oContainer.BranchName = oDR["Name"].ToString();
					else
						oContainer.BranchName = "";

					// Rows are appended to the caller's list. A failure shows the dialog and keeps
					// the containers already added.
					pContainerList.Add(oContainer); // add to collection
				}//foreach
			}
			catch (Exception oException)
			{
				ErrorHandler oErrorHandler = new ErrorHandler(oException);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if (fenmeroConn != null)
				{
					fenmeroConn.Close();
					fenmeroConn.Dispose();
				}
			}
		}

		/// <summary>
		/// Query gets all containers.
		/// </summary>
		/// <param name="pContainerList">In/Out parameter. Container list.</param>
		/// <param name="ParentBranchID">In parameter.</param>
		private void GetAllContainers(ref ContainerList pContainerList, Guid ParentBranchID)
		{
			string sSQL;

			// An inner join to ParentBranch is used here, unlike the left join in
			// GetAllContainersToItems. Containers whose LocationID matches no branch are therefore
			// left out of the result.
			sSQL = "SELECT Container.*, " 
				+ m_sSchedulerDatabase + ".dbo.ParentBranch.Name , ContainerType.Name AS CName" +
				" FROM Container INNER JOIN " +	m_sSchedulerDatabase + ".dbo.ParentBranch WITH(NOLOCK) " +
				"ON Container.LocationID = " + m_sSchedulerDatabase + ".dbo.ParentBranch.BranchID " +
                "LEFT OUTER JOIN ContainerType WITH(NOLOCK) ON Container.ContainerType = ContainerType.ContainerType ";
			// With Guid.Empty no WHERE clause is added, so every container with a matching branch
			// is returned.
			if (ParentBranchID != System.Guid.Empty)
			{
				sSQL = sSQL + "WHERE     (Container.LocationID = '{" + ParentBranchID.ToString() + "}')";
			}

			// Rows come back in container-code order. The FENMERO procedure's order is set by the
			// procedure itself.
			sSQL += " order by Container.ContainerCode";

			//fill Datatable
			DataTable oRecord = new DataTable();
			oRecord = ExecuteRecord(sSQL);
			foreach(DataRow oDR in oRecord.Rows)
			{
				Container oContainer = new Container(this.m_oSchedulerConfig);
				oContainer.ContainerID = Convert.ToString(oDR["ContainerID"]);
				oContainer.ContainerCode = oDR["ContainerCode"].ToString();
				if(oDR["ContainerType"] != DBNull.Value)
					oContainer.ContainerTypeID = Convert.ToString(oDR["ContainerType"]);
				else
					oContainer.ContainerTypeID = Guid.Empty.ToString();

				if(oDR["LocationID"] != DBNull.Value)
					oContainer.LocationID = Convert.ToString(oDR["LocationID"]);
				else
					oContainer.LocationID = Guid.Empty.ToString();

				if(oDR["Description"] != DBNull.Value)
					oContainer.Description = oDR["Description"].ToString();
				else
					oContainer.Description = "";

				oContainer.IsActive = Convert.ToBoolean(oDR["IsActive"]);

				if(oDR["DateCreated"] != DBNull.Value)
					oContainer.DateCreated = Convert.ToDateTime(oDR["DateCreated"]);
				else
					oContainer.DateCreated = System.DateTime.Today;

				if(oDR["ParentContainerID"] != DBNull.Value)
					oContainer.ParentID = Convert.ToString(oDR["ParentContainerID"]);
				else
					oContainer.ParentID = Guid.Empty.ToString();

				if(oDR["Name"] != DBNull.Value)
					oContainer.BranchName = oDR["Name"].ToString();
				else
					oContainer.BranchName = "";

				pContainerList.Add(oContainer); // add to collection
			}
		}

		#endregion Get Container Methods

		#region Tooling/Assembly

        /// <summary>
        /// ContainerID is a string for both schemas. It must parse as an integer for the FENMERO schema
        /// or as a GUID otherwise, or the conversion throws to the caller.
        /// </summary>
        public ArrayList GetAssembly(string AssemblySequenceIDs, string ContainerID, bool flagExist, bool flagContainer, bool flagScan)
		{
			if (this.m_oSchedulerConfig.UseFENMEROSchema)
			{
				return this.GetAssembly(AssemblySequenceIDs, Convert.ToInt32(ContainerID), flagExist, flagContainer, flagScan);
			}
			else
			{
				return this.GetAssembly(AssemblySequenceIDs, new System.Guid(ContainerID), flagExist, flagContainer, flagScan);
			}
		}

        /// <summary>
        /// Returns a new list that is never null. On an error the dialog is shown and the list
        /// holds the assemblies read before the failure.
        /// </summary>
        private ArrayList GetAssembly(string AssemblySequenceIDs, int ContainerID, bool flagExist, bool flagContainer, bool flagScan)
		{
			ArrayList aAssemblies = new ArrayList();

			DataTable oRecord = null;

			SqlConnection fenmeroConn = null;
			SqlCommand sqlComm = null;
			SqlDataAdapter sqlAdapter = null;
			
			try
			{
				fenmeroConn = this.GetFENMEROConn();

				oRecord = new DataTable();

				sqlComm = new SqlCommand("GetAssembly", fenmeroConn);
				sqlComm.CommandType = CommandType.StoredProcedure;
				this.CreateParams(ref sqlComm, "@FlagContainer", SqlDbType.Bit, flagContainer);
				this.CreateParams(ref sqlComm, "@FlagExist", SqlDbType.Bit, flagExist);
				this.CreateParams(ref sqlComm, "@FlagScan", SqlDbType.Bit, flagScan);
				this.CreateParams(ref sqlComm, "@ContainerID", SqlDbType.Int, ContainerID);
				// The item type is fixed to tools, so only the three flags, the container and the
				// ID list vary between calls.
				this.CreateParams(ref sqlComm, "@ItemType", SqlDbType.SmallInt, InventoryItem.ItemType.Tool);
				this.CreateParams(ref sqlComm, "@AssemblyInstanceIDs", SqlDbType.VarChar, AssemblySequenceIDs);
				
				this.SetCommandTimeout(ref sqlComm);
				
				sqlAdapter = new SqlDataAdapter(sqlComm);


				sqlAdapter.Fill(oRecord);

				foreach(DataRow oDR in oRecord.Rows)
				{
					AssemblySequence oAssembly = new AssemblySequence();
					oAssembly.AssemblySequenceID = Convert.ToString(oDR["AssemblyInstanceID"]);
					
					if(oDR["Name"] != DBNull.Value)
						oAssembly.AssemblyName = oDR["Name"].ToString();
					else
						oAssembly.AssemblyName = string.Empty;

					// The (int) unboxing casts need the column to arrive as a 32-bit integer. A
					// value of any other numeric type throws InvalidCastException, which goes to
					// the dialog.
					if(oDR["InstanceNumber"] != DBNull.Value)
						oAssembly.SequenceNumber = (int)oDR["InstanceNumber"];
					else
						oAssembly.SequenceNumber = 0;

					if(oDR["SalesOrderNumber"] != DBNull.Value)
						oAssembly.SalesOrderNumber = oDR["SalesOrderNumber"].ToString();
					else
						oAssembly.SalesOrderNumber = string.Empty;

					if(oDR["WorkOrderNumber"] != DBNull.Value)
						oAssembly.WorkOrderNumber = oDR["WorkOrderNumber"].ToString();
					else
						oAssembly.WorkOrderNumber = string.Empty;

					if(oDR["LIMNumber"] != DBNull.Value)
						oAssembly.LineItemMasterNumber = (int)oDR["LIMNumber"];
					else
						oAssembly.LineItemMasterNumber = 0;

					if(oDR["LINumber"] != DBNull.Value)
						oAssembly.LineItemNumber = (int)oDR["LINumber"];
					else
						oAssembly.LineItemNumber = 0;

					// The Description column is read only when flagContainer is set. Otherwise
					// AssemblyDescription keeps AssemblySequence's default.
					if (flagContainer)
					{
						if(oDR["Description"] != DBNull.Value)
							oAssembly.AssemblyDescription = oDR["Description"].ToString();
						else
							oAssembly.AssemblyDescription = string.Empty;
					}

					// ClientName has no else branch, so a null value leaves the property at its
					// default instead of setting an empty string.
					if(oDR["ClientName"] != DBNull.Value)
						oAssembly.ClientName = oDR["ClientName"].ToString();

					aAssemblies.Add(oAssembly);
				}//foreach
			}
			catch (Exception oException)
			{
				// Errors are shown and swallowed, so a caller cannot tell a failed query from a
				// container with no assemblies.
				ErrorHandler oErrorHandler = new ErrorHandler(oException);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if (fenmeroConn != null)
				{
					fenmeroConn.Close();
					fenmeroConn.Dispose();
				}
			}
			
			// The list holds AssemblySequence objects in the order the procedure returns its rows.
			return aAssemblies;
		}

		#endregion Tooling/Assembly
	}
}
