/*
 * Reads window configuration reference data from the local database and returns it as typed
 * objects: drawing offsets, window and window-set standards, their stored xml text, group and set
 * IDs, and the library and PK library objects built by the class factory. Most query methods take
 * m_oLocker, build a text command through DBFactory for m_ProviderType on pplusConn, and map each
 * row into a Standard or DrawingOffset. Two caches sit in front of the work: m_OffsetCache, keyed
 * by the five drawing-offset inputs, and the per-brand PK data cache, which GetPKLibrary fills on
 * a miss and then trims by least recent use. Schema version checks return empty results or fall
 * back to simpler queries on databases older than VERSION_7 or VERSION_19.
 */
using System;
using System.Data;
using System.Data.Common;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;
using System.Runtime.CompilerServices;
using System.Linq;

namespace WeltaRia.Data
{
	public partial class LocalDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
	{
        #region Paradigm+ Methods

        /// <summary>
        /// Returns true only when GetWindowExtraDimensionCallSizeAnswers yields at least one entry;
        /// the full lookup runs just to be counted, so its cost and any exception it throws pass
        /// straight through to the caller.
        /// </summary>
        public bool HasWindowExtraDimensionCallSizeAnswers(string ShortDescription, MeasurementTypes TargetDimensionKind)
	    {
	        var bRet = false;
	        if (GetWindowExtraDimensionCallSizeAnswers(ShortDescription, TargetDimensionKind).Count > 0)
	            bRet = true;

	        return bRet;
	    }

