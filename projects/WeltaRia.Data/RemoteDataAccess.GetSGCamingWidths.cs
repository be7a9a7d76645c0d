/*
 * Reads and writes stained-glass reference data in SQL Server. It covers lookup lists, named
 * values in SG_Dimension, and a tree of entries held in SG_Database. Most public methods take
 * m_sLocker, get a fresh connection from GetSQLConnection for each query, map the rows into list
 * items, and catch exceptions so the caller gets an empty or partial result instead of an error.
 * Each SG_Database row in the tree is keyed by a backslash-joined path and stores a zipped list of
 * its child names. AddSGData and RemoveSGData change a child row and its parent's list together.
 * Both also clear the _cachedSGEntries dictionary that GetSGEntries fills one path at a time.
 */
using TormeVex;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data
{
    /// <summary>
    /// RemoteDataAccess.cs Handling all the stuff to the SQL server
    /// </summary>
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        #region Stained Glass stuff

        /// <summary>
        /// Returns each distinct Width from SG_Caming as a string, in server order because the
        /// query has no ORDER BY. A failure anywhere in the query gives an empty or partial list
        /// rather than an exception.
        /// </summary>
        public ArrayList GetSGCamingWidths()
        {
            ArrayList retArray = new ArrayList();
            // The lock is held across the whole query, so calls that share m_sLocker run one at a
            // time.
            lock (m_sLocker)
            {
                try
                {
                    // NOLOCK reads without taking shared locks, so rows from transactions not yet
                    // committed can be returned.
                    string strSQL = "SELECT DISTINCT Width FROM SG_Caming  with (NOLOCK) ";
                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_Caming");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                try
                                {
                                    // The string cast throws for DBNull or a non-string value, and
                                    // the empty catch drops just that row. If Width were stored as
                                    // a number, every row would be skipped and the list would come
                                    // back empty.
                                    retArray.Add((string)row["Width"]);
                                }
                                catch
                                { }
                            }
                        }
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retArray;
        }

        /// <summary>
        /// Builds one Groove per SG_GrooveTypes row from its ID, Name and Description. Unlike its
        /// neighbours, it takes no lock and uses no NOLOCK hint.
        /// </summary>
        public ArrayList GetSGGrooveTypeList()
        {
            ArrayList retArray = new ArrayList();
            try
            {
                using (SqlConnection con = GetSQLConnection())
                {
                    SqlCommand cmd = new SqlCommand("SELECT * FROM SG_GrooveTypes", con);
                    // ExecuteReader needs an open connection, whereas the Fill calls elsewhere
                    // open and close one themselves.
                    SqlDataReader dr = cmd.ExecuteReader();
                    while (dr.Read())
                    {
                        Groove Type = new Groove();
                        // GetInt32 and GetString throw on DBNull or on another column type. The
                        // outer catch then ends the whole read, so the rows already added are
                        // returned and later rows are lost.
                        Type.ID = dr.GetInt32(dr.GetOrdinal("ID"));
                        Type.Name = dr.GetString(dr.GetOrdinal("Name"));
                        Type.Description = dr.GetString(dr.GetOrdinal("Description"));
                        retArray.Add(Type);
                    }
                    dr.Close();
                }
            }
            catch (Exception oEx)
            { }
            return retArray;
        }

        /// <summary>
        /// Has the same shape as GetSGGrooveTypeList but builds MetalMaterial items from
        /// SG_MetalMaterials.
        /// </summary>
        public ArrayList GetSGMetalMaterialList()
        {
            ArrayList retArray = new ArrayList();
            try
            {
                using (SqlConnection con = GetSQLConnection())
                {
                    SqlCommand cmd = new SqlCommand("SELECT * FROM SG_MetalMaterials", con);
                    SqlDataReader dr = cmd.ExecuteReader();
                    while (dr.Read())
                    {
                        MetalMaterial Type = new MetalMaterial();
                        // A null ID, Name or Description stops the read at that row, and the list
                        // returns only the rows before it.
                        Type.ID = dr.GetInt32(dr.GetOrdinal("ID"));
                        Type.Name = dr.GetString(dr.GetOrdinal("Name"));
                        Type.Description = dr.GetString(dr.GetOrdinal("Description"));
                        retArray.Add(Type);
                    }
                    dr.Close();
                }
            }
            catch (Exception oEx)
            { }
            return retArray;
        }

        /// <summary>
        /// Returns ClusterPiece items from SG_Clusters sorted by Name, limited to one Type when
        /// sClusterType is not empty. A null sClusterType throws on Length inside the try, which
        /// turns into an empty list.
        /// </summary>
        public ArrayList GetSGClusterList(string sClusterType)
        {
            ArrayList retArray = new ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "select * from SG_Clusters  with (NOLOCK) ";
                    // The WHERE clause and the @Type parameter are added under the same test, so
                    // the text and the parameters always match. For example, "Lead" gives "...
                    // where Type = @Type order by Name" with @Type set to "Lead".
                    if (sClusterType.Length > 0)
                    {
                        strSQL += " where Type = @Type";
                    }
                    strSQL += " order by Name";
                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlCommand cmd = new SqlCommand(strSQL, con) { CommandType = CommandType.Text };
                        if (sClusterType.Length > 0)
                            cmd.Parameters.AddWithValue("@Type", sClusterType);
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_Clusters");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                ClusterPiece piece = new ClusterPiece();
                                // ID is parsed outside any inner try. A null ID (ToString gives
                                // "") or a non-numeric ID makes Parse throw, and the outer catch
                                // returns only the pieces built before that row.
                                piece.FriendlyID = Int32.Parse(row["ID"].ToString());
                                // Each optional column is read in its own try, so a missing column
                                // or a bad value only leaves that one property at its fallback.
                                // For Name the fallback is whatever ClusterPiece starts with,
                                // because this catch assigns nothing.
                                try
                                {
                                    piece.Name = row["Name"].ToString();
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    piece.PartNumber = row["PartNumber"].ToString();
                                }
                                catch (Exception oEx)
                                {
                                    piece.PartNumber = "";
                                }
                                try
                                {
                                    piece.Description = row["Description"].ToString();
                                }
                                catch (Exception oEx)
                                {
                                    piece.Description = "";
                                }

                                try
                                {
                                    // bool.Parse accepts only "True" or "False"
                                    // (case-insensitive). A bit column's ToString gives one of
                                    // those, while DBNull gives "" and falls back to false.
                                    piece.HasBevel = bool.Parse(row["HasBevel"].ToString());
                                }
                                catch (Exception oEx)
                                {
                                    piece.HasBevel = false;
                                }

                                try
                                {
                                    // Int32.Parse rejects decimals and empty text, so "12.5" or a
                                    // null column gives 0 here, and the same holds for the counts
                                    // that follow.
                                    piece.SolderCount = Int32.Parse(row["SolderCount"].ToString());
                                }
                                catch (Exception oEx)
                                {
                                    piece.SolderCount = 0;
                                }
                                try
                                {
                                    piece.GlassPieces = Int32.Parse(row["GlassPieces"].ToString());
                                }
                                catch (Exception oEx)
                                {
                                    piece.GlassPieces = 0;
                                }
                                try
                                {
                                    piece.CamingTotalLength = Int32.Parse(row["CamingTotalLength"].ToString());
                                }
                                catch (Exception oEx)
                                {
                                    piece.CamingTotalLength = 0;
                                }
                                try
                                {
                                    piece.CamingArchedPieces = Int32.Parse(row["CamingArchedPieces"].ToString());
                                }
                                catch (Exception oEx)
                                {
                                    piece.CamingArchedPieces = 0;
                                }
                                try
                                {
                                    piece.CamingPieces = Int32.Parse(row["CamingPieces"].ToString());
                                }
                                catch (Exception oEx)
                                {
                                    piece.CamingPieces = 0;
                                }
                                try
                                {
                                    // DXF is stored zipped. The byte[] cast throws on DBNull,
                                    // which leaves DXF unset.
                                    piece.DXF = CommonLibrary.Zip.UnZipDataByte((byte[])row["DXF"]);
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    // The unzipped DXFImage is turned into a Bitmap only when it
                                    // has bytes. An empty result or a decode failure leaves Image
                                    // unset.
                                    byte[] data = CommonLibrary.Zip.UnZipDataByte((byte[])row["DXFImage"]);
                                    if (data.Length > 0)
                                    {
                                        System.IO.MemoryStream imageStream = new System.IO.MemoryStream(data, true);
                                        imageStream.Write(data, 0, data.Length);
                                        piece.Image = new System.Drawing.Bitmap(imageStream);
                                    }
                                }
                                catch (Exception oEx)
                                { }
                                // A piece is added even when some of its optional fields fell
                                // back, giving one entry per row up to any row whose ID fails.
                                retArray.Add(piece);
                            }
                        }
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retArray;
        }

        /// <summary>
        /// Returns the ClusterTypes column of each SG_ClusterTypes row as text. ToString turns
        /// DBNull into "", so null rows appear as empty entries. A missing column throws at the
        /// first row and yields an empty list.
        /// </summary>
        public ArrayList GetSGClusterTypes()
        {
            ArrayList retArray = new ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "select * from SG_ClusterTypes with (NOLOCK) ";
                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_ClusterTypes");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                retArray.Add(row["ClusterTypes"].ToString());
                            }
                        }
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retArray;
        }

        /// <summary>
        /// Builds SGPiece items from SG_Glass ordered by GlassID. GlassID, PartNumber and Name are
        /// read outside any inner try, so a row that fails on one of them ends the loop with the
        /// pieces built so far. Other columns keep the SGPiece defaults when they are null or can't
        /// be parsed.
        /// </summary>
        public ArrayList GetStainedGlassList()
        {
            ArrayList retArray = new ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "select * from SG_Glass with (NOLOCK)  order by GlassID";
                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_Glass");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                float fTemp = 0;
                                SGPiece piece = new SGPiece();
                                piece.FriendlyID = Int32.Parse(row["GlassID"].ToString());
                                piece.PartNumber = row["PartNumber"].ToString();
                                try
                                {
                                    // The DBNull check keeps Thickness at its default instead of
                                    // setting it to "".
                                    if (row["Thickness"] != DBNull.Value)
                                        piece.Thickness = row["Thickness"].ToString();
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    // A non-null GlassImage is unzipped and decoded as a bitmap.
                                    // An empty result or a decode error leaves Image unset.
                                    if (row["GlassImage"] != DBNull.Value)
                                    {
                                        byte[] data = CommonLibrary.Zip.UnZipDataByte((byte[])row["GlassImage"]);
                                        if (data.Length > 0)
                                        {
                                            System.IO.MemoryStream imageStream = new System.IO.MemoryStream(data, true);
                                            imageStream.Write(data, 0, data.Length);
                                            piece.Image = new System.Drawing.Bitmap(imageStream);
                                        }
                                    }
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    bool b;
                                    // The HasBevel column feeds CanBevel. Text such as "1" or
                                    // "yes" fails TryParse and leaves CanBevel unchanged.
                                    if ((row["HasBevel"] != DBNull.Value) && bool.TryParse(row["HasBevel"].ToString(), out b))
                                        piece.CanBevel = b;
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    bool hasGrain;
                                    if ((row["HasGrain"] != DBNull.Value) && bool.TryParse(row["HasGrain"].ToString(), out hasGrain))
                                        piece.HasGrain = hasGrain;
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    if (row["GrainDirection"] != DBNull.Value)
                                    {
                                        fTemp = (float)piece.GrainDirection;
                                        // float.TryParse follows the current culture, so whether
                                        // "12,5" or "12.5" parses depends on the thread. A failed
                                        // parse leaves GrainDirection unchanged.
                                        if (float.TryParse(row["GrainDirection"].ToString(), out fTemp))
                                            piece.GrainDirection = fTemp;
                                    }
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    if (row["Description"] != DBNull.Value)
                                        piece.Description = row["Description"].ToString();
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    if (row["Difficulty"] != DBNull.Value)
                                    {
                                        fTemp = (float)piece.Difficulty;
                                        // Difficulty keeps its default unless the column parses as
                                        // a float under the current culture.
                                        if (float.TryParse(row["Difficulty"].ToString(), out fTemp))
                                            piece.Difficulty = fTemp;
                                    }
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    if (row["Color"] != DBNull.Value)
                                        piece.Color = row["Color"].ToString();
                                }
                                catch (Exception oEx)
                                { }
                                try
                                {
                                    // Texture is the only column checked with Columns.Contains, so
                                    // tables without it still load; the other optional columns
                                    // rely on their catch instead.
                                    if (row.Table.Columns.Contains("Texture") && row["Texture"] != DBNull.Value)
                                        piece.Texture = row["Texture"].ToString();
                                }
                                catch (Exception oEx)
                                { }

                                // Name is read outside a try. If the table has no Name column, the
                                // first row throws and the whole result is empty.
                                if (row["Name"] != DBNull.Value)
                                    piece.PartName = row["Name"].ToString();

                                retArray.Add(piece);

                            }
                        }
                    }
                }
                catch (Exception eX)
                { }
            }
            return retArray;
        }

        /// <summary>
        /// Looks up the DimensionValue for the Dimension named by type and returns it as a double.
        /// It returns 0 when no row matches, the value doesn't parse, or the query fails. Because
        /// type is passed by ref, on a hit it is overwritten with the raw value text: passing
        /// "GridSize" with a stored "0.25" returns 0.25 and leaves type as "0.25". When no row
        /// matches, type keeps its input.
        /// </summary>
        public double GetSGDimension(ref string type)
        {
            double retValue = 0;
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "SELECT SG_Dimension.DimensionValue FROM SG_Dimension with (NOLOCK)  ";
                    strSQL = strSQL + "WHERE (((SG_Dimension.Dimension)=@Dimension)) ";
                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlCommand cmd = new SqlCommand(strSQL, con) { CommandType = CommandType.Text };
                        // A null type is sent as an empty string, so the parameter always carries
                        // a value.
                        cmd.Parameters.AddWithValue("@Dimension", type ?? string.Empty);
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_Dimension");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                type = row.ItemArray[0].ToString();
                                // Each row overwrites both type and retValue, so when Dimension
                                // rows are duplicated, the last row returned decides the result.
                                if (!(double.TryParse(type, out retValue)))
                                    retValue = 0;
                            }
                        }
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retValue;
        }

        /// <summary>
        /// Writes dimensionvalue into every SG_Dimension row whose Dimension equals type, and
        /// returns true if at least one row changed. No row is inserted, so an unknown type returns
        /// false, and so does a database error.
        /// </summary>
        public bool SetSGDimension(string type, double dimensionvalue)
        {
            lock (m_sLocker)
            {
                int iRec = 0;
                try
                {
                    string strSQL = "UPDATE SG_Dimension SET DimensionValue = @DimensionValue ";
                    strSQL += "WHERE Dimension = @Dimension";

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlCommand cmd = new SqlCommand(strSQL, con);
                        cmd.CommandType = CommandType.Text;
                        // The adapter only carries the command. ExecuteNonQuery runs the UPDATE
                        // directly, so no Fill or adapter Update happens.
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        da.UpdateCommand = cmd;
                        da.UpdateCommand.Parameters.AddWithValue("@DimensionValue", dimensionvalue);
                        da.UpdateCommand.Parameters.AddWithValue("@Dimension", type ?? string.Empty);

                        iRec = da.UpdateCommand.ExecuteNonQuery();
                    }
                }
                catch (Exception oEx)
                { }

                // iRec stays 0 when the UPDATE matched nothing or threw.
                if (iRec > 0)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Maps each SG_Dimension row whose Dimension ends in "DisplayUnit" from its second column
        /// to its third column parsed as an int. Columns are taken by position from SELECT *, so
        /// the table's column order decides which fields are used. For example, a row whose second
        /// and third columns are "AreaDisplayUnit" and "2" adds that key with the value 2.
        /// </summary>
        public Hashtable GetSGDisplayUnits()
        {
            Hashtable htblUnits = new Hashtable(0);
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "SELECT * FROM SG_Dimension  with (NOLOCK) ";
                    // LIKE '%DisplayUnit' matches any Dimension ending in that text. It is a
                    // literal, so no parameter is needed.
                    strSQL = strSQL + "WHERE (((SG_Dimension.Dimension) like '%DisplayUnit')) ";
                    DataSet ds;
                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        ds = new DataSet();
                        da.Fill(ds, "SG_Dimension");
                        if (ds.Tables[0].Rows.Count > 0)
                        {
                            // The table is sized to the row count. If the query returns nothing,
                            // the empty Hashtable from above is returned.
                            htblUnits = new Hashtable(ds.Tables[0].Rows.Count);
                            foreach (DataRow row in ds.Tables[0].Rows)
                            {
                                try
                                {
                                    // A third column that isn't an integer, or a repeated key
                                    // (Hashtable.Add throws on duplicates), skips only that row.
                                    htblUnits.Add(row.ItemArray[1].ToString(), Int32.Parse(row.ItemArray[2].ToString()));
                                }
                                catch { }
                            }
                        }
                    }
                }
                catch { }
            }
            return htblUnits;
        }

        /// <summary>
        /// The Obsolete attribute with error set to true makes every call site fail to compile; the
        /// body only returns false.
        /// </summary>
        [Obsolete("SaveSGConfiguration is no longer supported and will not save any changes.", true)]
        public bool SaveSGConfiguration(ref int iID, string sFamily, System.Drawing.Image oImg, string sXMLData, float fHeight, float fWidth, float fDim1, float fDim2, string sDescription)
        { return false; }

        /// <summary>
        /// Returns the DisplayName of each SG_UnitType row in server order. A null or non-string
        /// DisplayName adds "", so the list keeps exactly one entry per row.
        /// </summary>
        public ArrayList GetSGUnitTypes()
        {
            ArrayList retArray = new ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "SELECT * FROM SG_UnitType with (NOLOCK)  ";

                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_UnitType");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                string val = "";
                                try
                                {
                                    val = (string)row["DisplayName"];
                                }
                                catch (Exception oEx)
                                { }
                                retArray.Add(val);
                            }
                        }
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retArray;
        }

        /// <summary>
        /// Returns the Width of each SG_BevelWidth row as text. Unlike GetSGCamingWidths, a null or
        /// non-string value adds "" rather than being skipped, so the list has one entry per row.
        /// </summary>
        public ArrayList GetSGBevelWidthList()
        {
            ArrayList retArray = new ArrayList();
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "SELECT * FROM SG_BevelWidth with (NOLOCK)  ";

                    DataSet oDataSet;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        oDataSet = new DataSet();
                        da.Fill(oDataSet, "SG_BevelWidth");
                        if (oDataSet.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow row in oDataSet.Tables[0].Rows)
                            {
                                string val = "";
                                try
                                {
                                    val = (string)row["Width"];
                                }
                                catch (Exception oEx)
                                { }
                                retArray.Add(val);
                            }
                        }
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retArray;
        }

        /// <summary>
        /// Returns the DimensionValue text of the VisibleLayers row in SG_Dimension. If there are
        /// several such rows, the first one returned is used.
        /// </summary>
        public string GetDefaultVisibleLayers()
        {
            string retValue = "";
            lock (m_sLocker)
            {
                try
                {
                    string strSQL = "SELECT * FROM SG_Dimension  with (NOLOCK) ";
                    strSQL = strSQL + "WHERE (((SG_Dimension.Dimension)='VisibleLayers')) ";
                    DataSet ds;
                    using (SqlConnection con = GetSQLConnection())
                    {
                        SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                        ds = new DataSet();
                        da.Fill(ds, "SG_Dimension");
                        // Rows[0] throws when no row matches, and the String cast throws on
                        // DBNull. Either case leaves retValue at "".
                        retValue = (String)ds.Tables[0].Rows[0]["DimensionValue"];
                    }
                }
                catch (Exception oEx)
                { }
            }
            return retValue;
        }

        /// <summary>
        /// Loaded once from the Braberen connection and then served from
        /// m_lDeferredConversionData. It takes no lock, and exceptions reach the caller. The field
        /// is assigned only after every row has been read, so a failure partway through leaves it
        /// null and a later call reads again.
        /// </summary>
        private List<DeferredConversionData> GetDeferredConversionData()
        {
            if (m_lDeferredConversionData == null)
            {
                List<DeferredConversionData> lData = new List<DeferredConversionData>();
                using (SqlConnection dbcon = GetSQLConnection(SQLConnectionTypes.Braberen))
                {
                    SqlCommand cmd = new SqlCommand("GetDeferredConversionData", dbcon);
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // ID is parsed from text, so either an int or a numeric string works.
                            // Completed must come back as an int, since unboxing a bool from a bit
                            // column throws. Convert.ToBoolean maps 0 to false and any other
                            // value, such as 2, to true.
                            lData.Add(new DeferredConversionData() 
                            { 
                                ID = Int32.Parse(dr["ID"].ToString()), 
                                Name = dr["Name"].ToString(), 
                                Completed = Convert.ToBoolean((int)dr["Completed"])
                            });
                        }
                    }
                }
                m_lDeferredConversionData = lData;
            }
            return m_lDeferredConversionData;
        }

        /// <summary>
        /// This is also a compile-time error at every call site, and the body returns an empty
        /// list.
        /// </summary>
        [Obsolete("GetSGConfiguration is no longer supported and will return an empty list.", true)]
        public ArrayList GetSGConfiguration()
        {
            return new ArrayList();
        }

        /// <summary>
        /// Returns every row of the named table as a DataTable, and passes out the adapter used,
        /// inside oDataAdapter. A SqlCommandBuilder is attached so the adapter can generate INSERT,
        /// UPDATE and DELETE commands for a later Update. sTableName is written into the query text
        /// as given and also names the DataTable. Any failure returns null, and oDataAdapter may
        /// already hold the adapter by then.
        /// </summary>
        public DataTable GetDataTable(string sTableName, out ArrayList oDataAdapter, bool closeConnection)
        {
            oDataAdapter = new ArrayList();
            try
            {
                DataTable oReturn = null;
                string strSQL = "SELECT * FROM " + sTableName;
                SqlConnection con = null;
                try
                {
                    con = GetSQLConnection();
                    SqlDataAdapter da = new SqlDataAdapter(new SqlCommand(strSQL, con) { CommandType = CommandType.Text });
                    // The builder registers with the adapter and derives commands from the
                    // SELECT's schema when Update runs. Generated UPDATE and DELETE need the table
                    // to have a primary key or a unique column.
                    SqlCommandBuilder databuilder = new SqlCommandBuilder(da);
                    oDataAdapter.Add(da);
                    DataSet oDataSet = new DataSet();
                    da.Fill(oDataSet, sTableName);
                    // Fill named the DataTable after sTableName, so the table is looked up by that
                    // same name.
                    oReturn = oDataSet.Tables[sTableName];
                }
                finally
                {
                    // When closeConnection is false the connection is never disposed here. It
                    // stays reachable only through the adapter's SelectCommand.
                    if (closeConnection && con != null) // It is not ideal to close the connection at this point since the datadapter has a reference to it.
                    {
                        con.Dispose();
                    }
                }
                return oReturn;
            }
            catch
            { }
            return null;
        }

        public DataTable GetDataTable(string sTableName, out ArrayList oDataAdapter)
        {
            // This overload always disposes the connection before returning.
            return GetDataTable(sTableName, out oDataAdapter, true);
        }

        /// <summary>
        /// Adds Entry, an SGDataNode passed as object, as a child named Entry.Name under the node
        /// stored at AddTo. It reloads AddTo from the database and creates a "DATABASE" root row if
        /// SG_Database is completely empty. It then inserts the child row at AddTo\Name and
        /// rewrites the parent's Entries list. If the rewrite fails, the child row is deleted, so
        /// true means both writes succeeded.
        /// </summary>
        public bool AddSGData(string AddTo, object EntryObj)
        {
            lock (m_sLocker)
            {
                // Clearing the cache first makes the next GetSGEntries reread every path,
                // including the paths this call changes.
                _cachedSGEntries = null;
                // The cast throws InvalidCastException for anything that isn't an SGDataNode,
                // before any write happens. A null EntryObj becomes null and the method returns
                // false.
                SGDataNode Entry = (SGDataNode)EntryObj;
                bool retVal = false;
                //Retrieve the existing data
                SGDataNode data = GetSGEntriesUncached(AddTo);

                //If the table is empty, create the root database entry
                if (data == null)
                {
                    using (SqlConnection con = GetSQLConnection())
                    {
                        using (SqlCommand cmd = con.CreateCommand())
                        {
                            // Top 1 1 only tests whether the table has any row at all. When AddTo
                            // is missing from a table that isn't empty, data stays null and
                            // nothing is added.
                            cmd.CommandText = "SELECT Top 1 1 FROM SG_Database with (NOLOCK)  ";
                            object oret = cmd.ExecuteScalar();

                            if (oret == null || oret == DBNull.Value)
                            {
                                // data now holds the new root node, but the parent UPDATE below
                                // still keys on AddTo, so that UPDATE only matches when AddTo is
                                // "DATABASE".
                                data = new SGDataNode("DATABASE", "");

                                cmd.CommandText = "INSERT INTO SG_Database (ID, Entries, SG, Picture) VALUES(@id,@entries,@sg,@pic)";
                                cmd.Parameters.AddWithValue("@id", "DATABASE");
                                cmd.Parameters.AddWithValue("@entries", CommonLibrary.Zip.ZipData(data.GetEntriesSerialization()));
                                cmd.Parameters.AddWithValue("@sg", CommonLibrary.Zip.ZipData(data.GetSGSerialization()));
                                cmd.Parameters.AddWithValue("@pic", new byte[0]);
                                cmd.CommandType = CommandType.Text;
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }

                //Actually do some work
                if (data != null && !data.DataExist && Entry != null)
                {
                    // The child key joins the parent path and the name with a backslash. For
                    // example, AddTo "DATABASE\Reds" and the name "Ruby" give
                    // "DATABASE\Reds\Ruby", and RemoveSGData strips that same prefix.
                    string sID = AddTo + "\\" + Entry.Name;

                    using (SqlConnection con = GetSQLConnection())
                    {
                        using (SqlCommand cmd = con.CreateCommand())
                        {
                            // If a row with this ID already exists, nothing is written and retVal
                            // stays false, so an existing child is never overwritten.
                            cmd.CommandText = "select 1 from SG_Database where ID = @id";
                            cmd.Parameters.AddWithValue("@id", sID);
                            object oret = cmd.ExecuteScalar();

                            if (oret == null || oret == DBNull.Value)
                            {
                                //Insert the data
                                data.Entries.Add(Entry.Name);

                                cmd.CommandText = "INSERT INTO SG_Database (ID, Entries, SG, Picture) VALUES(@id,@entries,@sg,@pic)";
                                // A null Picture produces an empty byte array, which is still
                                // zipped and stored.
                                System.IO.MemoryStream pictureStream = new System.IO.MemoryStream();
                                if (Entry.Picture != null)
                                    Entry.Picture.Save(pictureStream, System.Drawing.Imaging.ImageFormat.Bmp);
                                byte[] bPicture = pictureStream.ToArray();
                                // @id is still set to sID from the existence check, so this INSERT
                                // reuses that parameter.
                                cmd.Parameters.AddWithValue("@entries", CommonLibrary.Zip.ZipData(Entry.GetEntriesSerialization()));
                                cmd.Parameters.AddWithValue("@sg", CommonLibrary.Zip.ZipData(Entry.GetSGSerialization()));
                                cmd.Parameters.AddWithValue("@pic", CommonLibrary.Zip.ZipData(bPicture));
                                cmd.CommandType = CommandType.Text;
                                // Exceptions from the existence check or from this INSERT are not
                                // caught here and reach the caller, unlike the parent rewrite and
                                // the delete that follow.
                                if (cmd.ExecuteNonQuery() > 0)
                                {
                                    try
                                    {
                                        // The parent row keeps only its Entries; SG and Picture
                                        // are overwritten with zipped empty strings.
                                        cmd.CommandText = "UPDATE SG_Database SET Entries = @entries, SG = @sg, Picture = @pic WHERE ID = @id";
                                        // Clear is needed because the command still carries the
                                        // child's four parameters, and @id must now name the
                                        // parent.
                                        cmd.Parameters.Clear();
                                        cmd.Parameters.AddWithValue("@id", AddTo);
                                        cmd.Parameters.AddWithValue("@entries", CommonLibrary.Zip.ZipData(data.GetEntriesSerialization()));
                                        cmd.Parameters.AddWithValue("@sg", CommonLibrary.Zip.ZipData(""));
                                        cmd.Parameters.AddWithValue("@pic", CommonLibrary.Zip.ZipData(""));
                                        cmd.CommandType = CommandType.Text;
                                        if (cmd.ExecuteNonQuery() > 0)
                                            retVal = true;
                                    }
                                    catch { }
                                    // Deleting the child row after a failed parent rewrite keeps
                                    // the parent's stored list in step with the child rows that
                                    // exist.
                                    if (!retVal)
                                    {
                                        try
                                        {
                                            cmd.CommandText = "DELETE FROM SG_Database WHERE ID = @id";
                                            cmd.Parameters.Clear();
                                            cmd.Parameters.AddWithValue("@id", sID);
                                            cmd.CommandType = CommandType.Text;
                                            cmd.ExecuteNonQuery();
                                        }
                                        catch { }
                                    }
                                }
                                // If the insert wrote no row, the parent is untouched, and only
                                // the in-memory name is rolled back.
                                if (retVal == false)
                                    data.Entries.Remove(Entry.Name);
                            }
                        }
                    }
                }
                return retVal;
            }
        }

        /// <summary>
        /// Removes the child at EntryPath from the parent at RemoveFrom. The child row is deleted
        /// only when it has no entries of its own and the parent lists its Name; the parent's list
        /// is then rewritten without it. If the child row is already gone but the parent still
        /// lists the name, only the parent is rewritten. Returns true only when the parent UPDATE
        /// changes a row, and any error gives false.
        /// </summary>
        public bool RemoveSGData(string RemoveFrom, string EntryPath)
        {
            bool retVal = false;
            lock (m_sLocker)
            {
                _cachedSGEntries = null;
                // Both nodes are read fresh from the database, bypassing the cache cleared just
                // above.
                SGDataNode g = GetSGEntriesUncached(RemoveFrom);
                SGDataNode data = GetSGEntriesUncached(EntryPath);
                try
                {
                    int rows = 0;
                    // A node that still has children is not deleted. rows then stays 0, and
                    // because data is not null the parent is left unchanged too.
                    if (data != null && data.Entries.Count <= 0)
                    {
                        if (g != null && g.Entries.Contains(data.Name))
                        {
                            using (SqlConnection con = GetSQLConnection())
                            {
                                using (SqlCommand cmd = con.CreateCommand())
                                {
                                    cmd.CommandText = "DELETE FROM SG_Database WHERE ID = @id";
                                    cmd.Parameters.AddWithValue("@id", EntryPath);
                                    cmd.CommandType = CommandType.Text;
                                    rows = cmd.ExecuteNonQuery();
                                }
                            }
                        }
                    }

                    // The child name is EntryPath with the "RemoveFrom\" text removed. For
                    // example, "DATABASE\Reds\Ruby" under "DATABASE\Reds" gives "Ruby". Replace
                    // removes every occurrence, not just a leading one.
                    string Name = EntryPath.Replace(RemoveFrom + "\\", string.Empty);
                    // g is non-null in both branches, because rows can only be above 0 after the g
                    // != null check passed.
                    if (rows > 0 || (data == null && g != null && g.Entries.Contains(Name)))
                    {
                        g.Entries.Remove(Name);
                        int rets = 0;
                        using (SqlConnection con = GetSQLConnection())
                        {
                            using (SqlCommand cmd = con.CreateCommand())
                            {
                                // This is the same parent rewrite as in AddSGData: SG and Picture
                                // are reset to zipped empty strings, and only Entries is kept.
                                cmd.CommandText = "UPDATE SG_Database SET Entries = @entries, SG = @sg, Picture = @pic WHERE ID = @id";
                                cmd.Parameters.AddWithValue("@id", RemoveFrom);
                                cmd.Parameters.AddWithValue("@entries", CommonLibrary.Zip.ZipData(g.GetEntriesSerialization()));
                                cmd.Parameters.AddWithValue("@sg", CommonLibrary.Zip.ZipData(""));
                                cmd.Parameters.AddWithValue("@pic", CommonLibrary.Zip.ZipData(""));
                                cmd.CommandType = CommandType.Text;
                                rets = cmd.ExecuteNonQuery();
                            }
                        }
                        if (rets > 0)
                            retVal = true;
                    }
                }
                catch { }
            }
            return retVal;
        }

        /// <summary>
        /// Returns the SGDataNode at path, typed as object, and caches it per path until the next
        /// AddSGData or RemoveSGData clears the whole dictionary. A null result is cached too, so a
        /// missing path is not queried again. A null path shares its key with the empty path.
        /// </summary>
        public object GetSGEntries(string path)
        {
            SGDataNode ret = null;
            lock (m_sLocker)
            {
                if (_cachedSGEntries != null && _cachedSGEntries.TryGetValue(path ?? string.Empty, out ret))
                    return ret;

                ret = GetSGEntriesUncached(path);

                if (_cachedSGEntries == null)
                    _cachedSGEntries = new Dictionary<string, SGDataNode>();

                _cachedSGEntries[path ?? string.Empty] = ret;
            }
            return ret;
        }

        /// <summary>
        /// Reads the zipped Entries column of the SG_Database row whose ID equals path, unzips it
        /// to text, and loads it into a new SGDataNode. Returns null when the row is missing, when
        /// unzipping fails or gives empty text, or when the query throws. AddSGData treats that
        /// null as a missing parent.
        /// </summary>
        private SGDataNode GetSGEntriesUncached(string path)
        {
            SGDataNode ret = null;
            try
            {
                using (SqlConnection con = GetSQLConnection())
                {
                    using (SqlCommand cmd = new SqlCommand("select Entries from SG_Database where ID = @id", con))
                    {
                        cmd.Parameters.AddWithValue("@id", path ?? string.Empty);
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                string s = "";
                                try
                                {
                                    s = TormeVex.Zip.UnZipData((byte[])dr[0]);
                                }
                                catch { }
                                if (s.Length > 0)
                                {
                                    ret = new SGDataNode();
                                    ret.LoadEntriesSerialization(s);
                                    // AddSGData and RemoveSGData load their nodes here, so the
                                    // lists they write back are stored in sorted order.
                                    ret.Entries.Sort();
                                }
                            }
                        }
                    }
                }
            }
            catch { }
            return ret;
        }

        #endregion Stained Glass stuff
    }
}
