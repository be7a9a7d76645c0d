/*
 * Reads stained-glass lookup data from the connected database (clusters, cluster types, glass
 * pieces, bevel widths, unit types, display units and named dimension settings) and turns each row
 * into objects or strings; it also finds NFRC values for a window. Each SG reader takes m_oLocker,
 * builds a text command through DBFactory for m_ProviderType on pplusConn, fills a DataSet and
 * walks its first table. Any exception in a reader is swallowed, so the caller gets whatever was
 * collected so far, zero or an empty string. The GetNFRCValues overloads all lead to the
 * eight-output version. That version gets per-group values through BuildNFRCValueList, takes the
 * first cached group whose answers match the window, and copies that group's values out. Values
 * and groups are cached per NFRCWindow in _NFRCValueLookupCache and _NFRCGroupCache.
 */
namespace WeltaRia.Data
{
	#region using directives
	using System;
	using System.Data;
	using System.Data.Common;
	using System.Data.SqlClient;
	using System.Drawing;
	using System.IO;
	using System.Collections;
	using System.Collections.Generic;
	using System.Linq;

	using TormeVex;
	using WeltaRia;
	using WeltaRia.FeatureManagement;

	using System.Xml.Schema;
	using ZALDETIA.LocalDataAccess;
	using System.Runtime.Caching;
	using System.Threading;
	using IStockUnitDataAccess;
	using WebServices.Common;
	#endregion
	