	    /// <summary>
	    /// Builds and caches the drawing offsets for one combination of series, product type,
	    /// shape, base product type and configuration. Each filter column matches either the given
	    /// ID or 0, so rows stored with 0 act as wildcards: for SeriesID 12, a row whose columns
	    /// are all 0 is returned along with rows written for series 12.
	    /// </summary>
	    public DrawingOffsetList GetDrawingOffsets(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
		{
			// Databases older than VERSION_7 get a new empty list that is not cached, so this
			// check runs on every call.
			if (m_eCurrentSchemaVersion < DBSchemaVersions.VERSION_7)
				return new DrawingOffsetList();

			lock (m_oLocker)
			{
				// The key joins the five inputs with "|"; series 12, product type 3, shape 1, base
				// type 0 and configuration 2 give "12|3|1|0|2". The separator keeps series 1 with
				// type 23 apart from series 12 with type 3.
				var bufferkey = SeriesID + "|" + (int)PType + "|" + (int)Shape + "|" + (int)BasePType + "|" + (int)PConf;
				// Only a null result triggers the query; an empty list from a combination with no
				// rows is cached like any other result.
				var ret = m_OffsetCache.GetData(bufferkey);
				if (ret == null)
				{
					ret = new DrawingOffsetList();
					var seriesid = SeriesID.ToString();
					var producttype = ((int)PType).ToString();
					var shapeid = ((int)Shape).ToString();
					var configid = ((int)PConf).ToString();
					var baseproducttype = ((int)BasePType).ToString();
					// The 0 that each filter column also accepts as its wildcard value.
					var emptyid = (0).ToString();

					var sql = "SELECT dof.*, doft.BackendName FROM DrawingOffsets as dof INNER JOIN DrawingOffsetTypes as doft on dof.OffsetTypeID = doft.ID WHERE ";
					sql += " (SeriesID = " + seriesid + " OR SeriesID = " + emptyid + ")";
					sql += " AND (ProductTypeID = " + producttype + " OR ProductTypeID = " + emptyid + ")";
					sql += " AND (ShapeID = " + shapeid + " OR ShapeID = " + emptyid + ")";
					sql += " AND (ProductConfigurationID = " + configid + " OR ProductConfigurationID = " + emptyid + ")";
					sql += " AND (BaseProductTypeID = " + baseproducttype + " OR BaseProductTypeID = " + emptyid + ")";
					using (var cmd = DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
					{
						using (var rdr = cmd.ExecuteReader())
						{
							while (rdr.Read())
							{
								// Offset type ID and backend name come from the joined
								// DrawingOffsetTypes row; the other IDs are copied back as stored,
								// so a caller can tell a wildcard row (0) from a specific one.
								var tmp = new DrawingOffset(Convert.ToInt32(rdr["OffsetTypeID"]), (string)rdr["BackendName"]);
								tmp.SeriesID = Convert.ToInt32(rdr["SeriesID"]);
								tmp.Shape = (WindowTypes)(Convert.ToInt32(rdr["ShapeID"]));
								tmp.ProductType = (ProductTypes)(Convert.ToInt32(rdr["ProductTypeID"]));
								tmp.BaseProductType = (ProductTypes)(Convert.ToInt32(rdr["BaseProductTypeID"]));
								tmp.ProductConfiguration = (ProductConfigurations)(Convert.ToInt32(rdr["ProductConfigurationID"]));
								// Convert.ToSingle narrows the stored value; a DBNull here throws
								// from Convert, and the exception leaves the method before
								// anything is cached for this key.
								tmp.Value = Convert.ToSingle(rdr["OffsetValue"]);
								ret.Add(tmp);
							}
						}
					}

					// The list is stored while the lock is still held, so a second thread waiting
					// on m_oLocker for the same key finds it cached and does not query again.
					m_OffsetCache.AddData(ret, bufferkey);
				}
				return ret;
			}
		}

		[Obsolete]
		public object GetAllWorkStations(int type)
		{
			throw new NotImplementedException("GetAllWorkStations is not implemented in local data access");
		}

        /// <summary>
        /// Returns the single library object that GetLibraryClass creates on first use, typed as
        /// object.
        /// </summary>
        public object GetLibrary()
        {
            return GetLibraryClass();
        }

        #endregion

        #region Functions
        /// <summary>
        /// Returns a PK library for an ID and class name, taken from the per-brand PK data cache
        /// when possible and otherwise created through the class factory. While CreatingPKCache is
        /// true the cache is never read, so each such call builds a new object.
        /// </summary>
        public object GetPKLibrary(int ID, string ClassName)
		{
			AVSAPKLibrary ret = null;
			// The cache for m_iCurrentBrandID; when it is null nothing is read from or added to
			// it.
			var cachedItems = DataAccessStatic.GetPKDataCache(m_oPKDataCache, m_iCurrentBrandID);
			// A hit needs all three: no cache build in progress, a cache for the brand, and an
			// entry under this ID and class name.
			if (this.CreatingPKCache == false && cachedItems != null && cachedItems.PKLibraryCacheClass.ContainsKeyPair(ID, ClassName)) //the creating flag is a janky thing to let us get first-time validation messages working 
			{
				ret = cachedItems.PKLibraryCacheClass[ID][ClassName].PKLibrary;
				DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.PKLibrary, ID + "/" + ClassName, true, ret, this.m_oAppConfig, this.CreatingPKCache, m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
			}
			else
			{
				// Reached on a miss and also whenever CreatingPKCache is true; in that second case
				// an existing entry is left as it is and the new object is returned without being
				// cached.
				ret = this.GetPKLibraryClass(ID, ClassName);
				// Only an absent entry is added, so a build-time call for a key already in the
				// cache never replaces it.
				if (cachedItems != null && !cachedItems.PKLibraryCacheClass.ContainsKeyPair(ID, ClassName))
				{
					DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.PKLibrary, ID + "/" + ClassName, false, ret, this.m_oAppConfig, this.CreatingPKCache, m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);

					//yeah this is kluge, because I want to keep the code changes minimal
					if (!cachedItems.PKLibraryCacheClass.ContainsKey(ID))
						cachedItems.PKLibraryCacheClass.Add(ID, new PKLibraryCacheInfoList(null));
					cachedItems.PKLibraryCacheClass[ID].Add(ClassName, new PKLibraryCacheInfo(ret, null, -1, ID, ClassName, m_iCurrentBrandID));
					DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.PKLibrary, ID + "/" + ClassName, ret, m_oAppConfig, m_iCurrentBrandID, -1);
					// The new entry is placed in AllCachedPKLibraries as well as under its ID and
					// class name.
					m_oPKDataCache.AllCachedPKLibraries.Add(cachedItems.PKLibraryCacheClass[ID][ClassName]);

					// Eviction runs only after an add, so cache size is checked when the cache
					// grows and not on hits.
					m_oPKDataCache.EvictLeastRecentlyUsedPKLibraries();
				}
			}

			return ret;
		}

