/*
 * Reads and writes the SG tables of a SQL Server database. Catalogue queries turn rows of
 * SG_Clusters, SG_Glass and the lookup tables into ClusterPiece and SGPiece objects, string lists
 * and a unit hashtable, and SG_Dimension holds named settings that are read and updated by name. A
 * second group of methods keeps a tree in SG_Database, one row per backslash-joined path, each row
 * holding zipped Entries (child names), SG data and a Picture; AddSGData, RemoveSGData and
 * RenameSGData change rows, rewrite the parent's entry list and clear the _cachedSGEntries
 * dictionary that GetSGEntries reads from. Most public methods run under the m_sLocker lock, open
 * a new connection from GetSQLConnection on each call and swallow errors, returning an empty or
 * default value. GetDataTable and the deferred conversion loader take no lock, and the loader
 * keeps its list in m_lDeferredConversionData once it is first set.
 */
using TormeVex;
using WeltaRia;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IInternalDataAccess, IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        #region IDataAccess Implementation (Group: SG)
        /// <summary>
        /// Gets the list of list of Cluster pieces
        /// </summary>
        /// <param name="sClusterType">extracts cluster pieces of given cluster type. If empty, return all cluster pieces</param>
        /// <returns>Arraylist of ClusterPieces (ClusterPiece)</returns>
        public ArrayList GetSGClusterList(string sClusterType)
        {
            // Returned as it stands if anything below throws, so callers get an empty or partly
            // filled list rather than an exception.
            ArrayList oRet = new ArrayList();

            // Serializes this call with every other method on this instance that locks m_sLocker,
            // so only one of them talks to the database at a time.
            lock (this.m_sLocker)
            {
                try
                {
                    // NOLOCK reads without waiting on row locks, so results can include
                    // uncommitted changes made by other sessions.
                    string sSQL = "select * from SG_Clusters  with (NOLOCK) ";
                    // A non-empty type adds a filter and an empty string returns every cluster. A
                    // null type throws here inside the try, and the method returns an empty list.
                    if (sClusterType.Length > 0)
                    {
                        sSQL = sSQL + " where Type = @Type";
                    }
                    sSQL = sSQL + " order by Name";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlCommand oSqlCommand = new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text };
                        if (sClusterType.Length > 0)
                        {
                            // The parameter is added only when the WHERE clause was appended,
                            // which keeps the SQL text and the parameter list in step.
                            oSqlCommand.Parameters.AddWithValue("@Type", sClusterType);
                        }
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(oSqlCommand);
                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_Clusters");

                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                ClusterPiece oClusterPiece = new ClusterPiece();
                                // ID is parsed outside any inner try. A row whose ID is not an
                                // integer throws to the outer catch, which ends the loop: with
                                // rows whose IDs are 4, 7, x and 9, only the pieces for 4 and 7
                                // are returned.
                                oClusterPiece.FriendlyID = int.Parse(dr["ID"].ToString());
                                // Each remaining column is read in its own try, so a bad or
                                // missing column loses only that field and the catch puts in a
                                // fallback; Name has none and keeps whatever ClusterPiece sets by
                                // default.
                                try
                                {
                                    oClusterPiece.Name = dr["Name"].ToString();
                                }
                                catch
                                {
                                }
                                try
                                {
                                    oClusterPiece.PartNumber = dr["PartNumber"].ToString();
                                }
                                catch
                                {
                                    oClusterPiece.PartNumber = "";
                                }
                                try
                                {
                                    oClusterPiece.Description = dr["Description"].ToString();
                                }
                                catch
                                {
                                    oClusterPiece.Description = "";
                                }
                                try
                                {
                                    // bool.Parse accepts the True/False text that a SQL bit column
                                    // converts to. A DBNull converts to an empty string, which
                                    // throws and falls back to false.
                                    oClusterPiece.HasBevel = bool.Parse(dr["HasBevel"].ToString());
                                }
                                catch
                                {
                                    oClusterPiece.HasBevel = false;
                                }
                                try
                                {
                                    // The integer columns all follow one pattern: DBNull, or text
                                    // that is not a whole number such as 12.5, throws in int.Parse
                                    // and the field becomes 0.
                                    oClusterPiece.SolderCount = int.Parse(dr["SolderCount"].ToString());
                                }
                                catch
                                {
                                    oClusterPiece.SolderCount = 0;
                                }
                                try
                                {
                                    oClusterPiece.GlassPieces = int.Parse(dr["GlassPieces"].ToString());
                                }
                                catch
                                {
                                    oClusterPiece.GlassPieces = 0;
                                }
                                try
                                {
                                    oClusterPiece.CamingTotalLength = int.Parse(dr["CamingTotalLength"].ToString());
                                }
                                catch
                                {
                                    oClusterPiece.CamingTotalLength = 0;
                                }
                                try
                                {
                                    oClusterPiece.CamingArchedPieces = int.Parse(dr["CamingArchedPieces"].ToString());
                                }
                                catch
                                {
                                    oClusterPiece.CamingArchedPieces = 0;
                                }
                                try
                                {
                                    oClusterPiece.CamingPieces = int.Parse(dr["CamingPieces"].ToString());
                                }
                                catch
                                {
                                    oClusterPiece.CamingPieces = 0;
                                }
                                try
                                {
                                    // DXF is stored zipped. A DBNull value fails the byte[] cast
                                    // and leaves DXF at its default.
                                    oClusterPiece.DXF = Zip.UnZipDataByte((byte[])dr["DXF"]);
                                }
                                catch
                                {
                                }
                                try
                                {
                                    byte[] thumbnail = Zip.UnZipDataByte((byte[])dr["DXFImage"]);
                                    // An empty thumbnail leaves Image unset, so no Bitmap is built
                                    // from a zero-length stream.
                                    if (thumbnail.Length > 0)
                                    {
                                        // The stream wraps the decompressed bytes and is not
                                        // disposed, because a Bitmap built from a stream needs
                                        // that stream for its whole lifetime.
                                        MemoryStream oImgStream = new MemoryStream(thumbnail, true);
                                        oImgStream.Write(thumbnail, 0, thumbnail.Length);
                                        oClusterPiece.Image = new Bitmap(oImgStream);
                                    }
                                }
                                catch
                                {
                                }
                                // A piece is added even when some optional fields fell back to
                                // defaults.
                                oRet.Add(oClusterPiece);
                            }
                        }
                    }
                }
                catch
                {
                }
            }

            return oRet;
        }
        /// <summary>
        /// gets all cluster types
        /// </summary>
        /// <returns>Arralist of cluster types(string)</returns>
        public ArrayList GetSGClusterTypes()
        {
            ArrayList oRet = new ArrayList();

            lock (this.m_sLocker)
            {
                try
                {
                    // No ORDER BY is given, so the list follows whatever order the server returns.
                    string sSQL = "select * from SG_ClusterTypes with (NOLOCK) ";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });
                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_ClusterTypes");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                // Each row adds its ClusterTypes text, and a DBNull becomes an
                                // empty string. If the column is missing, the first row throws to
                                // the catch and the list comes back empty.
                                oRet.Add(dr["ClusterTypes"].ToString());
                            }
                        }
                    }
                }
                catch { }
            }
            return oRet;
        }
        /// <summary>
        /// gets all stained glass for this database
        /// </summary>
        /// <returns>ArrayList of stained glass pieces(SGPiece)</returns>
        public System.Collections.ArrayList GetStainedGlassList()
        {
            ArrayList oRet = new ArrayList();

            lock (this.m_sLocker)
            {
                try
                {
                    // Ordered by GlassID, the same column that is parsed into FriendlyID below.
                    string sSQL = "select * from SG_Glass with (NOLOCK)  order by GlassID";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });
                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_Glass");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                // Scratch value shared by the GrainDirection and Difficulty parses
                                // in this row.
                                float flTemp = 0;
                                SGPiece piTemp = new SGPiece();
                                // GlassID, PartNumber and Name are read without inner try blocks.
                                // A bad value or a missing column in any row ends the loop through
                                // the outer catch, and only the pieces already added are kept.
                                piTemp.FriendlyID = int.Parse(dr["GlassID"].ToString());
                                piTemp.PartNumber = dr["PartNumber"].ToString();
                                try
                                {
                                    // Each optional column is guarded by a DBNull test and by its
                                    // own try, so a null leaves the property at the value SGPiece
                                    // starts with.
                                    if (dr["Thickness"] != System.DBNull.Value)
                                    {
                                        piTemp.Thickness = dr["Thickness"].ToString();
                                    }
                                }
                                catch
                                {
                                }
                                try
                                {
                                    if (dr["GlassImage"] != System.DBNull.Value)
                                    {
                                        byte[] oBytes = Zip.UnZipDataByte((byte[])dr["GlassImage"]);
                                        if (oBytes.Length > 0)
                                        {
                                            MemoryStream oImgStream = new MemoryStream(oBytes, true);
                                            oImgStream.Write(oBytes, 0, oBytes.Length);
                                            piTemp.Image = new Bitmap(oImgStream);
                                        }
                                    }
                                }
                                catch
                                {
                                }

                                try
                                {
                                    // HasBevel feeds CanBevel. TryParse leaves the default in
                                    // place when the text is neither True nor False.
                                    if ((dr["HasBevel"] != System.DBNull.Value) && bool.TryParse(dr["HasBevel"].ToString(), out bool bHasBevel))
                                    {
                                        piTemp.CanBevel = bHasBevel;
                                    }
                                }
                                catch
                                {
                                }
                                try
                                {
                                    if ((dr["HasGrain"] != System.DBNull.Value) && bool.TryParse(dr["HasGrain"].ToString(), out bool bHasGrain))
                                    {
                                        piTemp.HasGrain = bHasGrain;
                                    }
                                }
                                catch { }
                                try
                                {
                                    if (dr["GrainDirection"] != System.DBNull.Value)
                                    {
                                        // Only a successful TryParse writes GrainDirection. For
                                        // example, 45 sets 45.0, while text that does not parse
                                        // leaves the existing value unchanged.
                                        flTemp = piTemp.GrainDirection;
                                        if (float.TryParse(dr["GrainDirection"].ToString(), out flTemp))
                                        {
                                            piTemp.GrainDirection = flTemp;
                                        }
                                    }
                                }
                                catch { }
                                try
                                {

                                    if (dr["Description"] != System.DBNull.Value)
                                    {
                                        piTemp.Description = dr["Description"].ToString();
                                    }
                                }
                                catch
                                {

                                }
                                try
                                {
                                    if (dr["Difficulty"] != System.DBNull.Value)
                                    {
                                        // Uses the same pattern as GrainDirection: Difficulty
                                        // changes only when the text parses as a float.
                                        flTemp = piTemp.Difficulty;
                                        if (float.TryParse(dr["Difficulty"].ToString(), out flTemp))
                                        {
                                            piTemp.Difficulty = flTemp;
                                        }
                                    }
                                }
                                catch
                                {

                                }
                                try
                                {
                                    if (dr["Color"] != System.DBNull.Value)
                                    {
                                        piTemp.Color = dr["Color"].ToString();
                                    }
                                }
                                catch
                                {

                                }
                                try
                                {
                                    // Texture is the only column checked for existence first, so
                                    // an SG_Glass table without it still loads; the other optional
                                    // columns rely on their try blocks instead.
                                    if (dr.Table.Columns.Contains("Texture") && (dr["Texture"] != System.DBNull.Value))
                                    {
                                        piTemp.Texture = dr["Texture"].ToString();
                                    }
                                }
                                catch { }
                                // A DBNull Name leaves PartName at its default. A missing Name
                                // column ends the loop as described above.
                                if (dr["Name"] != System.DBNull.Value)
                                {
                                    piTemp.PartName = dr["Name"].ToString();
                                }
                                oRet.Add(piTemp);
                            }
                        }
                    }
                }
                catch
                {

                }
            }
            return oRet;
        }
        /// <summary>
        /// gets the dimension value for the dimension type
        /// </summary>
        /// <param name="type">dimension type of the dimension</param>
        /// <returns>double value of the dimension</returns>
        public double GetSGDimension(ref string type)
        {
            // Stays 0 when no row matches, the query throws, or the stored text is not numeric.
            double dimensionvalue = 0;

            lock (this.m_sLocker)
            {
                try
                {
                    string sSQL = "SELECT SG_Dimension.DimensionValue FROM SG_Dimension with (NOLOCK)  WHERE (((SG_Dimension.Dimension)=@Dimension)) ";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlCommand oSqlCommand = new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text };
                        // A null type is sent as an empty string, which matches only a row whose
                        // Dimension is empty.
                        oSqlCommand.Parameters.AddWithValue("@Dimension", type ?? string.Empty);
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(oSqlCommand);
                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_Dimension");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            // If several rows share the name, the last row read decides both the
                            // result and the value written back to type.
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                // The ref argument is overwritten with the text of DimensionValue,
                                // so after a match the caller's variable holds the stored value
                                // and not the dimension name. For example, a match whose stored
                                // value is 0.25 returns 0.25 and leaves type as "0.25". When
                                // nothing matches, type is left unchanged.
                                type = dr.ItemArray[0].ToString();
                                // The one-argument TryParse uses the current culture, so the
                                // stored text has to use that culture's decimal separator to
                                // parse.
                                if (!double.TryParse(type, out dimensionvalue))
                                {
                                    dimensionvalue = 0;
                                }
                            }
                        }
                    }
                }
                catch
                {

                }
            }
            return dimensionvalue;
        }

        /// <summary>
        /// Updates an existing SG_Dimension row and reports whether any row changed. It never
        /// inserts, so a dimension name that is not in the table returns false. A null type is sent
        /// as an empty string, and any error is swallowed and also gives false.
        /// </summary>
        public bool SetSGDimension(string type, double dimensionvalue)
        {
            lock (this.m_sLocker)
            {
                int iNumInserted = 0;

                try
                {
                    string sSQL = "UPDATE SG_Dimension SET DimensionValue = @DimensionValue WHERE Dimension = @Dimension";
                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlCommand oSQLCmd = new SqlCommand(sSQL, oSqlConnection);
                        oSQLCmd.CommandType = System.Data.CommandType.Text;
                        // The adapter only carries the command as its UpdateCommand. Nothing is
                        // filled or updated through it, and the command is executed directly
                        // below.
                        SqlDataAdapter oSQLDataAdapter = new SqlDataAdapter(oSQLCmd)
                        {
                            UpdateCommand = oSQLCmd
                        };
                        oSQLDataAdapter.UpdateCommand.Parameters.AddWithValue("@DimensionValue", dimensionvalue);
                        oSQLDataAdapter.UpdateCommand.Parameters.AddWithValue("@Dimension", type ?? string.Empty);
                        // ExecuteNonQuery needs an open connection, so this relies on
                        // GetSQLConnection returning one that is ready. A throw here is caught,
                        // and the method reports false.
                        iNumInserted = oSQLDataAdapter.UpdateCommand.ExecuteNonQuery();
                    }
                }
                catch 
                {
                }
                if (iNumInserted > 0)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// returns the value for units to display in dialogs, the number displayed will be the number times the value stored in the sq database
        /// </summary>
        /// <returns>HashTable of dimension type, and int multiplier</returns>
        public System.Collections.Hashtable GetSGDisplayUnits()
        {
            // Starts empty, so a failed query still returns a usable table.
            System.Collections.Hashtable htRet = new System.Collections.Hashtable(0);
            lock (this.m_sLocker)
            {
                try
                {
                    // LIKE '%DisplayUnit' selects every dimension whose name ends in DisplayUnit,
                    // whatever comes before it.
                    string sSQL = "SELECT * FROM SG_Dimension  with (NOLOCK) WHERE (((SG_Dimension.Dimension) like '%DisplayUnit')) ";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });

                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_Dimension");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            htRet = new Hashtable(dsData.Tables[0].Rows.Count);
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                try
                                {
                                    // Columns are read by position: index 1 becomes the key and
                                    // index 2 the integer multiplier, so this depends on
                                    // SG_Dimension's column order. A value that is not a whole
                                    // number, or a key that was already added, throws and skips
                                    // only that row; with duplicate keys the first row read wins.
                                    htRet.Add(dr.ItemArray[1].ToString(), int.Parse(dr.ItemArray[2].ToString()));
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return htRet;
        }

        /// <summary>
        /// error: true turns every call site into a compile error. The body touches nothing and
        /// returns false.
        /// </summary>
        [Obsolete("SaveSGConfiguration is no longer supported and will not save any changes.", error: true)]
        public bool SaveSGConfiguration(ref int iID, string sFamily, Image oImg, string sXMLData, float fHeight, float fWidth, float fDim1, float fDim2, string sDescription)
        {
            return false;
        }

        /// <summary>
        /// All unit types for drop down menus
        /// </summary>
        /// <returns></returns>
        public System.Collections.ArrayList GetSGUnitTypes()
        {
            ArrayList oRet = new ArrayList();
            lock (this.m_sLocker)
            {
                try
                {

                    // No ORDER BY is given, so drop-down items follow the order the server
                    // returns.
                    string sSQL = "SELECT * FROM SG_UnitType with (NOLOCK)  ";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });

                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_UnitType");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                string sUnitType = "";
                                try
                                {
                                    // The direct cast throws for DBNull or a non-string column.
                                    // The row still adds an empty string, so the list always has
                                    // one item per row.
                                    sUnitType = (string)dr["DisplayName"];
                                }
                                catch
                                {
                                }
                                oRet.Add(sUnitType);
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return oRet;
        }
        /// <summary>
        /// get a list of all pre-generated bevel widths
        /// </summary>
        /// <returns></returns>
        public System.Collections.ArrayList GetSGBevelWidthList()
        {
            ArrayList oRet = new ArrayList();
            lock (this.m_sLocker)
            {
                try
                {
                    string sSQL = "SELECT * FROM SG_BevelWidth with (NOLOCK)  ";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });

                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_BevelWidth");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in dsData.Tables[0].Rows)
                            {
                                string sBevelWidth = "";
                                try
                                {
                                    // Width has to come back as a string column. A numeric column
                                    // type or a DBNull fails the cast, and that row adds an empty
                                    // string.
                                    sBevelWidth = (string)dr["Width"];
                                }
                                catch
                                {
                                }
                                oRet.Add(sBevelWidth);
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return oRet;
        }
        ///<summary>
        /// get the default visible layers, text encoded
        ///</summary>
        /// <returns></returns>
        public string GetDefaultVisibleLayers()
        {
            string sRet = "";
            lock (this.m_sLocker)
            {
                try
                {
                    string sSQL = "SELECT * FROM SG_Dimension  with (NOLOCK) WHERE (((SG_Dimension.Dimension)='VisibleLayers')) ";
                    DataSet dsData;

                    using (SqlConnection oSqlConnection = this.GetSQLConnection())
                    {
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });

                        dsData = new DataSet();
                        oDataAdapter.Fill(dsData, "SG_Dimension");
                        // Rows[0] throws when no VisibleLayers row exists, and the cast throws for
                        // DBNull; both end in the catch and return an empty string. If several
                        // rows match, only the first is used.
                        sRet = (string)dsData.Tables[0].Rows[0]["DimensionValue"];
                    }
                }
                catch { }
            }
            return sRet;
        }
        
        /// <summary>
        /// Fills the instance cache through the static overload using the Braberen connection, then
        /// returns the cached list. Because the overload loads only when the field is null, later
        /// calls reuse the same list. Unlike most methods here, it takes no lock.
        /// </summary>
        private List<DeferredConversionData> GetDeferredConversionData()
        {
            GetDeferredConversionData(GetSQLConnection(SQLConnectionTypes.Braberen), m_oAppConfig, ref m_lDeferredConversionData);
            return m_lDeferredConversionData;
        }

        /// <summary>
        /// Loads only when the cache reference is null, and writes the result through ref so the
        /// caller's field keeps it.
        /// </summary>
        internal static void GetDeferredConversionData(FENMERO.ParadigmSqlRetry.SqlServer.SqlServerRetry brabeRenRetry, ParadigmPlusAppConfig appConfig, ref List<DeferredConversionData> cachedDeferredConversionData)
        {
            if (cachedDeferredConversionData == null)
            {
                // Without a retry object, an empty list is cached, so later calls with the same
                // field also return empty instead of querying.
                if (brabeRenRetry == null) {
                    cachedDeferredConversionData = new List<DeferredConversionData>();
                    return;
                }
                // Exceptions are not caught here. Whatever ExecuteWithRetry lets through reaches
                // the caller, and the cache stays null, so the next call tries again.
                cachedDeferredConversionData = brabeRenRetry.ExecuteWithRetry((braberenConn) =>
                {
                    List<DeferredConversionData> result = new List<DeferredConversionData>();
                    // Runs the GetDeferredConversionData stored procedure with the command timeout
                    // from the app config.
                    SqlCommand com = new SqlCommand("GetDeferredConversionData", braberenConn)
                    {
                        CommandType = System.Data.CommandType.StoredProcedure,
                        CommandTimeout = appConfig.CommandTimeOut
                    };
                    using (SqlDataReader reader = com.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Completed is unboxed as int before conversion, so the column has to
                            // come back as a 32-bit integer, and a null or other type throws. Any
                            // nonzero value becomes true: 1 gives true and 0 gives false.
                            result.Add(new DeferredConversionData
                            {
                                ID = int.Parse(reader["ID"].ToString()),
                                Name = reader["Name"].ToString(),
                                Completed = Convert.ToBoolean((int)reader["Completed"])
                            });
                        }
                    }
                    return result;
                });
            }
        }

        [Obsolete("GetSGConfiguration is no longer supported and will return an empty list.", error: true)]
        public ArrayList GetSGConfiguration()
        {
            return new ArrayList();
        }

        /// <summary>
        /// Loads a whole table by name into a DataTable and returns, inside oDataAdapter, the
        /// adapter whose command builder can write changes back. It returns null on any error,
        /// though oDataAdapter may already hold the adapter by then. It takes no lock.
        /// </summary>
        public DataTable GetDataTable(string sTableName, out System.Collections.ArrayList oDataAdapter, bool closeConnection)
        {
            oDataAdapter = new ArrayList();
            try
            {
                DataTable dtRet = null;
                // The table name goes straight into the SQL text, so it has to be a valid table
                // name for the query to run.
                string sSQL = "SELECT * FROM " + sTableName;
                SqlConnection oSqlConnection = null;
                try
                {
                    oSqlConnection = this.GetSQLConnection();
                    SqlDataAdapter aData = new SqlDataAdapter(new SqlCommand(sSQL, oSqlConnection) { CommandType = System.Data.CommandType.Text });
                    // SqlCommandBuilder can derive UPDATE and DELETE commands only when the
                    // selected table exposes a primary key or unique column; without one, updating
                    // or deleting rows through the adapter throws.
                    SqlCommandBuilder oCmdBuilder = new SqlCommandBuilder(aData);  // Load the adapters insert, update, and delete commands

                    oDataAdapter.Add(aData);    // add so caller doesnt have to establish this, also in object so can be returned in other calls
                    DataSet dsDataSet = new DataSet();
                    aData.Fill(dsDataSet, sTableName);
                    dtRet = dsDataSet.Tables[sTableName];
                }
                finally
                {
                    // With closeConnection false, the connection stays open after return and is
                    // still referenced by the adapter's select command, so the caller is left to
                    // dispose it.
                    if (closeConnection && oSqlConnection != null)
                    {
                        oSqlConnection.Dispose();
                    }
                }
                return dtRet;
            }
            catch
            {
            }
            return null;
        }

        public DataTable GetDataTable(string sTableName, out System.Collections.ArrayList oDataAdapter)
        {
            // This overload always passes true, so the connection is disposed before the table is
            // returned.
            return GetDataTable(sTableName, out oDataAdapter, true);
        }
        #endregion

        #region IInternalDataAccess Implementation
        /// <summary>
        /// add an entry to the SG data tree
        /// </summary>
        /// <param name="AddTo">the path of the containing node</param>
        /// <param name="EntryObj">the SGDataNode to add</param>
        /// <returns>true if the entry was added</returns>
        public bool AddSGData(string AddTo, object EntryObj)
        {
            lock (this.m_sLocker)
            {
                bool ret = false;
                // The cache is dropped first, so GetSGEntries reloads from the database after this
                // change.
                _cachedSGEntries = null;
                // This cast is outside any try, so an EntryObj that is not an SGDataNode throws to
                // the caller. A null passes the cast and is rejected further down.
                SGDataNode oNode = (SGDataNode)EntryObj;
                // The parent is read directly from the database rather than from the cache, while
                // the lock is held.
                SGDataNode oParentNode = GetSGEntriesUncached(AddTo);
                if (oParentNode == null)
                {
                    // the containing node is null, this is a programming error, so we try to fix it
                    using (var sqlConn = this.GetSQLConnection())
                    using (var cmdChk = sqlConn.CreateCommand())
                    {
                        //if the top node is not there, we are hosed, so create one
                        cmdChk.CommandText = "SELECT Top 1 1 FROM SG_Database with (NOLOCK)  ";
                        // A non-null result means the table already has rows. In that case the
                        // parent stays null and the method returns false.
                        object oExist = cmdChk.ExecuteScalar();
                        if (oExist == null || oExist == System.DBNull.Value)
                        {
                            // A new DATABASE root row is written only when SG_Database is
                            // completely empty, and its in-memory node then acts as the parent for
                            // the rest of the method.
                            oParentNode = new SGDataNode("DATABASE", ""); // new object as the root node, this should be impossible!
                            cmdChk.CommandText = @"INSERT INTO SG_Database (ID, Entries, SG, Picture) VALUES(@id,@entries,@sg,@pic)";
                            cmdChk.Parameters.AddWithValue("@id", "DATABASE");
                            // The root row is written with the entries and SG serialization of the
                            // new empty root node.
                            cmdChk.Parameters.AddWithValue("@entries", Zip.ZipData(oParentNode.GetEntriesSerialization()));
                            cmdChk.Parameters.AddWithValue("@sg", Zip.ZipData(oParentNode.GetSGSerialization()));
                            cmdChk.Parameters.AddWithValue("@pic", new byte[] { });
                            cmdChk.CommandType = System.Data.CommandType.Text;
                            // This insert is not inside a try, so a database error here propagates
                            // to the caller.
                            cmdChk.ExecuteNonQuery();
                        }
                    }
                }
                // A parent whose DataExist is true is refused, so new entries go only under nodes
                // that do not hold data themselves.
                if (oParentNode != null && ((!oParentNode.DataExist) && !(oNode == null)))
                {
                    // get the new path
                    string sNodePath = AddTo + "\\" + oNode.Name;

                    using (var sqlConn = this.GetSQLConnection())
                    using (var cmdChk = sqlConn.CreateCommand())
                    {
                        //first check to see if there is already a record in the database for the new name
                        cmdChk.CommandText = "select 1 from SG_Database where ID = @id";
                        cmdChk.Parameters.AddWithValue("@id", sNodePath);
                        var id = cmdChk.ExecuteScalar();
                        // If a row with this ID already exists, nothing changes and the method
                        // returns false.
                        if (id == null || id == System.DBNull.Value)
                        {
                            // The name is added to the parent's list before the parent is
                            // serialized, and it is removed again further down if the add is not
                            // reported as successful.
                            oParentNode.Entries.Add(oNode.Name);
                            cmdChk.CommandText = @"INSERT INTO SG_Database (ID, Entries, SG, Picture) VALUES(@id,@entries,@sg,@pic)";
                            MemoryStream ms = new MemoryStream();
                            // A node without a picture stores a zipped empty array. Otherwise the
                            // picture is saved as BMP and then zipped.
                            if (oNode.Picture != null)
                            {
                                oNode.Picture.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
                            }
                            byte[] buff = ms.ToArray();
                            cmdChk.Parameters.AddWithValue("@entries", Zip.ZipData(oNode.GetEntriesSerialization()));
                            cmdChk.Parameters.AddWithValue("@sg", Zip.ZipData(oNode.GetSGSerialization()));
                            cmdChk.Parameters.AddWithValue("@pic", Zip.ZipData(buff));
                            cmdChk.CommandType = System.Data.CommandType.Text;

                            // The child insert is not inside a try, so a database error here
                            // propagates to the caller instead of returning false.
                            if (cmdChk.ExecuteNonQuery() > 0)
                            {
                                //only do this if we succeeded with the add
                                // update parent table
                                try
                                {
                                    cmdChk.CommandText = "UPDATE SG_Database SET Entries = @entries, SG = @sg, Picture = @pic WHERE ID = @id";
                                    cmdChk.Parameters.Clear();
                                    cmdChk.Parameters.AddWithValue("@id", AddTo);
                                    cmdChk.Parameters.AddWithValue("@entries", Zip.ZipData(oParentNode.GetEntriesSerialization()));
                                    // The parent row is rewritten with its new entry list and with
                                    // zipped empty SG and Picture values, which replace whatever
                                    // it held before.
                                    cmdChk.Parameters.AddWithValue("@sg", Zip.ZipData(""));
                                    cmdChk.Parameters.AddWithValue("@pic", Zip.ZipData(""));
                                    cmdChk.CommandType = System.Data.CommandType.Text;
                                    if (cmdChk.ExecuteNonQuery() > 0)
                                    {
                                        ret = true;
                                    }
                                }
                                catch
                                {
                                }
                            }
                            // Restores the parent's in-memory entry list whenever the add is not
                            // reported as successful. It does not delete a child row that was
                            // already inserted.
                            if (ret == false)
                            {
                                oParentNode.Entries.Remove(oNode.Name);
                            }
                        }
                    }
                }
                return ret;
            }
        }

        /// <summary>
        /// Remove the database entry at given path from the database.
        /// </summary>
        /// <param name="RemoveFrom">the path to remove from (e.g.,DATABASE/FAMILY/SUBFAMILY)</param>
        /// <param name="EntryPath">the path of the entry to be removed(e.g., DATABASE/FAMILY/SUBFAMILY/PART1)</param>
        /// <returns></returns>
        public bool RemoveSGData(string RemoveFrom, string EntryPath)
        {
            bool ret = false;
            lock (this.m_sLocker)
            {
                // Dropping the cache keeps GetSGEntries from serving the tree as it was before
                // this removal.
                _cachedSGEntries = null;
                // Both nodes come straight from the database. GetSGEntriesUncached returns null
                // when a path has no row or its Entries unzip to an empty string.
                SGDataNode oParentNode = GetSGEntriesUncached(RemoveFrom);
                SGDataNode oChildNode = GetSGEntriesUncached(EntryPath);
                try
                {
                    // Counts deleted child rows. Together with the check below, it decides whether
                    // the parent row is rewritten.
                    int iRemoved = 0;
                    string sToRemove;
                    //first check to see if the sgdata record exists at all (records might not exist for groups/folders)
                    if (oChildNode != null && oChildNode.Entries.Count <= 0 && oParentNode != null && oParentNode.Entries.Contains(oChildNode.Name))
                    {
                        // need to erase the record from the database too since this was a unique entry
                        using (var sqlConn = this.GetSQLConnection())
                        using (var cmdDel = sqlConn.CreateCommand())
                        {
                            // A row is deleted only for a child that has no entries of its own and
                            // is listed by the parent, so a node with children is not removed by
                            // this method.
                            cmdDel.CommandText = "DELETE FROM SG_Database WHERE ID = @id";
                            cmdDel.Parameters.AddWithValue("@id", EntryPath);
                            cmdDel.CommandType = System.Data.CommandType.Text;
                            iRemoved = cmdDel.ExecuteNonQuery();
                        }
                    }

                    // Strips the parent path and its separator. For example, RemoveFrom
                    // DATABASE\Family and EntryPath DATABASE\Family\Part1 leave Part1.
                    sToRemove = EntryPath.Replace(RemoveFrom + "\\", string.Empty);
                    // The parent is updated after a real delete, or when no child node could be
                    // loaded but the parent still lists the name, which only unlinks that entry.
                    if (iRemoved > 0 || (oChildNode == null && oParentNode != null && oParentNode.Entries.Contains(sToRemove)))
                    {
                        //update the containing node
                        oParentNode.Entries.Remove(sToRemove);
                        // Only the in-memory parent has changed so far. The stored copy follows in
                        // the UPDATE below.
                        int iRetInt = 0;
                        using (var sqlConn = this.GetSQLConnection())
                        using (var cmdDel = sqlConn.CreateCommand())
                        {
                            // update the parent record in the database
                            cmdDel.CommandText = "UPDATE SG_Database SET Entries = @entries, SG = @sg, Picture = @pic WHERE ID = @id";
                            cmdDel.Parameters.AddWithValue("@id", RemoveFrom);
                            cmdDel.Parameters.AddWithValue("@entries", Zip.ZipData(oParentNode.GetEntriesSerialization()));
                            // As in AddSGData, the parent row's SG and Picture are replaced with
                            // zipped empty values.
                            cmdDel.Parameters.AddWithValue("@sg", Zip.ZipData(""));
                            cmdDel.Parameters.AddWithValue("@pic", Zip.ZipData(""));
                            cmdDel.CommandType = System.Data.CommandType.Text;
                            iRetInt = cmdDel.ExecuteNonQuery();
                        }
                        // Returns true only when the parent row update affected a row; a child
                        // delete alone does not count.
                        if (iRetInt > 0)
                        {
                            ret = true;
                        }
                    }
                }
                catch
                {
                }
            }
            return ret;
        }
        /// <summary>
        /// get all information pertaining to an entry in the data tree
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public object GetSGEntries(string path)
        {
            //use a cache to make load times faster
            SGDataNode retVal = null;
            lock (this.m_sLocker)
            {
                // A null path is cached under the empty string. A stored null also counts as a
                // hit, so a path found missing stays null until AddSGData, RemoveSGData or
                // RenameSGData clears the cache.
                if(_cachedSGEntries != null && _cachedSGEntries.TryGetValue(path ?? string.Empty, out retVal))
                {
                    return retVal;
                }
                else
                {
                    retVal = GetSGEntriesUncached(path);
                    if (_cachedSGEntries == null) _cachedSGEntries = new Dictionary<string, SGDataNode>();
                    // The node object itself is cached and shared, so changes a caller makes to it
                    // are seen by later callers until the cache is cleared.
                    _cachedSGEntries[path ?? string.Empty] = retVal;
                }
            }
            return retVal;
        }

        //do not call this method without the global lock!  Intended to be a helper method only
        private SGDataNode GetSGEntriesUncached(string path)
        {
            // Stays null for a missing row, Entries that cannot be unzipped, empty entry text, or
            // any database error.
            SGDataNode retVal = null;

            try
            {
                // Opens its own connection on every call. Callers must already hold m_sLocker, as
                // AddSGData, RemoveSGData and GetSGEntries do.
                using (var sqlConn = this.GetSQLConnection())
                using (var cmdGetEntries = new SqlCommand("select Entries from SG_Database where ID = @id", sqlConn))
                {
                    cmdGetEntries.Parameters.AddWithValue("@id", path ?? string.Empty);
                    using (var sqlReader = cmdGetEntries.ExecuteReader())
                    {
                        if (sqlReader.Read())
                        {
                            string sEntryStr = "";
                            try
                            {
                                // A DBNull Entries value fails the cast and leaves the text empty,
                                // which gives a null result.
                                sEntryStr = Zip.UnZipData((byte[])sqlReader[0]);
                            }
                            catch
                            {
                            }
                            if (sEntryStr.Length > 0)
                            {
                                retVal = new SGDataNode();
                                retVal.LoadEntriesSerialization(sEntryStr);
                                // Entries are sorted on every load with their default ordering, so
                                // callers see child names in sorted order whatever order they were
                                // stored in.
                                retVal.Entries.Sort();
                            }
                        }
                    }
                }
            }
            catch { }
            return retVal;
        }

        /// <summary>
        /// gets all the data stored at a particular node of the tree
        /// </summary>
        /// <param name="EntryPath">node of the tree to get data from</param>
        /// <returns>object of the data stored at the tree entry</returns>
        public object GetSGData(string EntryPath)
        {
            SGDataNode ret = null;
            lock (this.m_sLocker)
            {
                try
                {
                    using (var sqlConn = this.GetSQLConnection())
                    using (var cmdGetData = sqlConn.CreateCommand())
                    {
                        // Reads all three stored columns of the row with one query.
                        cmdGetData.CommandText = "select SG, Picture, Entries from SG_Database where ID = @id";
                        cmdGetData.Parameters.AddWithValue("@id", EntryPath ?? string.Empty);
                        using (var sqlReader = cmdGetData.ExecuteReader())
                        {
                            if (sqlReader.Read())
                            {
                                string sEntryStr = "";
                                try
                                {
                                    // SG is decoded first, and the node is created only if this
                                    // unzip succeeds. A DBNull or undecodable SG leaves the result
                                    // null even when Entries is valid.
                                    sEntryStr = Zip.UnZipData((byte[])sqlReader["SG"]);
                                    ret = new SGDataNode();
                                    // Folder rows written by AddSGData and RemoveSGData hold a
                                    // zipped empty SG, so they yield a node with entries but no SG
                                    // data and no picture.
                                    if (sEntryStr.Length > 0)
                                    {
                                        ret.LoadSGSerialization(sEntryStr);
                                        //now try and load the picture
                                        try
                                        {
                                            byte[] thumbnail = Zip.UnZipDataByte((byte[])sqlReader["Picture"]);
                                            if (thumbnail.Length > 0)
                                            {
                                                MemoryStream oImgStream = new MemoryStream(thumbnail, true);
                                                oImgStream.Write(thumbnail, 0, thumbnail.Length);
                                                ret.Picture = new Bitmap(oImgStream);
                                            }
                                        }
                                        catch
                                        {
                                        }
                                    }
                                }
                                catch
                                {
                                }
                                try
                                {
                                    sEntryStr = Zip.UnZipData((byte[])sqlReader["Entries"]);
                                    // Entries are loaded only onto a node that SG decoding
                                    // created.
                                    if (ret != null && sEntryStr.Length > 0)
                                    {
                                        ret.LoadEntriesSerialization(sEntryStr);
                                    }
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return ret;
        }

        /// <summary>
        /// gets a picture stored at a particular node of the tree
        /// </summary>
        /// <param name="EntryPath">node of the tree to get picture from</param>
        /// <returns>picture stored at the tree entry</returns>
        public System.Drawing.Image GetSGPicture(string EntryPath)
        {
            System.Drawing.Image oRet = null;

            lock (this.m_sLocker)
            {
                try
                {
                    using (var sqlConn = this.GetSQLConnection())
                    using (SqlCommand cmdGetPic = new SqlCommand("select Picture from SG_Database where ID = @id", sqlConn))
                    {
                        cmdGetPic.Parameters.AddWithValue("@id", EntryPath ?? string.Empty);
                        using (var sqlReader = cmdGetPic.ExecuteReader())
                        {
                            if (sqlReader.Read())
                            {
                                try
                                {
                                    // The result stays null when the row is missing, Picture is
                                    // DBNull or cannot be unzipped, or it unzips to zero bytes.
                                    byte[] thumbnail = Zip.UnZipDataByte((byte[])sqlReader["Picture"]);
                                    if (thumbnail.Length > 0)
                                    {
                                        MemoryStream oImgStream = new MemoryStream(thumbnail, true);
                                        oImgStream.Write(thumbnail, 0, thumbnail.Length);
                                        oRet = new Bitmap(oImgStream);
                                    }
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return oRet;
        }
        /// <summary>
        /// rename a file in the data stored
        /// </summary>
        /// <param name="RenameAt">parent of the entry</param>
        /// <param name="EntryPath">full path the file to rename</param>
        /// <param name="NewEntry">new name of the entry(not path)</param>
        /// <returns></returns>
        public bool RenameSGData(string RenameAt, string EntryPath, string NewEntry)
        {
            lock (this.m_sLocker)
            {
                bool bRet = false;
                // The cache is cleared here as well as inside the add and remove calls below.
                _cachedSGEntries = null;
                // GetSGData locks m_sLocker again. C# locks are re-entrant for the same thread, so
                // this call and the add and remove below all run while this lock is held.
                SGDataNode miRenameMe = (SGDataNode)GetSGData(EntryPath);
                // Only nodes without child entries are renamed, so a folder returns false.
                if ((miRenameMe != null) && (miRenameMe.Entries.Count <= 0))
                {
                    // copy over the node data, and then insert and then remove original node
                    miRenameMe.Name = NewEntry;
                    // A rename adds the loaded node under the new name and then removes the old
                    // path. The short-circuit skips the remove when the add fails; if the add
                    // succeeds and the remove fails, false is returned and both entries remain.
                    if (AddSGData(RenameAt, miRenameMe) && RemoveSGData(RenameAt, EntryPath))
                    {
                        bRet = true;
                    }
                }
                return bRet;
            }
        }
        #endregion
    }
}