	public partial class LocalDataAccess : IInternalDataAccess
	{
		#region "IDataAccess functions"
		/// <summary>
		/// Method GetSGClusterList retrieves the SG clusters from the data source.  
		/// Used by the Stained Glass Manager form to retrieve the collections
		/// of all LeadCames and all MullionCames
		/// </summary>
		/// <param name="sClusterType">the cluster type to filter by, or empty for all types</param>
		/// <returns>an array of SG objects</returns>
		public ArrayList GetSGClusterList(string sClusterType)
		{
			// The list is created before the query, so a failed query still returns a list rather
			// than null.
			ArrayList sgArray = new ArrayList();

			// m_oLocker serializes these readers' use of the shared connection pplusConn.
			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty collection.
				try
				{
					string sSql = "select * from SG_Clusters";
					// A null sClusterType throws here inside the try, and the caller gets an empty
					// list.
					if (sClusterType.Length > 0)
					{
						// The filter value is bound as @Type at the parameter step rather than
						// written into the text. The same Length test guards both steps, so the
						// placeholder and the parameter stay in step. For example, "Lead" gives
						// "select * from SG_Clusters where Type = @Type order by Name".
						sSql += " where Type = @Type";
					}
					sSql = sSql + " order by Name";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						if (sClusterType.Length > 0)
						{
							cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@Type", sClusterType));
						}
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								ClusterPiece cp;
								foreach (DataRow dr in ds.Tables[0].Rows)
								{
									cp = new ClusterPiece();
									// ID is parsed outside any inner try. A null or non-numeric ID
									// ends the loop through the outer catch, and the method
									// returns only the pieces added before that row.
									cp.FriendlyID = int.Parse(dr["ID"].ToString());
									// Each optional column has its own try, so a missing column or
									// bad value affects only that field. Name keeps the
									// ClusterPiece default on failure, while PartNumber and
									// Description fall back to "".
									try
									{
										cp.Name = dr["Name"].ToString();
									}
									catch { }

									try
									{
										cp.PartNumber = dr["PartNumber"].ToString();
									}
									catch
									{
										cp.PartNumber = "";
									}

									try
									{
										cp.Description = dr["Description"].ToString();
									}
									catch
									{
										cp.Description = "";
									}

									try
									{
										// A DBNull HasBevel leaves the default. Text that is not a
										// boolean makes TryParse produce false, which is then
										// stored.
										if (dr["HasBevel"] != System.DBNull.Value)
										{
											bool b;
											bool.TryParse(dr["HasBevel"].ToString(), out b);
											cp.HasBevel = b;
										}
									}
									catch
									{
										cp.HasBevel = false;
									}
	 
									try
									{
										if (dr["SolderCount"] != System.DBNull.Value)
										{
											int i;
											// The same rule applies to SolderCount: text that is
											// not an integer stores 0, and DBNull leaves the
											// default.
											int.TryParse(dr["SolderCount"].ToString(), out i);
											cp.SolderCount = i;
										}
									}
									catch
									{
										cp.SolderCount = 0;
									}

									try
									{
										if (dr["DXF"] != System.DBNull.Value)
										{
											// The DXF column holds bytes that UnZipDataByte
											// expands before they are stored on the piece. A cast
											// or unzip failure leaves DXF unset.
											cp.DXF = TormeVex.Zip.UnZipDataByte((byte[])dr["DXF"]);
										}
									}
									catch { }

									try
									{
										if (dr["DXFImage"] != System.DBNull.Value)
										{
											byte[] buff = TormeVex.Zip.UnZipDataByte((byte[])dr["DXFImage"]);

											// An empty decompressed buffer leaves Image unset, so
											// Bitmap is never handed a stream with no data.
											if (buff.Length > 0)
											{
												// The stream is not disposed here because a Bitmap
												// built from a stream needs that stream to stay open
												// for the bitmap's lifetime.
												MemoryStream ms = new MemoryStream(buff, true);
												ms.Write(buff, 0, buff.Length);
												cp.Image = new Bitmap(ms);
											}
										}
									}
									catch { }
									sgArray.Add(cp);
								}
							}
						}
					}
				}
				catch { }
			}
			return sgArray;
		}

        /// <summary>
        /// Method GetSGClusterTypes retrieves the SG cluster types from the data source.
        /// Used by the Stained Glass Manager form to retrieve the collections
        /// of all LeadCames and all MullionCames
        /// </summary>
        /// <returns>an array of cluster type names</returns>
        public ArrayList GetSGClusterTypes()
		{
			ArrayList sgArray = new ArrayList();

			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty collection.
				try
				{
					// There is no filter or ordering, so type names come back in the source's
					// order and duplicates are kept. Each row contributes its ClusterTypes column
					// as a string.
					string sSql = "select * from SG_ClusterTypes";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								foreach (DataRow dr in ds.Tables[0].Rows)
								{
									sgArray.Add(dr["ClusterTypes"].ToString());
								}
							}
						}
					}
				}
				catch { }
			}
			return sgArray;
		}

		/// <summary>
		/// Method GetStainedGlassList retrieves the stained glass pieces from the data source.  
		/// </summary>
		/// <returns>an array of SG objects</returns>
		public ArrayList GetStainedGlassList()
		{
			ArrayList sgArray = new ArrayList();

			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty collection.
				try
				{
					// Ordering by GlassID makes the list order follow the glass ID.
					string sSql = "select * from SG_Glass order by GlassID";

					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								foreach (DataRow dr in ds.Tables[0].Rows)
								{

									// tVal is shared scratch space for the GrainDirection and
									// Difficulty parses.
									float tVal = 0;

									WeltaRia.SGPiece sg = new WeltaRia.SGPiece();
									// GlassID and PartNumber are read outside any inner try. A
									// missing column or a bad ID ends the loop, and the method
									// returns only the pieces read before that row.
									sg.FriendlyID = int.Parse(dr["GlassID"].ToString());
									sg.PartNumber = dr["PartNumber"].ToString();

									try
									{
										if (dr["Thickness"] != System.DBNull.Value)
										{
											sg.Thickness = dr["Thickness"].ToString();	// cosmetic
										}
									}
									catch
									{ }

									try
									{
										if (dr["GlassImage"] != System.DBNull.Value)
										{
											byte[] buff = TormeVex.Zip.UnZipDataByte((byte[])dr["GlassImage"]);
											if (buff.Length > 0)
											{
												MemoryStream ms = new MemoryStream(buff, true);
												ms.Write(buff, 0, buff.Length);
												sg.Image = new Bitmap(ms);
											}
										}
									}
									catch
									{ }

									try
									{
										bool b;
										// The HasBevel column feeds CanBevel. Because TryParse is
										// part of the condition, unparsable text leaves CanBevel
										// at its default instead of writing false.
										if (dr["HasBevel"] != System.DBNull.Value && bool.TryParse(dr["HasBevel"].ToString(), out b))
										{
											sg.CanBevel = b;
										}
									}
									catch { }

									try
									{
										bool b;
										if (dr["HasGrain"] != System.DBNull.Value && bool.TryParse(dr["HasGrain"].ToString(), out b))
										{
											sg.HasGrain = b;
										}
									}
									catch
									{ }

									try
									{
										if (dr["GrainDirection"] != System.DBNull.Value)
										{
											// The property changes only when the text parses as a
											// float. For example, "abc" keeps the existing
											// GrainDirection, while "90" sets it to 90.
											tVal = sg.GrainDirection;
											if (float.TryParse(dr["GrainDirection"].ToString(), out tVal))
											{
												sg.GrainDirection = tVal;
											}
										}
									}
									catch
									{ }

									try
									{
										if (dr["Description"] != System.DBNull.Value)
										{
											sg.Description = dr["Description"].ToString();
										}
									}
									catch { }

									try
									{
										if (dr["Difficulty"] != System.DBNull.Value)
										{
											tVal = sg.Difficulty;
											if (float.TryParse(dr["Difficulty"].ToString(), out tVal))
											{
												sg.Difficulty = tVal;
											}
										}
									}
									catch { }

									try
									{
										if (dr["Color"] != System.DBNull.Value)
										{
											sg.Color = dr["Color"].ToString();
										}
									}
									catch { }

									try
									{
										// Columns.Contains lets a SG_Glass table without a Texture
										// column skip the field without raising an exception.
										if (dr.Table.Columns.Contains("Texture") && dr["Texture"] != System.DBNull.Value)
										{
											sg.Texture = dr["Texture"].ToString();
										}
									}
									catch { }

									// Name is read outside any inner try. If the column is
									// missing, the loop ends and only earlier pieces are returned.
									if (dr["Name"] != System.DBNull.Value)
									{
										sg.PartName = dr["Name"].ToString();
									}
									sgArray.Add(sg);
								}
							}
						}
					}
				}
				catch { }
			}
			return sgArray;
		}

        #region Stained glass bevel width list
        /// <summary>
        /// Method GetSGBevelWidthList retrieves the bevel width availability
        /// </summary>
        /// <returns>an ArrayList of bevel widths</returns>
        public ArrayList GetSGBevelWidthList()
		{
			ArrayList SGBevelWidthArray = new ArrayList();

			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty collection.
				try
				{
					string sSql = "SELECT * FROM SG_BevelWidth ";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								foreach (DataRow dr in ds.Tables[0].Rows)
								{
									string sWidth = "";
									try
									{
										// This is a direct cast, so a DBNull or non-string Width
										// throws and the entry becomes "". The list therefore
										// keeps exactly one entry per row, and a numeric Width
										// column yields "" for every row.
										sWidth = (string)dr["Width"];
									}
									catch { }
									SGBevelWidthArray.Add(sWidth);
								}
							}
						}
					}
				}
				catch { }
			}
			return SGBevelWidthArray;
		}
        #endregion

        /// <summary>
        /// Looks up the DimensionValue whose Dimension equals type and has two modes. For
        /// "TotalThickness" it returns 1 and writes the first raw value back into type. For any
        /// other name it parses each row's value, writes that text into type, and returns the
        /// number from the last row. Non-numeric text gives 0, as do no rows or a failure. For
        /// example, a single row holding "12.5" returns 12.5 and leaves type as "12.5".
        /// </summary>
        public double GetSGDimension(ref string type)
		{
			double dimensionvalue = 0;
			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return zero.
				try
				{
					string sSql = "SELECT SG_Dimension.DimensionValue FROM SG_Dimension WHERE (((SG_Dimension.Dimension)=@Dimension)) ";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						// A null type is bound as an empty string for the query.
						cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@Dimension", type ?? string.Empty));
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								// If the type requested is TotalThickness, it's a different type of query
								// One dimension is requested, and will be returned as the first value in a table.
								// Set dimensionvalue to 1 for success condition, and the value of the first return as the type
								// being queried. The calling function will have to check the string type parameter for the dimension
								// string returned.
								if (type.Equals("TotalThickness"))
								{
									dimensionvalue = 1;
									type = (string)ds.Tables[0].Rows[0].ItemArray[0];
								}
								else
								{
									foreach (DataRow dr in ds.Tables[0].Rows)
									{
										type = dr.ItemArray[0].ToString();
										if (!double.TryParse(type, out dimensionvalue))
										{
											dimensionvalue = 0;
										}
									}
								}
							}
						}
					}
				}
				catch { }
			}
			return dimensionvalue;
		}

		/// <summary>
		/// Returns true only when the UPDATE changed at least one row. A dimension name with no
		/// row, or any exception, returns false; no row is inserted.
		/// </summary>
		public bool SetSGDimension(string type, double dimensionvalue)
		{
			lock (m_oLocker)
			{
				int iRows = 0;
				try
				{
					string sSql = "UPDATE SG_Dimension SET DimensionValue = @DimensionValue WHERE Dimension = @Dimension";
					
					using (DbCommand myCommand = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						using (DbDataAdapter myDataAdapter = DBFactory.GetDataAdapter(this.m_ProviderType, myCommand))
						{
							// The update statement is set as the adapter's UpdateCommand so the
							// parameters and BuildCommand work on the same command object.
							myDataAdapter.UpdateCommand = myCommand;
							myDataAdapter.UpdateCommand.CommandType = CommandType.Text;

							myDataAdapter.UpdateCommand.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@DimensionValue", dimensionvalue));
							myDataAdapter.UpdateCommand.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@Dimension", type ?? string.Empty));

							// The object returned by DBFactory.BuildCommand is disposed once the
							// update has run. The update runs the command directly, not through
							// the adapter's Update.
							using (DBFactory.BuildCommand(this.m_ProviderType, myDataAdapter))
							{
								iRows = myDataAdapter.UpdateCommand.ExecuteNonQuery();
							}
						}
					}
				}
				catch { }
				if(iRows > 0)
				{
					return true;
				}
				return false;
			}
		}

		[Obsolete("SaveSGConfiguration is no longer supported and will not save any changes.", true)]
		public bool SaveSGConfiguration(ref int iID, string sFamily, Image oImg, string sXMLData, float fHeight, float fWidth, float fDim1, float fDim2, string sDescription)
		{
			return false;
		}

		[Obsolete("GetSGConfiguration is no longer supported and will return an empty list.", true)]
		public ArrayList GetSGConfiguration()
		{
			return new ArrayList();
		}

		/// <summary>
		/// Returns the DimensionValue of the first 'VisibleLayers' row. With no such row, Rows[0]
		/// throws, and the method returns "".
		/// </summary>
		public string GetDefaultVisibleLayers()
		{
			string strVisibleLayers = "";
			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty string.
				try
				{
					string sSql = "SELECT * FROM SG_Dimension WHERE (((SG_Dimension.Dimension)='VisibleLayers')) ";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds2 = new DataSet();
							da.Fill(ds2);

							strVisibleLayers = ds2.Tables[0].Rows[0]["DimensionValue"].ToString();
						}
					}
				}
				catch { }
			}
			return strVisibleLayers;
		}

		//  Configurator Specific Iops
		/// <summary>
		/// Function GetSGUnitTypes returns the allowles units
		/// </summary>
		/// <returns>ArrayList of units</returns>
		public ArrayList GetSGUnitTypes()
		{
			// Each SG_UnitType row adds its DisplayName. A DBNull or non-string value adds "", so
			// the count matches the row count.
			ArrayList unitTypes = new ArrayList();
			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty collection.
				try
				{
					string sSql = "SELECT * FROM SG_UnitType ";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								foreach (DataRow dr in ds.Tables[0].Rows)
								{
									string sUnitName = "";
									try
									{
										sUnitName = (string)dr["DisplayName"];
									}
									catch { }
									unitTypes.Add(sUnitName);
								}
							}
						}
					}
				}
				catch { }
			}
			return unitTypes;
		}

		public Hashtable GetSGDisplayUnits()
		{
			// Maps the second column of each row whose Dimension ends in "DisplayUnit" to the
			// integer parse of its third column. Columns are taken by position, so the result
			// depends on SG_Dimension's column order. A duplicate key or a non-integer value makes
			// Add throw, and only that row is skipped. For example, a row (…, "LengthDisplayUnit",
			// "2") adds "LengthDisplayUnit" → 2.
			Hashtable outHashTable = new Hashtable();
			lock (m_oLocker)
			{
				// Any database exceptions probably mean that the table doesn't exist.
				// Return an empty collection.
				try
				{
					string sSql = "SELECT * FROM SG_Dimension WHERE (((SG_Dimension.Dimension) like '%DisplayUnit')) ";
					using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sSql, this.pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd))
						{
							DataSet ds = new DataSet();
							da.Fill(ds);

							if (ds.Tables[0].Rows.Count > 0)
							{
								// When rows exist, the empty table is replaced with one sized to
								// the row count.
								outHashTable = new Hashtable(ds.Tables[0].Rows.Count);
								foreach (DataRow dr in ds.Tables[0].Rows)
								{
									try
									{
										outHashTable.Add(dr.ItemArray[1].ToString(), int.Parse(dr.ItemArray[2].ToString()));
									}
									catch { }
								}
							}
						}
					}
				}
				catch { }
			}
			return outHashTable;
		}
		#endregion

		#region "IAppDataAccess functions"
		/// <summary>
		/// Returns the first table of all rows from sTableName and hands the adapter back in
		/// oDataAdapter. The command and adapter are not disposed here because the caller keeps
		/// using the adapter. BuildCommand runs on the adapter before it is handed out.
		/// </summary>
		public System.Data.DataTable GetDataTable(string sTableName, out ArrayList oDataAdapter)
		{
            oDataAdapter = new ArrayList();
			DataTable dt;
			try
			{
                string sqlQueryString = "SELECT * FROM " + sTableName;
                DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sqlQueryString, this.pplusConn);
                cmd.CommandType = CommandType.Text;
                DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, cmd);
                DBFactory.BuildCommand(this.m_ProviderType, da);
                // The adapter is added before Fill. If Fill fails, oDataAdapter already holds the
                // adapter while the method returns null.
                oDataAdapter.Add(da);
				DataSet ds = new DataSet();
				da.Fill(ds);

				dt = ds.Tables[0];
				return dt;
			}
			catch { }
			return null;
		}

		/// <summary>
		/// AddSGData and the SG entry members after it return false or null without touching the
		/// data source.
		/// </summary>
		public bool AddSGData(string AddTo, object EntryObj)
		{
			return false;
		}

		public bool RemoveSGData(string RemoveFrom, string EntryName)
		{
			return false;
		}

		public object GetSGEntries(string EntryName)
		{
			return null;
		}

		public object GetSGData(string EntryName)
		{
			return null;
		}

		public Image GetSGPicture(string EntryName)
		{
			return null;
		}

		public bool RenameSGData(string RenameAt, string EntryPath, string NewEntry)
		{
			return false;
		}

		/// <summary>
		/// Method GetFieldForTable retrieves the field from the specified table using the specified criteria.  
		/// Used by Barlist UI.
		/// </summary>
		/// <param name="FieldName">the field to retrieve, typically a path</param>
		/// <param name="TableName">the table to retrieve it from</param>
		/// <param name="FilterField">the field to compare to retrieve the specific record</param>
		/// <param name="Criteria">the value to look up</param>
		/// <returns>the value of the record for the specified field, null if not found</returns>
		public object GetFieldForTable(string FieldName, string TableName, string FilterField, string Criteria)
		{
			// FieldName, TableName and FilterField are written into the SQL text, and only
			// Criteria is bound as a parameter. SqlServer gets "TOP 1" and MsSQLCompact gets "
			// LIMIT 1"; other providers get neither, but only the first row is read in any case.
			// For example, ("Path","Bars","Name","A") on SqlServer builds "select TOP 1 Path FROM
			// Bars WHERE Name = @Criteria".
			object returnValue = null;

			string sql = "select ";

			if (m_ProviderType == DataProviderType.SqlServer)
			{
				sql += "TOP 1 ";
			}

			sql += FieldName + " FROM ";
			sql += TableName;
			sql += " WHERE " + FilterField + " = @Criteria";

			if (m_ProviderType == DataProviderType.MsSQLCompact)
			{
				//return top 1
				sql += " LIMIT 1";
			}

			using (DbCommand testCommand = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
			{
				testCommand.CommandType = CommandType.Text;
				testCommand.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@Criteria", Criteria ?? string.Empty));
				try
				{
					using (DbDataReader testReader = testCommand.ExecuteReader())
					{
						if (testReader.Read())
						{
							// The value is returned as the reader gives it, so a null column
							// yields DBNull.Value. A null return means no row matched or the query
							// failed.
							returnValue = testReader[FieldName];
						}
					}
				}
				catch
				{
					returnValue = null;
				}	
			}
			return returnValue;
		}

		#endregion

		#region "Getting NFRC values"
		/// <summary>
		/// Returns only UFactor; the other outputs from the full overload are discarded.
		/// </summary>
		public bool GetNFRCValues(object SourceWindow, out float UFactor)
		{
			float tSHGC = -1;
			float tVT = -1;
			float tAL = -1;
			float tCR = -1;
			string peripheralData, extraFields;

			return (GetNFRCValues(SourceWindow, out UFactor, out tCR, out tSHGC, out tVT, out tAL, out extraFields, out peripheralData));
		}


        /// <summary>
        /// Delegates to DataAccessStatic with this connection and the dynamic column list
        /// m_oNFRCRatingsDynamicTableColumnList.
        /// </summary>
        public Dictionary<CommonLibrary.NFRCFields, string> GetNFRCLookupDataForRow(NFRCAnswerValues perfRowData)
        {
            return DataAccessStatic.GetNFRCLookupDataForRow(this.pplusConn, perfRowData, this.m_oNFRCRatingsDynamicTableColumnList);
        }


		/// <summary>
		/// Drops extraFields and returns CPD along with the five numeric values.
		/// </summary>
		public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL)
		{
			string tCPD;
			return (GetNFRCValues(SourceWindow, out UFactor, out CR, out SHGC, out VT, out AL, out tCPD));
		}

		public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL, out string CPD)
		{
			string extraFields;
			return (GetNFRCValues(SourceWindow, out UFactor, out CR, out SHGC, out VT, out AL, out extraFields, out CPD));
		}

		/// <summary>
		/// All outputs start at -1 or empty, so a false return leaves those values for callers to
		/// test.
		/// </summary>
		public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL, out string extraFields, out string CPD)
		{
			bool retValue = false;
			UFactor = -1F;
			CR = -1F;
			SHGC = -1F;
			VT = -1F;
			AL = -1F;
			extraFields = String.Empty;
			CPD = String.Empty;

			// SourceWindow must be an AWindow; any other type throws InvalidCastException here.
			Dictionary<int, NFRCValue2> uFactorList = BuildNFRCValueList((AWindow)SourceWindow);
			if (uFactorList != null && uFactorList.Keys.Count > 0)
			{
				List<NFRCGroup2> nfrcGroups = null;
				NFRCWindow nfrcWindow = new NFRCWindow((AWindow)SourceWindow);
				// A miss in _NFRCGroupCache leaves nfrcGroups null, so the groups are built and
				// then cached.
				this._NFRCGroupCache.TryGetValue(nfrcWindow, out nfrcGroups);

				if(nfrcGroups == null)
				{
					// The candidate group IDs are the keys of the value list.
					int[] alGroups = new int[uFactorList.Keys.Count];
					uFactorList.Keys.CopyTo(alGroups, 0);

					nfrcGroups = BuildNFRCGroupList(alGroups);

					List<WeltaRia.NFRCGroup2> shifted = new List<NFRCGroup2>(alGroups.Length);
					// Join walks alGroups as the outer sequence, so the groups follow alGroups
					// order. A group whose GroupID is not a key is dropped, and an ID shared by
					// several groups yields each of them.
					shifted = alGroups.Join(nfrcGroups, groupID => groupID, nfrcGroup => nfrcGroup.GroupID, (groupID, nfrcGroup) => nfrcGroup).ToList();

					if (shifted != null)
					{
						nfrcGroups = shifted;
					}

					// The group list is cached even when empty, so later calls for an equal
					// NFRCWindow skip BuildNFRCGroupList.
					this._NFRCGroupCache.Add(nfrcWindow, nfrcGroups);
				}

				NFRCGroup2 nfrcGroup = null;
				if (nfrcGroups != null)
				{
					// The first matching group wins, so the order set by the Join decides which
					// group applies when several match.
					foreach (NFRCGroup2 inloopNFRCGroup in nfrcGroups)
					{
						if (inloopNFRCGroup.MatchesWindowsCurrentAnswers(((AWindow)SourceWindow).QuestionGroups))
						{
							nfrcGroup = inloopNFRCGroup;
							break;
						}
					}
				}

				NFRCValue2 uFactors = null;
				// The matched group also needs an entry in uFactorList before any output is
				// replaced.
				if (nfrcGroup != null && uFactorList.TryGetValue(nfrcGroup.GroupID, out uFactors))
				{
					retValue = true;
					UFactor = uFactors.UFactor;
					CR = uFactors.CR;
					SHGC = uFactors.SHGC;
					VT = uFactors.VT;
					AL = uFactors.AL;
					extraFields = uFactors.ExtraFields;
					CPD = uFactors.CPD;
				}
			}

			return retValue;
		}

		/// <summary>
		/// Values are looked up only for schema V2_31 or later. Older schemas return an empty
		/// dictionary, which makes GetNFRCValues return false.
		/// </summary>
		private Dictionary<int, NFRCValue2> BuildNFRCValueList(AWindow SourceWindow)
		{
			Dictionary<int, NFRCValue2> uFactorList = new Dictionary<int, NFRCValue2>();
			if (m_eCurrentSchemaVersion >= DBSchemaVersions.V2_31)
			{
				// NFRC cache
				NFRCWindow nfrcWindow = new NFRCWindow(SourceWindow);
				// The in-memory cache is checked first. Otherwise values come from the disk store
				// when UseNfrcDiskCache allows it, or straight from the database.
				if (this._NFRCValueLookupCache.ContainsKey(nfrcWindow))
				{
					uFactorList = this._NFRCValueLookupCache[nfrcWindow];
				}
				else
				{
                    if (UseNfrcDiskCache())
                    {
                        // GetNfrcValuesFromNoSql returns an NFRCValueList, which the assignment
                        // here requires to be usable as Dictionary<int, NFRCValue2>.
                        uFactorList = GetNfrcValuesFromNoSql(nfrcWindow);
                    }
                    else
                    {
                        uFactorList = GetNFRCValuesFromDatabase(nfrcWindow);
                    }


					// Load the value list even if it's empty
					// Empty lists will prompt transparent bin update
					this._NFRCValueLookupCache.Add(nfrcWindow, uFactorList);
				}
			}
			return uFactorList;
		}

		/// <summary>
		/// Reads a serialized value list from a RaptorDB store under PKMDBPath\NFRC\Values, keyed
		/// by the window's ToString, while holding the global NFRC_VALUES_MUTEX. On a miss or read
		/// failure it loads from the database and writes the serialized list back under the mutex.
		/// If the mutex cannot be created or is not acquired within NFRC_MUTEX_TIMEOUT, the store
		/// is skipped for that step.
		/// </summary>
		private NFRCValueList GetNfrcValuesFromNoSql(NFRCWindow sourceWindow)
		{
			NFRCValueList foundValue = null;

			string nfrcDirectoryPath = System.IO.Path.Combine(this.PKMDBPath, @"NFRC\Values");

			using (Mutex nfrcMutex = CreateGlobalMutex(NFRC_VALUES_MUTEX))
			{
				if (nfrcMutex != null && nfrcMutex.WaitOne(NFRC_MUTEX_TIMEOUT))
				{
					try
					{
                        using (var nfrcNoSql = new RaptorDB.RaptorDBString32(nfrcDirectoryPath, false, false, true))
						{
                            try
							{
								byte[] binaryValue = null;
								// Get returning false for an absent key leaves foundValue null,
								// which triggers the database path below.
								if (nfrcNoSql.Get(sourceWindow.ToString(), out binaryValue))
								{
                                    foundValue = WeltaRia.NFRCValueList.LoadSerialization(binaryValue);
								}


							}
							catch (Exception e)
							{
								try
								{
									// Errors are appended to NFRC_VALUES_LOG.txt in the current
									// working directory, and a failure to log is ignored.
									using (System.IO.StreamWriter file = new System.IO.StreamWriter("NFRC_VALUES_LOG.txt", true))
									{
										file.WriteLine("[{0}] Error retrieving key: {1}", DateTime.Now, sourceWindow);
										file.WriteLine(e.ToString());
									}
								}
								catch
								{
									// do nothing
								}
							}
						}
					}
					finally
					{
						// Releasing in finally means an exception while opening the store still
						// frees the mutex before that exception leaves the method.
						nfrcMutex.ReleaseMutex();
					}
				}
			}

			// Empty lists will prompt transparent bin update
			// Add in empty lists
			if (foundValue == null)
			{
				// Lists loaded here are written to the store even when empty, so the next lookup
				// for this key finds them on disk.
				foundValue = GetNFRCValuesFromDatabase(sourceWindow);

				using (Mutex nfrcMutex = CreateGlobalMutex(NFRC_VALUES_MUTEX))
				{
					if (nfrcMutex != null)
					{
						// Serializing before waiting keeps the time spent holding the mutex down
						// to the store write.
						byte[] binaryValue = foundValue.GetBinarySerialization();
						if (nfrcMutex.WaitOne(NFRC_MUTEX_TIMEOUT))
						{
							try
							{
                                using (var nfrcNoSql = new RaptorDB.RaptorDBString32(nfrcDirectoryPath, false, false, false))
								{
                                    try
                                    {
										nfrcNoSql.Set(sourceWindow.ToString(), binaryValue);
                                        // Shutdown runs only after a successful Set. If Set
                                        // throws, the error is logged and only disposal of the
                                        // store runs.
                                        nfrcNoSql.Shutdown();
                                    }
									catch(Exception e)
									{
										try
										{
											using (System.IO.StreamWriter file = new System.IO.StreamWriter("NFRC_VALUES_LOG.txt", true))
											{
												file.WriteLine("[{0}] Error inserting key: {1}", DateTime.Now, sourceWindow.ToString());
												file.WriteLine(e.ToString());
											}
										}
										catch
										{
											// do nothing
										}
									}
								}
							}
							finally
							{
								nfrcMutex.ReleaseMutex();
							}
						}
					}

				}
			}


			// This returns the store's list on a hit and the database list otherwise.
			return foundValue;
		}
		#endregion
	}
}