		private AVSAPKLibrary GetPKLibraryClass(int ID, string ClassName)
		{
			// The ID is passed to the factory as text along with the class name and brand; the
			// cast throws InvalidCastException if the factory returns another type.
			return (AVSAPKLibrary)(moClassFactory.GetObject("pklibrary", ID.ToString(), ClassName, m_iCurrentBrandID));
		}

		
		/// <summary>
		/// Creates the library once and keeps it in libraryobject; later calls return the same
		/// instance without copying in the settings again. If the factory returns null the field
		/// stays null and the next call tries again.
		/// </summary>
		private AVSALibrary GetLibraryClass()
		{
			DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetLibraryClass");
			if (libraryobject == null)
			{
                libraryobject = (AVSALibrary)(moClassFactory.GetObject("library", m_iCurrentBrandID));
				if (libraryobject != null)
				{
					libraryobject.ParadigmPlusAppConfig = m_oAppConfig;
					libraryobject.DebugMode = debugmode;
					libraryobject.RemoteMode = false;
					libraryobject.clientInfo = oClientInfo;
					// The library gets this data access object and the user, quote and property
					// bag as they stand at first creation.
					libraryobject.DataAccess = this;
					libraryobject.UserObject = oUser;
					libraryobject.paradigmPerformanceList = ppl;
					libraryobject.PropertyBag = m_ahPropertyBag;
					libraryobject.Quote = m_oQuote;
					libraryobject.InSunRoomConfigurator = this.InSunRoomConfigurator;
				}
			}
			// The trace ends on every path, including when the factory returned null.
			DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
			return libraryobject;
		}

		/// <summary>
		/// Lists one window set's standards from two tables: windowsetstandards rows become
		/// WindowSetStandardType1, followed by windowsetstandards2 rows as WindowSetStandardType2.
		/// ExcludedGroups names groups whose windowsetstandards2 rows are left out; it does not
		/// filter the first table.
		/// </summary>
		public ZALDETIAArrayList3 GetAllWindowSetStandards(int WSID, ZALDETIAArrayList ExcludedGroups = null)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllWindowSetStandards");
				string CmdString;
				var myret = new StandardList();
				Standard MyStandard;
				double dr1;
				var myGuidArray = new ZALDETIAArrayList();

				//this bit is letting us exclude windowsetstandards by group at the time the library is invoked
				if (ExcludedGroups != null)
				{
					// Each excluded name is looked up in WindowSetStandardGroup for this WSID; a
					// name may give zero, one or several group GUIDs, and all of them are
					// collected in myGuidArray.
					foreach (string s in ExcludedGroups)
					{
						CmdString = "select groupid from WindowSetStandardGroup where GroupName = @GroupName and WindowSetID = " + WSID.ToString();
						using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
						{
							cmd.CommandType = CommandType.Text;
							var groupNameParam = cmd.CreateParameter();
							groupNameParam.ParameterName = "@GroupName";
							// A null name in the list is sent as an empty string.
							groupNameParam.Value = (object)s ?? string.Empty;
							cmd.Parameters.Add(groupNameParam);
							using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
							{
								var ds = new DataSet();
								adapter.Fill(ds);
								if (ds.Tables[0].Rows.Count > 0)
								{
									foreach (DataRow dr in ds.Tables[0].Rows)
									{
										// Each groupid is parsed from its text; a NULL groupid
										// gives an empty string, and new Guid throws
										// FormatException on it.
										myGuidArray.Add(new Guid(dr[0].ToString()));
									}
								}
							}
						}
					}
				}

