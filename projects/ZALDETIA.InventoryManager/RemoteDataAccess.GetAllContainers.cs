/*
 * Reads containers and inventory transfers from one of two database layouts, chosen on each call
 * by m_oSchedulerConfig.UseFENMEROSchema. In the FENMERO layout, each method opens its own
 * connection through GetFENMEROConn and mostly calls stored procedures. Any exception there is
 * shown in an ErrorHandler dialog, and the method returns whatever it had gathered. In the other
 * layout, the code uses the shared m_oConn through OpenConnection and CloseConnection, or hands
 * inline SQL text to ExecuteRecord. The public string-ID methods parse the ID into an int or a
 * Guid and pass it to private overloads, while GetAllContainers also rebuilds the parallel ID
 * lists m_alContainer and m_alParent.
 */
using System;
using System.Data;
using System.Collections;
using System.Data.SqlClient;

using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    public partial class RemoteDataAccess
    {
		#region Container - Get

		/// <summary>
		/// Builds one Container per row and returns them in an ArrayList that is never null. As a
		/// side effect, it replaces m_alContainer and m_alParent with the container IDs and parent
		/// IDs of those same rows, in the same order.
		/// </summary>
		public ArrayList GetAllContainers()
		{
			// Locking the instance keeps two concurrent calls from interleaving the list resets
			// below, and from sharing m_oConn at the same time in the non-FENMERO branch.
			lock(this)
			{
				ArrayList containers = new ArrayList();

				m_alContainer = new ArrayList();
				m_alParent = new ArrayList();

                if (m_oSchedulerConfig.UseFENMEROSchema)
                {
                    SqlConnection conn = null;
                    SqlCommand dCommand = null;
                    SqlDataReader dReader = null;

                    try
                    {
                        // ExecuteReader needs an open connection, so GetFENMEROConn must hand back
                        // one that is already open. This method then owns that connection and
                        // closes it in finally.
                        conn = GetFENMEROConn();
                        dCommand = new SqlCommand("GetAllContainersInfo", conn);
                        dCommand.CommandType = CommandType.StoredProcedure;
                        SetCommandTimeout(ref dCommand);
                        dReader = dCommand.ExecuteReader();

                        while(dReader.Read())
                        {
                            Container tmpContainer = new Container(m_oSchedulerConfig);
                            tmpContainer.ContainerID = Convert.ToString(dReader["ContainerID"]);
                            // In this layout a NULL ID becomes "0". SearchForInventoryTransfer
                            // treats the same "0" as no filter, so these defaults can be fed back
                            // into a search unchanged.
                            if (dReader["LocationID"] != System.DBNull.Value)
                                tmpContainer.LocationID = Convert.ToString(dReader["LocationID"]);
                            else
                                tmpContainer.LocationID = "0";
                            tmpContainer.ContainerCode = Convert.ToString(dReader["ContainerCode"]);
                            // IsActive is cast with no DBNull check, so the column must be a
                            // non-NULL bit. A NULL raises InvalidCastException, which here ends
                            // the loop, and the catch returns the containers read so far.
                            tmpContainer.IsActive = (bool)dReader["IsActive"];
                            if (dReader["Description"] != System.DBNull.Value)
                                tmpContainer.Description = Convert.ToString(dReader["Description"]);
                            else
                                tmpContainer.Description = string.Empty;
                            if (dReader["LocationName"] != System.DBNull.Value)
                                tmpContainer.LocationName = Convert.ToString(dReader["LocationName"]);
                            else
                                tmpContainer.LocationName = string.Empty;
                            // The type's display name is read from a column called Name, which is
                            // separate from the LocationName column.
                            if (dReader["Name"] != System.DBNull.Value)
                                tmpContainer.ContainerTypeName = Convert.ToString(dReader["Name"]);
                            else
                                tmpContainer.ContainerTypeName = string.Empty;
                            if (dReader["ContainerType"] != System.DBNull.Value)
                                tmpContainer.ContainerTypeID = Convert.ToString(dReader["ContainerType"]);
                            else
                                tmpContainer.ContainerTypeID = "0";
                            // A container with no parent gets "0", so callers can tell top-level
                            // containers in m_alParent by that value.
                            if (dReader["ParentContainerID"] != System.DBNull.Value)
                                tmpContainer.ParentContainerID = Convert.ToString(dReader["ParentContainerID"]);
                            else
                                tmpContainer.ParentContainerID = "0";
                            if (dReader["ParentContainerCode"] != System.DBNull.Value)
                                tmpContainer.ParentCode = Convert.ToString(dReader["ParentContainerCode"]);
                            else
                                tmpContainer.ParentCode = string.Empty;
                            if (dReader["Internal"] != System.DBNull.Value)
                                tmpContainer.Internal = (bool)dReader["Internal"];
                            else
                                tmpContainer.Internal = false;

                            // The two ID lists hold strings, not Container objects, so a lookup by
                            // index in m_alContainer gives the matching parent ID at the same
                            // index in m_alParent.
                            this.m_alContainer.Add(tmpContainer.ContainerID);
                            this.m_alParent.Add(tmpContainer.ParentContainerID);
                            containers.Add(tmpContainer);
                        }
                    }
                    catch (Exception exc)
                    {
                        // The exception is shown in a modal dialog and not rethrown. The caller
                        // therefore gets an empty or partial list and cannot tell a failure apart
                        // from a short result.
                        ZALDETIA.Errorhandler.ErrorHandler dialog = new ZALDETIA.Errorhandler.ErrorHandler(exc);

                        dialog.ShowDialog();
                        dialog.Dispose();
                    }
                    finally
                    {
                        // Both null checks cover a failure in GetFENMEROConn or ExecuteReader that
                        // happened before the variable was assigned. The reader is closed before
                        // the connection it reads from.
                        if (dReader != null)
                        {
                            dReader.Close();
                            dReader.Dispose();
                        }

                        if (conn != null)
                        {
                            conn.Close();
                            conn.Dispose();
                        }
                    }
                    return containers;
                }
                else
                {
					// OpenConnection opens the shared m_oConn, and the finally block below pairs
					// it with CloseConnection. Nothing in between may return early without passing
					// through that finally.
					OpenConnection();
					// LEFT joins keep containers that have no type, no branch or no parent. The
					// branch names come from ParentBranch in the database named by
					// m_sSchedulerDatabase. The self-join c2 supplies the parent's code, and rows
					// come back sorted by container code.
					string commandString = "SELECT c.*, t.*, br.Name LocationName, c2.ContainerCode as ParentContainerCode "+
						                   "FROM Container c LEFT OUTER JOIN ContainerType t ON c.ContainerType = t.ContainerType "+
						                   "LEFT OUTER JOIN "+m_sSchedulerDatabase+".dbo.ParentBranch br ON br.BranchID = c.LocationID "+
						                   "LEFT OUTER JOIN Container c2 ON c.ParentCOntainerID = c2.ContainerID "+
						                   "ORDER BY c.ContainerCode ASC";
					// This branch takes its timeout from the CommandTimeOut property rather than
					// from SetCommandTimeout.
					SqlCommand sqlComm = new SqlCommand(commandString,m_oConn);
					sqlComm.CommandTimeout = this.CommandTimeOut;
					SqlDataReader dReader = null;
					try
					{
					dReader = sqlComm.ExecuteReader();

					while( dReader.Read() )
					{
						// The mapping matches the FENMERO branch, except that a NULL ID becomes
						// the Guid.Empty string instead of "0". That matches the no-filter test
						// SearchForInventoryTransfer uses for this layout.
						Container tmpContainer = new Container(m_oSchedulerConfig);
						tmpContainer.ContainerID = Convert.ToString( dReader["ContainerID"]);
						if( dReader["LocationID"] != System.DBNull.Value )
							tmpContainer.LocationID = Convert.ToString( dReader["LocationID"] );
						else
							tmpContainer.LocationID = System.Guid.Empty.ToString();
						tmpContainer.ContainerCode = Convert.ToString( dReader["ContainerCode"] );
						// The same cast as in the FENMERO branch applies, but a NULL here raises
						// an exception that escapes to the caller once finally has run.
						tmpContainer.IsActive = (bool)dReader["IsActive"];
						if( dReader["Description"] != System.DBNull.Value )
							tmpContainer.Description = Convert.ToString( dReader["Description"] );
						else
							tmpContainer.Description = string.Empty;
						if( dReader["LocationName"] != System.DBNull.Value )
							tmpContainer.LocationName = Convert.ToString( dReader["LocationName"] );
						else
							tmpContainer.LocationName = string.Empty;
						if( dReader["Name"] != System.DBNull.Value )
							tmpContainer.ContainerTypeName = Convert.ToString( dReader["Name"] );
						else
							tmpContainer.ContainerTypeName = string.Empty;
						if( dReader["ContainerType"] != System.DBNull.Value )
							tmpContainer.ContainerTypeID = Convert.ToString( dReader["ContainerType"] );
						else
							tmpContainer.ContainerTypeID = System.Guid.Empty.ToString();
						if( dReader["ParentContainerID"] != System.DBNull.Value )
							tmpContainer.ParentContainerID = Convert.ToString( dReader["ParentContainerID"] );
						else
							tmpContainer.ParentContainerID = System.Guid.Empty.ToString();
						if( dReader["ParentContainerCode"] != System.DBNull.Value )
							tmpContainer.ParentCode = Convert.ToString( dReader["ParentContainerCode"] );
						else
							tmpContainer.ParentCode = string.Empty;
						if( dReader["Internal"] != System.DBNull.Value )
							tmpContainer.Internal = (bool)dReader["Internal"];
						else
							tmpContainer.Internal = false;

						// The parallel ID lists are filled exactly as in the FENMERO branch, so
						// callers see the same index alignment in both layouts.
						this.m_alContainer.Add(tmpContainer.ContainerID);
						this.m_alParent.Add(tmpContainer.ParentContainerID);
						containers.Add(tmpContainer);
					}
					}
					finally
					{
						// The reader and connection are closed on every path. An exception
						// here propagates to the caller and no dialog is shown.
						if (dReader != null)
							dReader.Close();
						CloseConnection();
					}

					return containers;
                }
			}
		}
		#endregion
        #region InventoryTransfer - Get,

        /// <summary>
        /// Returns the next transfer number. With the FENMERO layout it is taken from a shared sequence
        /// under the key "InventoryTransferNumber". If that call fails, or yields no row, the
        /// result is 0 after the error dialog, so callers should treat 0 as "no number issued".
        /// </summary>
        public int GetNextInventoryTransferNumber()
        {
            // The result starts at 0 and stays 0 unless a row is read, which gives the FENMERO
            // branch its "no number issued" value.
            int number = 0;

            if (m_oSchedulerConfig.UseFENMEROSchema)
            {
                SqlConnection conn = null;
                SqlCommand dCommand = null;
                SqlDataReader dReader = null;

                try
                {                    
                    conn = GetFENMEROConn();
                    dCommand = new SqlCommand("GetNextSequenceNumber", conn);
                    dCommand.CommandType = CommandType.StoredProcedure;
                    // The sequence is chosen by the key string passed as @IndexKey, so other keys
                    // would draw from separate counters.
                    CreateParams(ref dCommand, "@IndexKey", SqlDbType.VarChar, "InventoryTransferNumber");
                    SetCommandTimeout(ref dCommand);

                    dReader = dCommand.ExecuteReader();

                    // Only the first row is read. Unlike the other branch, no row at all just
                    // leaves 0 and raises no error.
                    if (dReader.Read())
                    {
                        number = Convert.ToInt32(dReader["SequenceNumber"]);
                    }
                }
                catch (Exception exc)
                {
                    ZALDETIA.Errorhandler.ErrorHandler dialog = new ZALDETIA.Errorhandler.ErrorHandler(exc);

                    dialog.ShowDialog();
                    dialog.Dispose();
                }
                finally
                {
                    if (dReader != null)
                    {
                        dReader.Close();
                        dReader.Dispose();
                    }

                    if (conn != null)
                    {
                        conn.Close();
                        conn.Dispose();
                    }
                }
                return number;
            }
            else
            {
                // This branch uses the shared connection opened by OpenConnection and releases it
                // in the finally block.
                this.OpenConnection();
                SqlDataReader dReader = null;
                try
                {

                // The procedure takes no parameters, and no timeout is set here, so the SqlCommand
                // default applies.
                SqlCommand dCommand = new SqlCommand("GetNextInventoryTransferNumber", m_oConn);                                  
                dCommand.CommandType = System.Data.CommandType.StoredProcedure;

                dReader = dCommand.ExecuteReader();
                                  
                if(dReader.Read())
                {
                    // The value is read from the first column by position, and that column must be
                    // a non-NULL int, or GetInt32 throws.
                    number = dReader.GetInt32(0);
                }
                else
                {
                    // An empty result is turned into an exception. Finally still closes the reader
                    // and the connection before it reaches the caller.
                    throw new System.Exception("Error in GetNextInventoryTransferNumber, no value returned");
                }            

                }
                finally
                {
                    // The IsClosed check avoids a second Close on a reader that has already been
                    // closed.
                    if(dReader != null && !dReader.IsClosed)
                        dReader.Close();
                    this.CloseConnection();
                }

                return number;
            }
        }

        /// <summary>
        /// The ID string must match the active layout: a decimal integer for FENMERO, a GUID string
        /// otherwise. Convert.ToInt32 or the Guid constructor throws on anything else, before any
        /// database call and without the error dialog.
        /// </summary>
        public DataTable GetInventoryTransfer(string inventoryTransferID)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                return GetInventoryTransfer( Convert.ToInt32(inventoryTransferID) );

            return GetInventoryTransfer(new Guid(inventoryTransferID));
        }

        /// <summary>
        /// The FENMERO overload runs the lookup procedure with an int parameter. If GetFENMEROConn
        /// throws, dtbl is still null and null is returned. A later failure returns the empty or
        /// partly filled table after the dialog.
        /// </summary>
        private DataTable GetInventoryTransfer(int inventoryTransferID)
        {
            DataTable dtbl = null;
            SqlConnection conn = null;
            SqlCommand dCommand = null;
            SqlDataAdapter dAdapter = null;

            try
            {
                conn = GetFENMEROConn();
                dtbl = new DataTable();

                dCommand = new System.Data.SqlClient.SqlCommand("GetInventoryTransferInfoByID", conn);
                dCommand.CommandType = System.Data.CommandType.StoredProcedure;
                CreateParams(ref dCommand, "@InventoryTransferID", SqlDbType.Int, inventoryTransferID);
                SetCommandTimeout(ref dCommand);
                // Fill leaves an already open connection open, which is why the finally block must
                // close conn.
                dAdapter = new SqlDataAdapter(dCommand);
                dAdapter.Fill(dtbl);
            }
            catch (Exception exc)
            {
                ZALDETIA.Errorhandler.ErrorHandler dialog = new ZALDETIA.Errorhandler.ErrorHandler(exc);

                dialog.ShowDialog();
                dialog.Dispose();
            }
            finally
            {
                if (conn != null)
                {
                    conn.Close();
                    conn.Dispose();
                }
            }
            return dtbl;            
        }
        
        /// <summary>
        /// Guid.ToString produces only hex digits and hyphens, so the quoted literal cannot contain
        /// a quote character. ExecuteRecord runs the text as it stands.
        /// </summary>
        private DataTable GetInventoryTransfer(System.Guid inventoryTransferID)
        {
            string inventoryTransferQuery = "SELECT * FROM InventoryTransfer WHERE InventoryTransferID = '"+inventoryTransferID.ToString()+"'";
                                                       
            return ExecuteRecord(inventoryTransferQuery);
        }

        /// <summary>
        /// Looks up a transfer by its number, restricted to transfers with status Open in both
        /// layouts. The FENMERO branch returns null if GetFENMEROConn fails, otherwise the filled
        /// or empty table.
        /// </summary>
        public DataTable GetInventoryTransferByNumber(string inventoryTransferNumber)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
            {
                DataTable dtbl = null;
                SqlConnection conn = null;
                SqlCommand dCommand = null;
                SqlDataReader dReader = null;
                SqlDataAdapter dAdapter = null;

                try
                {
                    conn = GetFENMEROConn();
                    dtbl = new DataTable();

                    dCommand = new System.Data.SqlClient.SqlCommand("GetInventoryTransferInfoByNumberAndStatus", conn);
                    dCommand.CommandType = System.Data.CommandType.StoredProcedure;
                    CreateParams(ref dCommand, "@InventoryTransferNumber", SqlDbType.VarChar, inventoryTransferNumber);
                    // The status is converted to a byte to fit the TinyInt parameter, so
                    // InventoryTransferStatus.Open must lie within 0 to 255.
                    CreateParams(ref dCommand, "@Status", SqlDbType.TinyInt, Convert.ToByte(InventoryTransferStatus.Open));
                    SetCommandTimeout(ref dCommand);
                    dAdapter = new SqlDataAdapter(dCommand);
                    dAdapter.Fill(dtbl);
                }
                catch (Exception exc)
                {
                    ZALDETIA.Errorhandler.ErrorHandler dialog = new ZALDETIA.Errorhandler.ErrorHandler(exc);

                    dialog.ShowDialog();
                    dialog.Dispose();
                }
                finally
                {
                    if (dReader != null)
                    {
                        dReader.Close();
                        dReader.Dispose();
                    }
                                        
                    if (conn != null)
                    {
                        conn.Close();
                        conn.Dispose();
                    }
                }
                return dtbl;
            }


            // Doubling quotes keeps the number inside its literal, so for example A'1 becomes
            // 'A''1'. The status is inlined as its integer value.
            string inventoryTransferNumberQuery = "SELECT * FROM InventoryTransfer WHERE InventoryTransferNumber = '"+inventoryTransferNumber.ToString().Replace("'", "''")+"' AND Status = "+(int)InventoryTransferStatus.Open;

            return ExecuteRecord(inventoryTransferNumberQuery);
        }


        /// <summary>
        /// Follows the same parsing rule as GetInventoryTransfer(string): a decimal integer for
        /// FENMERO and a GUID string otherwise. A value in the wrong format throws before any
        /// database call.
        /// </summary>
        public DataTable GetItemTransfer(string inventoryTransferID)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                return GetItemTransfer(Convert.ToInt32(inventoryTransferID));

            return GetItemTransfer(new Guid(inventoryTransferID));
        }

        /// <summary>
        /// Fetches the detail rows of one transfer through a procedure. It has the same
        /// null-or-table result rules as the FENMERO GetInventoryTransfer overload.
        /// </summary>
        private DataTable GetItemTransfer(int inventoryTransferID)
        {
            DataTable dtbl = null;
            SqlConnection conn = null;
            SqlCommand dCommand = null;
            SqlDataAdapter dAdapter = null;

            try
            {
                conn = GetFENMEROConn();
                dtbl = new DataTable();

                dCommand = new System.Data.SqlClient.SqlCommand("GetItemTransferByTransferID", conn);
                dCommand.CommandType = System.Data.CommandType.StoredProcedure;
                CreateParams(ref dCommand, "@InventoryTransferID", SqlDbType.Int, inventoryTransferID);
                SetCommandTimeout(ref dCommand);
                dAdapter = new SqlDataAdapter(dCommand);

                dAdapter.Fill(dtbl);
            }
            catch (Exception exc)
            {
                ZALDETIA.Errorhandler.ErrorHandler dialog = new ZALDETIA.Errorhandler.ErrorHandler(exc);

                dialog.ShowDialog();
                dialog.Dispose();
            }
            finally
            {
                if (conn != null)
                {
                    conn.Close();
                    conn.Dispose();
                }
            }
            return dtbl;
        }

        private DataTable GetItemTransfer(System.Guid inventoryTransferID)
        {
            // Each detail row is joined to ItemMaster for code and description, and to the
            // distinct ItemID and Code pairs of ContainersToItems. An item with two distinct
            // container codes therefore yields two rows, and an item with none gets CtiCode ''
            // through coalesce.
            string itemTransferQuery = "SELECT ITD.*,IM.Code Code,IM.Description Description, coalesce(CTI.Code, '') CtiCode FROM InventoryTransferDetail ITD LEFT OUTER JOIN ItemMaster IM ON IM.ID = ITD.ItemMasterID LEFT JOIN (select distinct ItemID, Code from ContainersToItems) CTI ON ITD.ITEMMASTERID = CTI.ITEMID WHERE ITD.InventoryTransferID = '" + inventoryTransferID.ToString() + "'";

            return ExecuteRecord(itemTransferQuery);
        }
        #endregion
        #region InventoryTransfer Searches

        /// <summary>
        /// Picks one of four query shapes from the two container flags, appends optional filters,
        /// and returns the matching transfers ordered by number. In each shape, a side flagged as a
        /// container takes its location name from the transfer's ContainerCode column. An unflagged
        /// side takes it from the joined branch table.
        /// </summary>
        public DataTable SearchForInventoryTransfer(InventoryTransferSearchData data )
        {            
            string Query = "";

            if (m_oSchedulerConfig.UseFENMEROSchema)
            {
                DataTable dtbl = null;
                SqlConnection conn = null;
                SqlCommand dCommand = null;
                SqlDataAdapter dAdapter = null;

                try
                {
                    conn = GetFENMEROConn();
                    dtbl = new DataTable();
                    dCommand = new System.Data.SqlClient.SqlCommand();

                    if (!data.IsContainerFrom && !data.IsContainerTo)
                    {

                        // The trailing where 1=1 lets every later filter start with AND, whichever
                        // of them apply.
                        Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                            "PBRFROM.Name BranchNameFrom, BRFROM.Name LocationNameFrom, " +
                            "PBRTO.Name BranchNameTo, BRTO.Name LocationNameTo " +
                            "FROM Transfers IT WITH(NOLOCK) LEFT OUTER JOIN " +
                            "dbo.ParentBranches PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                            "LEFT OUTER JOIN dbo.ParentBranches PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                            "LEFT OUTER JOIN dbo.Branches BRFROM WITH(NOLOCK) ON BRFROM.BranchID = IT.ContainerFrom " +
                            "LEFT OUTER JOIN dbo.Branches BRTO WITH(NOLOCK) ON BRTO.BranchID = IT.ContainerTo where 1=1";

                    }
                    if (data.IsContainerFrom && data.IsContainerTo)
                    {
                        // With both flags set, both location names come from the transfer's own
                        // code columns. The Containers joins are made here but none of their
                        // columns are selected.
                        Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                            "PBRFROM.Name BranchNameFrom, IT.ContainerCodeFrom LocationNameFrom, " +
                            "PBRTO.Name BranchNameTo, IT.ContainerCodeTo LocationNameTo " +
                            "FROM Transfers IT WITH(NOLOCK) LEFT OUTER JOIN " +
                            "dbo.ParentBranches PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                            "LEFT OUTER JOIN dbo.ParentBranches PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                            "LEFT OUTER JOIN Containers BRFROM WITH(NOLOCK) ON BRFROM.ContainerID = IT.ContainerFrom " +
                            "LEFT OUTER JOIN Containers BRTO WITH(NOLOCK) ON BRTO.ContainerID = IT.ContainerTo where 1=1";
                    }
                    if (data.IsContainerFrom && !data.IsContainerTo)
                    {
                        Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                            "PBRFROM.Name BranchNameFrom, IT.ContainerCodeFrom LocationNameFrom, " +
                            "PBRTO.Name BranchNameTo, BRTO.Name LocationNameTo " +
                            "FROM Transfers IT WITH(NOLOCK) LEFT OUTER JOIN " +
                            "dbo.ParentBranches PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                            "LEFT OUTER JOIN dbo.ParentBranches PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                            "LEFT OUTER JOIN dbo.Containers BRFROM WITH(NOLOCK) ON BRFROM.ContainerID = IT.ContainerFrom " +
                            "LEFT OUTER JOIN dbo.Branches BRTO WITH(NOLOCK) ON BRTO.BranchID = IT.ContainerTo where 1=1";
                    }
                    if (!data.IsContainerFrom && data.IsContainerTo)
                    {
                        Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                           "PBRFROM.Name BranchNameFrom, BRFROM.Name LocationNameFrom, " +
                           "PBRTO.Name BranchNameTo, IT.ContainerCodeTo LocationNameTo " +
                           "FROM Transfers IT WITH(NOLOCK) LEFT OUTER JOIN " +
                           "dbo.ParentBranches PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                           "LEFT OUTER JOIN dbo.ParentBranches PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                           "LEFT OUTER JOIN dbo.Branches BRFROM WITH(NOLOCK) ON BRFROM.BranchID = IT.ContainerFrom " +
                           "LEFT OUTER JOIN dbo.Containers BRTO WITH(NOLOCK) ON BRTO.ContainerID = IT.ContainerTo where 1=1";
                    }

                    // Whitespace-only numbers are skipped. A non-blank number is bound untrimmed,
                    // so surrounding spaces take part in the match.
                    if (data.InventoryTransferNumber != null && data.InventoryTransferNumber.Trim().Length > 0)
                    {
                        Query += " AND IT.InventoryTransferNumber = @InventoryTransferNumber";
                        dCommand.Parameters.AddWithValue("@InventoryTransferNumber", data.InventoryTransferNumber);
                    }

                    if (data.SearchStatusSpecified)
                    {
                        // The enum is inlined as its integer value, so only numeric text ever
                        // reaches the query here.
                        Query += " AND IT.Status = " + Convert.ToInt32(data.Status).ToString();
                    }

                    // DateTime.MinValue means no date filter. Otherwise the value and the value
                    // plus one day bound a half-open window, so a row stamped exactly at the end
                    // falls in the next day's search. SetDateSearch output is inlined without
                    // quotes, so it must be a complete SQL literal.
                    if (data.DateCreated != System.DateTime.MinValue)
                    {
                        Query += " AND IT.DateCreated >= " + SetDateSearch(data.DateCreated) +
                            " AND IT.DateCreated < " + SetDateSearch(data.DateCreated.AddDays(1));
                    }
                    // Both "" and "0" mean no filter, and "0" is the default GetAllContainers
                    // gives NULL IDs in this layout. A null BranchFrom passes both tests and then
                    // throws in ToString, which lands in the catch.
                    if (data.BranchFrom != "" && data.BranchFrom != "0")
                    {
                        Query += " AND IT.BranchFrom = @BranchFrom";
                        dCommand.Parameters.AddWithValue("@BranchFrom", data.BranchFrom.ToString());
                    }
                    if (data.LocationFrom != "" && data.LocationFrom != "0")
                    {
                        // In this layout the location filters compare against the ContainerFrom
                        // and ContainerTo columns, whichever shape was chosen.
                        Query += " AND IT.ContainerFrom = @LocationFrom";
                        dCommand.Parameters.AddWithValue("@LocationFrom", data.LocationFrom.ToString());
                    }
                    if (data.BranchTo != "" && data.BranchTo != "0")
                    {
                        Query += " AND IT.BranchTo = @BranchTo";
                        dCommand.Parameters.AddWithValue("@BranchTo", data.BranchTo.ToString());
                    }
                    if (data.LocationTo != "" && data.LocationTo != "0")
                    {
                        Query += " AND IT.ContainerTo = @LocationTo";
                        dCommand.Parameters.AddWithValue("@LocationTo", data.LocationTo.ToString());
                    }
                    // The flags are always filtered, so a request with both flags false returns
                    // only transfers whose two sides are both branches, never container transfers.
                    if (data.IsContainerFrom)
                    {
                        Query += " AND IT.IsContainerFrom = 1";
                    }
                    else
                    {
                        Query += " AND IT.IsContainerFrom = 0";
                    }

                    if (data.IsContainerTo)
                    {
                        Query += " AND IT.IsContainerTo = 1";
                    }
                    else
                    {
                        Query += " AND IT.IsContainerTo = 0";
                    }
                                      

                    Query += " ORDER BY IT.InventoryTransferNumber";

                    // The command text is set only after every filter is appended, because the
                    // parameters added above are matched by name in the final text.
                    dCommand.CommandText = Query;
                    dCommand.Connection = conn;
                    dCommand.CommandType = System.Data.CommandType.Text;
                    SetCommandTimeout(ref dCommand);                                        
                    dAdapter = new SqlDataAdapter(dCommand);
                    dAdapter.Fill(dtbl);                    
                }
                catch (Exception exc)
                {
                    ZALDETIA.Errorhandler.ErrorHandler dialog = new ZALDETIA.Errorhandler.ErrorHandler(exc);

                    dialog.ShowDialog();
                    dialog.Dispose();
                }
                finally
                {                                         
                    if (conn != null)
                    {
                        conn.Close();
                        conn.Dispose();
                    }
                }
                // This is null only if GetFENMEROConn failed. Otherwise it is the filled table, or
                // an empty or partial one after the dialog.
                return dtbl;
            }

            // Non-FENMERO layout. It builds the same four shapes, but the branch tables are read from
            // the scheduler database and filters are inlined as quoted literals instead of
            // parameters.
            DataTable dtblSlipSearch = null;

            // The four shapes mirror the FENMERO ones, but this layout stores the two sides in
            // LocationFrom and LocationTo rather than ContainerFrom and ContainerTo.
            if (!data.IsContainerFrom && !data.IsContainerTo)
            {
                Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                    "PBRFROM.Name BranchNameFrom, BRFROM.Name LocationNameFrom, " +
                    "PBRTO.Name BranchNameTo, BRTO.Name LocationNameTo " +
                    "FROM InventoryTransfer IT WITH(NOLOCK) LEFT OUTER JOIN " +
                    m_sSchedulerDatabase + ".dbo.ParentBranch PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                    "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.ParentBranch PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                    "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.Branch BRFROM WITH(NOLOCK) ON BRFROM.BranchID = IT.LocationFrom " +
                    "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.Branch BRTO WITH(NOLOCK) ON BRTO.BranchID = IT.LocationTo where 1=1";

            }
            if (data.IsContainerFrom && data.IsContainerTo)
            {
                Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                    "PBRFROM.Name BranchNameFrom, IT.ContainerCodeFrom LocationNameFrom, " +
                    "PBRTO.Name BranchNameTo, IT.ContainerCodeTo LocationNameTo " +
                    "FROM InventoryTransfer IT WITH(NOLOCK) LEFT OUTER JOIN " +
                    m_sSchedulerDatabase + ".dbo.ParentBranch PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                    "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.ParentBranch PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                    "LEFT OUTER JOIN Container BRFROM WITH(NOLOCK) ON BRFROM.ContainerID = IT.LocationFrom " +
                    "LEFT OUTER JOIN Container BRTO WITH(NOLOCK) ON BRTO.ContainerID = IT.LocationTo where 1=1";
            }
            if (data.IsContainerFrom && !data.IsContainerTo)
            {
                Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                    "PBRFROM.Name BranchNameFrom, IT.ContainerCodeFrom LocationNameFrom, " +
                    "PBRTO.Name BranchNameTo, BRTO.Name LocationNameTo " +
                    "FROM InventoryTransfer IT WITH(NOLOCK) LEFT OUTER JOIN " +
                    m_sSchedulerDatabase + ".dbo.ParentBranch PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                    "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.ParentBranch PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                    "LEFT OUTER JOIN Container BRFROM WITH(NOLOCK) ON BRFROM.ContainerID = IT.LocationFrom " +
                    "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.Branch BRTO WITH(NOLOCK) ON BRTO.BranchID = IT.LocationTo where 1=1";
            }
            if (!data.IsContainerFrom && data.IsContainerTo)
            {
                Query = "SELECT IT.InventoryTransferID, IT.InventoryTransferNumber, IT.Status, IT.DateCreated, " +
                   "PBRFROM.Name BranchNameFrom, BRFROM.Name LocationNameFrom, " +
                   "PBRTO.Name BranchNameTo, IT.ContainerCodeTo LocationNameTo " +
                   "FROM InventoryTransfer IT WITH(NOLOCK) LEFT OUTER JOIN " +
                   m_sSchedulerDatabase + ".dbo.ParentBranch PBRFROM WITH(NOLOCK) ON PBRFROM.BranchID = IT.BranchFrom " +
                   "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.ParentBranch PBRTO WITH(NOLOCK) ON PBRTO.BranchID = IT.BranchTo " +
                   "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.Branch BRFROM WITH(NOLOCK) ON BRFROM.BranchID = IT.LocationFrom " +
                   "LEFT OUTER JOIN Container BRTO WITH(NOLOCK) ON BRTO.ContainerID = IT.LocationTo where 1=1";
            }

            if (data.InventoryTransferNumber != null && data.InventoryTransferNumber.Trim().Length > 0)
            {
                // Doubling quotes keeps the value inside its literal, so O'Neil becomes 'O''Neil'.
                Query += " AND IT.InventoryTransferNumber = '" + data.InventoryTransferNumber.Replace("'", "''") + "'";
            }

            if (data.SearchStatusSpecified)
            {
                Query += " AND IT.Status = " + Convert.ToInt32(data.Status).ToString();
            }

            if (data.DateCreated != System.DateTime.MinValue)
            {
                Query += " AND IT.DateCreated >= " + SetDateSearch(data.DateCreated) +
                    " AND IT.DateCreated < " + SetDateSearch(data.DateCreated.AddDays(1));
            }
			// Here the no-filter values are the Guid.Empty string and "0". An empty string is not
			// skipped and adds a filter on ''.
			if(data.BranchFrom != System.Guid.Empty.ToString() && data.BranchFrom != "0")
			{
				Query += " AND IT.BranchFrom = '"+data.BranchFrom.ToString().Replace("'", "''")+"'";
			}
			if(data.LocationFrom != System.Guid.Empty.ToString() && data.LocationFrom != "0")
			{
				Query += " AND IT.LocationFrom = '"+data.LocationFrom.ToString().Replace("'", "''")+"'";
			}
			if(data.BranchTo != System.Guid.Empty.ToString() && data.BranchTo != "0")
			{
				Query += " AND IT.BranchTo = '"+data.BranchTo.ToString().Replace("'", "''")+"'";
			}
			if(data.LocationTo != System.Guid.Empty.ToString() && data.LocationTo != "0")
			{
				Query += " AND IT.LocationTo = '"+data.LocationTo.ToString().Replace("'", "''")+"'";
			}
			// As in the FENMERO branch, the container flags are always filtered, so the result matches
			// the chosen query shape.
			if(data.IsContainerFrom)
			{
				Query += " AND IT.IsContainerFrom = 1";
			}
            else
			{
				Query += " AND IT.IsContainerFrom = 0";
			}

			if(data.IsContainerTo)
			{
				Query += " AND IT.IsContainerTo = 1";
			}
			else
			{
				Query += " AND IT.IsContainerTo = 0";
			}
            


            Query += " ORDER BY IT.InventoryTransferNumber";

            // ExecuteRecord runs the text as built. Results are ordered by transfer number, as in
            // the FENMERO branch.
            dtblSlipSearch = ExecuteRecord(Query);
            
            // The table comes straight from ExecuteRecord, with no error dialog added in this
            // branch.
            return dtblSlipSearch;
        }
        #endregion

    }
}