				// The fuller query reads VisibleInConfigurator and numberwide. If executing it
				// fails, the catch reruns it without those columns and goodstuff stays false.
				CmdString = "select standardid, width, height, name, hashvalue, VisibleInConfigurator, numberwide from windowsetstandards where wsid = " + WSID.ToString() + " order by name";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;

					// goodstuff records whether the fuller query ran, and decides below whether
					// NumberWide and visibility are read from each row.
					IDataReader dr2 = null;
					var goodstuff = false;
					try
					{
						dr2 = cmd.ExecuteReader();
						goodstuff = true;
					}
					catch
					{
						//visibleinconfigurator may not be a column yet
						cmd.CommandText = "select standardid, width, height, name, hashvalue from windowsetstandards where wsid = " + WSID.ToString() + " order by name";
						// An exception from this fallback query is not caught here, so it leaves
						// the method; the lock statement still releases m_oLocker.
						dr2 = cmd.ExecuteReader();
					}

					using (dr2)
					{
						while (dr2.Read())
						{
							MyStandard = new Standard();
							// Height and width are read as double and cast to float, so any
							// precision beyond float is lost.
							dr1 = Convert.ToDouble(dr2["height"]);
							MyStandard.Height = (float)dr1;
							dr1 = Convert.ToDouble(dr2["Width"]);
							MyStandard.Width = (float)dr1;
							MyStandard.ID = new Guid(dr2["StandardID"].ToString());
							MyStandard.Name = (string)dr2["Name"];
							MyStandard.standardType = StandardTypes.WindowSetStandardType1;
							MyStandard.HashCode = Convert.ToInt32(dr2["HashValue"]);

							// With the fuller query, 1 in VisibleInConfigurator means visible, any
							// other number hidden, and NULL leaves Visible as the new Standard
							// sets it. NumberWide is read inside the same try, so a failing
							// NumberWide conversion also ends in the catch and marks the row
							// visible. With the fallback query every row is hidden.
							if (goodstuff)
							{
								try
								{
									MyStandard.NumberWide = Convert.ToInt32(dr2["NumberWide"]);
									if (dr2["VisibleInConfigurator"] != System.DBNull.Value)
									{
										if (Convert.ToInt32(dr2["VisibleInConfigurator"]) == 1)
											MyStandard.Visible = true;
										else
											MyStandard.Visible = false;
									}
								}
								catch
								{
									//value in visibleinconfigurator column not initialized... all such values are visible
									MyStandard.Visible = true;
								}
							}
							else
							{
								//column not existing on object or in database...
								MyStandard.Visible = false;
							}
							myret.Add(MyStandard);
						}
					}
				}

				//this bit covers data assigned to a Windowset, but with said data assigned to a grouping that we are not interested in
				try
				{
					// Any exception from here to the end of the second table is caught and
					// discarded, so the caller gets the first-table rows plus whatever
					// second-table rows were added before it. This table's hash column is
					// hashcode, not hashvalue.
					CmdString = "select standardid, width, height, name, hashcode, numberwide from windowsetstandards2 where wsid = " + WSID.ToString();
					// With GUIDs a and b the clause becomes " and GroupID not in(a,b)", each
					// written in the provider's GUID literal form from DBFactory.GetGuidSyntax,
					// with a comma after every GUID but the last. Under SQL's NOT IN rules a row
					// with a NULL GroupID does not pass this test, so such rows are dropped only
					// when the clause is present.
					if (myGuidArray.Count > 0)
					{
						CmdString = CmdString + " and GroupID not in(";
						for (var k = 0; k < myGuidArray.Count; k++)
						{
							// The list holds objects, so each is turned back into a Guid through
							// its text.
							var curguid = new Guid(myGuidArray[k].ToString());
							if (k == (myGuidArray.Count - 1))
								CmdString = CmdString + DBFactory.GetGuidSyntax(m_ProviderType, curguid);
							else
								CmdString = CmdString + DBFactory.GetGuidSyntax(m_ProviderType, curguid) + ",";
						}
						CmdString = CmdString + ")";
					}
					CmdString = CmdString + " order by name";
					using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						using (var dr3 = cmd.ExecuteReader())
						{
							while (dr3.Read())
							{
								MyStandard = new Standard();
								dr1 = Convert.ToDouble(dr3["height"]);
								MyStandard.Height = Convert.ToSingle(dr1);
								dr1 = Convert.ToDouble(dr3["Width"]);
								MyStandard.Width = Convert.ToSingle(dr1);
								MyStandard.ID = new Guid(dr3["StandardID"].ToString());
								MyStandard.Name = (string)dr3["Name"];
								MyStandard.standardType = StandardTypes.WindowSetStandardType2;
								MyStandard.HashCode = Convert.ToInt32(dr3["HashCode"]);
								MyStandard.NumberWide = Convert.ToInt32(dr3["NumberWide"]);
								// Every row from the second table is marked visible.
								MyStandard.Visible = true;

								myret.Add(MyStandard);
							}
						}
					}
				}
				catch
				{
				}

				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return myret;
			}
		}

		/// <summary>
		/// Returns dtEffectiveDate once it holds anything but DateTime.MinValue; otherwise it
		/// returns today's date with no time part, read again on each get.
		/// </summary>
		public DateTime EffectiveOrCurrentDate
		{
			get
			{
				if (dtEffectiveDate != DateTime.MinValue)
					return dtEffectiveDate;
				else
					return DateTime.Today;
			}
		}

		/// <summary>
		/// Returns all standards for the window ID, ordered by name, with no group filter.
		/// </summary>
		public ZALDETIAArrayList3 GetAllWindowStandards(int WID)
		{
			string CmdString;
			CmdString = "SELECT * FROM WindowStandards WHERE WindowStandards.WID = " + WID.ToString() + " ORDER BY WindowStandards.Name";
			return GetAllWindowStandards(CmdString);
		}

		/// <summary>
		/// From VERSION_19 on, results are limited to groups that match series, product type, shape
		/// and base product type exactly. The configuration matches either the given ID or NULL, so
		/// NULL works as a wildcard in that column only. Older schemas use the WID-only query and
		/// ignore the other arguments.
		/// </summary>
		public ZALDETIAArrayList3 GetAllWindowStandards(int WID, int SeriesID, int ProductTypeID, int ShapeID, int BaseProductTypeID, int ProductConfigID)
		{
			if (m_eCurrentSchemaVersion >= DBSchemaVersions.VERSION_19)
			{
				string CmdString;
				CmdString = "SELECT WindowStandards.* FROM WindowStandards INNER JOIN WindowStandardGroups on WindowStandardGroups.GroupID = WindowStandards.GroupID WHERE WindowStandards.WID = " + WID.ToString() + " AND WindowStandardGroups.SeriesID = " + SeriesID.ToString() + " AND WindowStandardGroups.ProductTypeID = " + ProductTypeID.ToString() + " AND WindowStandardGroups.ShapeID = " + ShapeID.ToString() + " AND WindowStandardGroups.BaseProductTypeID = " + BaseProductTypeID.ToString() + " AND (WindowStandardGroups.ProductConfigID = " + ProductConfigID.ToString() + " OR WindowStandardGroups.ProductConfigID IS NULL) ORDER BY WindowStandards.Name";
				return GetAllWindowStandards(CmdString);
			}
			else
			{
				return GetAllWindowStandards(WID);
			}
		}

		/// <summary>
		/// Shared row mapper for both public overloads; CmdString must select at least height,
		/// Width, StandardID, Name and HashValue. Unlike the window-set readers it sets no
		/// standardType.
		/// </summary>
		private ZALDETIAArrayList3 GetAllWindowStandards(string CmdString)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllWindowStandards");
				StandardList myret = new StandardList();
				Standard MyStandard;
				double dr1;
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						var ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							foreach (DataRow dr in ds.Tables[0].Rows)
							{
								MyStandard = new Standard();
								dr1 = Convert.ToDouble(dr["height"]);
								MyStandard.Height = (float)dr1;
								dr1 = Convert.ToDouble(dr["Width"]);
								MyStandard.Width = (float)dr1;
								MyStandard.ID = new Guid(dr["StandardID"].ToString());
								MyStandard.Name = (string)dr["Name"];
								MyStandard.HashCode = Convert.ToInt32(dr["HashValue"]);
								// GroupID and VisibleInConfigurator may fail to read: a missing
								// column, or a NULL GroupID whose empty text makes new Guid throw,
								// lands in the catch and marks the row visible. A GroupID parsed
								// before the failure stays set.
								try
								{
									MyStandard.GroupID = new Guid(dr["GroupID"].ToString());
									if (dr["VisibleInConfigurator"] != System.DBNull.Value)
									{
										if (Convert.ToInt32(dr["VisibleInConfigurator"]) == 1)
											MyStandard.Visible = true;
										else
											MyStandard.Visible = false;
									}
								}
								catch
								{
									MyStandard.Visible = true;
								}
								myret.Add(MyStandard);
							}
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return myret;
			}
		}

		public Guid AddWindowSetStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("addwindowsetstandard is not implemented in local data access");

			}
		}

		public Guid EditWindowSetStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("editwindowsetstandard is not implemented in local data access");
			}
		}

		public Guid AddWindowSetStandard2(Guid StandardID, string Name, float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("addwindowsetstandard2 is not implemented in local data access");

			}
		}

		public Guid EditWindowSetStandard2(Guid StandardID, string Name, float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("editwindowsetstandard2 is not implemented in local data access");
			}
		}

		public void RenameWindowSetStandard(Guid StandardID, string Name)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("renamewindowsetstandard is not implemented in local data access");
			}
		}

		public void DeleteWindowSetStandard(Guid StandardID)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("deletewindowsetstandard is not implemented in local data access");
			}
		}

		public Guid AddWindowStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WID, int WSID, Guid GroupID)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("addwindowstandard is not implemented in local data access");
			}
		}

		public Guid EditWindowStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WID, int WSID, Guid GroupID)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("editwindowstandard is not implemented in local data access");
			}
		}

		public void RenameWindowStandard(Guid StandardID, string Name)
		{
			lock (m_oLocker)
			{
				throw new NotImplementedException("renamewindowstandard is not implemented in local data access");
			}
		}

		/// <summary>
		/// Returns the stored xml of one window-set standard, or an empty string when no row
		/// matches. Only the first row is used, and a NULL xml value makes the string cast throw.
		/// </summary>
		public string GetWindowSetStandard(Guid StandardID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetStandard");
				string CmdString;
				DataSet ds;
				string ret = "";
				CmdString = "select xml from windowsetstandards where standardid = '" + StandardID.ToString() + "'";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							ret = (string)ds.Tables[0].Rows[0][0];
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return ret;
			}
		}

		[Obsolete]
		public string GetWindowSetStandard2(Guid StandardID)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Reads one standard from windowsetstandards2 as WindowSetStandardType2 and returns null
		/// when no row matches. If several rows share the ID, the last one read is returned,
		/// because each row replaces ret.
		/// </summary>
		public object GetWindowSetStandard2Class(Guid StandardID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetStandard2Class");
				string CmdString;
				DataSet ds;
				Standard ret = null;
				CmdString = "select standardid, width, height, name, hashcode, numberwide from windowsetstandards2 where standardid = '" + StandardID.ToString() + "'";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							foreach (DataRow dr in ds.Tables[0].Rows)
							{
								ret = new Standard();
								double dr1 = Convert.ToDouble(dr["height"]);
								ret.Height = Convert.ToSingle(dr1);
								dr1 = Convert.ToDouble(dr["Width"]);
								ret.Width = Convert.ToSingle(dr1);
								ret.ID = new Guid(dr["StandardID"].ToString());
								ret.Name = (string)dr["Name"];
								ret.standardType = StandardTypes.WindowSetStandardType2;
								ret.HashCode = Convert.ToInt32(dr["HashCode"]);
								ret.NumberWide = Convert.ToInt32(dr["NumberWide"]);
								ret.Visible = true;
							}
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return ret;
			}
		}

		/// <summary>
		/// The same mapping for windowsetstandards, typed WindowSetStandardType1 and marked visible
		/// whatever VisibleInConfigurator holds, unlike GetAllWindowSetStandards.
		/// </summary>
		public object GetWindowSetStandardClass(Guid StandardID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetStandardClass");
				DataSet ds;
				Standard ret = null;
				string CmdString = "select standardid, width, height, name, hashvalue, numberwide from windowsetstandards where standardid = '" + StandardID.ToString() + "'";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							foreach (DataRow dr in ds.Tables[0].Rows)
							{
								ret = new Standard();
								double dr1 = Convert.ToDouble(dr["height"]);
								ret.Height = Convert.ToSingle(dr1);
								dr1 = Convert.ToDouble(dr["Width"]);
								ret.Width = Convert.ToSingle(dr1);
								ret.ID = new Guid(dr["StandardID"].ToString());
								ret.Name = (string)dr["Name"];
								ret.standardType = StandardTypes.WindowSetStandardType1;
								ret.HashCode = Convert.ToInt32(dr["hashvalue"]);
								ret.NumberWide = Convert.ToInt32(dr["NumberWide"]);
								ret.Visible = true;
							}
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return ret;
			}
		}

		/// <summary>
		/// Returns Guid.Empty when no row matches; a NULL GroupID becomes empty text, and new Guid
		/// throws FormatException on it.
		/// </summary>
		public Guid GetWindowStandardGroupID(Guid StandardID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowStandardGroupID");
				DataSet ds;
				Guid ret = Guid.Empty;
				string CmdString = "select GroupID from windowstandards where standardid = '" + StandardID.ToString() + "'";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							ret = new Guid(ds.Tables[0].Rows[0][0].ToString());
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return ret;
			}
		}

		/// <summary>
		/// Window counterpart of GetWindowSetStandard: reads xml from windowstandards and returns
		/// an empty string when no row matches.
		/// </summary>
		public string GetWindowStandard(Guid StandardID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowStandard");
				DataSet ds;
				string ret = "";
				string CmdString = "select xml from windowstandards where standardid = '" + StandardID.ToString() + "'";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							ret = (string)ds.Tables[0].Rows[0][0];
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return ret;
			}
		}

		/// <summary>
		/// Returns the owning window set's ID, or 0 when no row matches, so a missing standard and
		/// a set whose ID is 0 look the same to the caller.
		/// </summary>
		public int GetWindowsetStandardWSID(Guid StandardID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowsetStandardWSID");
				DataSet ds;
				int ret = 0;
				string CmdString = "select WSID from WindowSetStandards where StandardID = '" + StandardID.ToString() + "'";
				using (var cmd = DBFactory.GetCommand(m_ProviderType, CmdString, pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					using (var adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
					{
						ds = new DataSet();
						adapter.Fill(ds);
						if (ds.Tables[0].Rows.Count > 0)
						{
							ret = Convert.ToInt32(ds.Tables[0].Rows[0][0]);
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return ret;
			}
		}

		#endregion
	}
}
