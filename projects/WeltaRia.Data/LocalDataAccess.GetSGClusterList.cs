using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.Common;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Linq;
using System.Security.Cryptography;
using System.Threading;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using RaptorDB;

using RDIndexArray = System.Collections.Generic.List<object>;



namespace WeltaRia.Data
{
    /// <summary>
    /// Summary description for LocalDataAccess.
    /// </summary>
    public partial class LocalDataAccess : IAppDataAccess
    {
        #region Built-In SG Functions
        #region StainedGlass Functions
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sClusterType"></param>
        /// <returns></returns>
        public ArrayList GetSGClusterList(string sClusterType)
        {
            ArrayList oWebClusterList = new ArrayList();

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "select * from SG_Clusters";
                    if (sClusterType.Length > 0)
                    {
                        sSQL += " where Type = @Type";
                    }
                    sSQL += " order by Name";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        if (sClusterType.Length > 0)
                        {
                            oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Type", sClusterType));
                        }

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow oRow in oDS.Tables[0].Rows)
                                {
                                    ClusterPiece oNewClusterPiece = new ClusterPiece();

                                    oNewClusterPiece.FriendlyID = Int32.Parse(oRow["ID"].ToString());

                                    try
                                    {
                                        oNewClusterPiece.Name = oRow["Name"].ToString();
                                    }
                                    catch
                                    {
                                        //no big deal
                                    }

                                    try
                                    {
                                        oNewClusterPiece.PartNumber = oRow["PartNumber"].ToString();
                                    }
                                    catch
                                    {
                                        oNewClusterPiece.PartNumber = "";
                                    }

                                    try
                                    {
                                        oNewClusterPiece.Description = oRow["Description"].ToString();
                                    }
                                    catch
                                    {
                                        oNewClusterPiece.Description = "";
                                    }
                                    try
                                    {
                                        if (oRow["HasBevel"] != DBNull.Value)
                                        {
                                            bool result;
                                            bool.TryParse(oRow["HasBevel"].ToString(), out result);
                                            oNewClusterPiece.HasBevel = result;
                                        }
                                    }
                                    catch //keep in case it bombs
                                    {
                                        oNewClusterPiece.HasBevel = false;
                                    }
                                    try
                                    {
                                        if (oRow["SolderCount"] != DBNull.Value)
                                        {
                                            int result;
                                            int.TryParse(oRow["SolderCount"].ToString(), out result);
                                            oNewClusterPiece.SolderCount = result;
                                        }
                                    }
                                    catch
                                    {
                                        oNewClusterPiece.SolderCount = 0;
                                    }

                                    try
                                    {
                                        if (oRow["DXF"] != DBNull.Value)
                                        {
                                            oNewClusterPiece.DXF = Zip.UnZipDataByte((byte[])oRow["DXF"]);
                                        }
                                    }
                                    catch
                                    { }

                                    try
                                    {
                                        if (oRow["DXFImage"] != DBNull.Value)
                                        {
                                            byte[] yBuffer = Zip.UnZipDataByte((byte[])oRow["DXFImage"]);

                                            if (yBuffer.Length != 0)
                                            {
                                                MemoryStream imgStream = new MemoryStream(yBuffer, true);
                                                imgStream.Write(yBuffer, 0, yBuffer.Length);
                                                imgStream.Position = 0;

                                                oNewClusterPiece.Image = new Bitmap(imgStream);
                                            }
                                        }
                                    }
                                    catch
                                    { }

                                    oWebClusterList.Add(oNewClusterPiece);
                                }
                            }
                        }
                    }
                }
                catch {}
            }
            return oWebClusterList;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public ArrayList GetSGClusterTypes()
        {
            ArrayList oClusterTypes = new ArrayList();

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "select * from SG_ClusterTypes";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow oRow in oDS.Tables[0].Rows)
                                {

                                    oClusterTypes.Add(oRow["ClusterTypes"].ToString());
                                }
                            }
                        }
                    }
                }
                catch { }
            }

            return oClusterTypes;
        }
        #endregion

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public ArrayList GetStainedGlassList()
        {
            ArrayList alGlasses = new ArrayList();

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "select * from SG_Glass order by GlassID";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();

                            //Fill up StainedGlass List
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow oRow in oDS.Tables[0].Rows)
                                {
                                    float fTempHolder = 0.0f;
                                    SGPiece sg = new SGPiece();

                                    sg.FriendlyID = Int32.Parse(oRow["GlassID"].ToString());
                                    sg.PartNumber = oRow["PartNumber"].ToString();

                                    try
                                    {
                                        if (oRow["Thickness"] != DBNull.Value)
                                        {
                                            sg.Thickness = oRow["Thickness"].ToString();
                                        }
                                    }

                                    catch //keep in case it bombs
                                    { }
                                    try
                                    {
                                        if (oRow["GlassImage"] != DBNull.Value)
                                        {
                                            byte[] yBuffer = Zip.UnZipDataByte((byte[])oRow["GlassImage"]); ;

                                            if (yBuffer.Length != 0)
                                            {
                                                MemoryStream imgStream = new MemoryStream(yBuffer, true);
                                                imgStream.Write(yBuffer, 0, yBuffer.Length);
                                                imgStream.Position = 0;

                                                sg.Image = new Bitmap(imgStream);
                                            }
                                        }
                                    }
                                    catch //keep in case it bombs
                                    { }

                                    try
                                    {
                                        
                                        bool result;
                                        if (oRow["HasBevel"] != DBNull.Value && 
                                            bool.TryParse(oRow["HasBevel"].ToString(), out result))
                                            {
                                                sg.CanBevel = result;
                                            }
                                    }
                                    catch
                                    { }

                                    try
                                    {
                                        bool result;
                                        if (oRow["HasGrain"] != DBNull.Value && 
                                            bool.TryParse(oRow["HasGrain"].ToString(), out result))
                                            {
                                                sg.HasGrain = result;
                                            }
                                    }
                                    catch //keep in case it bombs
                                    { }

                                    try
                                    {
                                        if (oRow["GrainDirection"] != DBNull.Value)
                                        {
                                            fTempHolder = sg.GrainDirection;
                                            if (float.TryParse(oRow["GrainDirection"].ToString(), out fTempHolder))
                                            {
                                                sg.GrainDirection = fTempHolder;
                                            }
                                        }
                                    }

                                    catch //keep in case it bombs
                                    { }

                                    try
                                    {
                                        if (oRow["Description"] != DBNull.Value)
                                        {
                                            sg.Description = oRow["Description"].ToString();
                                        }
                                    }
                                    catch //keep in case it bombs
                                    { }

                                    try
                                    {
                                        if (oRow["Difficulty"] != DBNull.Value)
                                        {
                                            fTempHolder = sg.Difficulty;
                                            if (float.TryParse(oRow["Difficulty"].ToString(), out fTempHolder))
                                            {
                                                sg.Difficulty = fTempHolder;
                                            }
                                        }
                                    }
                                    catch //keep in case it bombs
                                    { }
                                    try
                                    {
                                        if (oRow["Color"] != DBNull.Value)
                                        {
                                            sg.Color = oRow["Color"].ToString();
                                        }
                                    }
                                    catch //keep in case it bombs
                                    { }

                                    try
                                    {
                                        if (oRow.Table.Columns.Contains("Texture"))
                                        {
                                            if (oRow["Texture"] != DBNull.Value)
                                            {
                                                sg.Texture = oRow["Texture"].ToString();
                                            }
                                        }
                                    }
                                    catch //keep in case it bombs
                                    { }

                                    if (oRow["Name"] != DBNull.Value)
                                    {
                                        sg.PartName = oRow["Name"].ToString();
                                    }

                                    alGlasses.Add(sg);
                                }
                            }
                        }
                    }
                }
                catch { }
            }

            return alGlasses;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public ArrayList GetSGBevelWidthList()
        {
            ArrayList width = new ArrayList();

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "SELECT * FROM SG_BevelWidth ";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow oRow in oDS.Tables[0].Rows)
                                {
                                    string m = "";

                                    try
                                    {
                                        m = (string)oRow["Width"];
                                    }
                                    catch //keep in case it bombs
                                    {}

                                    width.Add(m);
                                }
                            }
                        }
                    }
                }
                catch { }
            }

            return width;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public double GetSGDimension(ref string type)
        {
            double realValue = 0.0;

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "SELECT SG_Dimension.DimensionValue FROM SG_Dimension WHERE (((SG_Dimension.Dimension)=@Dimension)) ";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Dimension", type));

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                if (type.Equals("TotalThickness"))
                                {
                                    realValue = 1.0;
                                    type = (string)oDS.Tables[0].Rows[0].ItemArray[0];
                                }
                                else
                                {
                                    foreach (DataRow oRow in oDS.Tables[0].Rows)
                                    {
                                        type = oRow.ItemArray[0].ToString();

                                        if (!double.TryParse(type, out realValue))
                                        {
                                            realValue = 0.0;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch { }
            }

            return realValue;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="type"></param>
        /// <param name="dimensionvalue"></param>
        /// <returns></returns>
        public bool SetSGDimension(string type, double dimensionvalue)
        {
            lock (m_oLocker)
            {
                int result = 0;

                try
                {
                    string sSQL = "UPDATE SG_Dimension SET DimensionValue = @DimensionValue WHERE Dimension = @Dimension";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            oDataAdapter.UpdateCommand = oCommand;
                            oDataAdapter.UpdateCommand.CommandType = System.Data.CommandType.Text;
                            oDataAdapter.UpdateCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@DimensionValue", dimensionvalue));
                            oDataAdapter.UpdateCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Dimension", type));

                            using (DBFactory.BuildCommand(m_ProviderType, oDataAdapter))
                            {
                                // Update the database
                                result = oDataAdapter.UpdateCommand.ExecuteNonQuery();
                            }
                        }
                    }
                }
                catch { }

                if (result > 0)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            //End Lock
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="iID"></param>
        /// <param name="sFamily"></param>
        /// <param name="oImg"></param>
        /// <param name="sXMLData"></param>
        /// <param name="fHeight"></param>
        /// <param name="fWidth"></param>
        /// <param name="fDim1"></param>
        /// <param name="fDim2"></param>
        /// <param name="sDescription"></param>
        /// <returns></returns>
        [Obsolete("SaveSGConfiguration is no longer supported and will not save any changes.", true)]
        public bool SaveSGConfiguration(ref int iID, String sFamily, Image oImg, String sXMLData, float fHeight,
            float fWidth, float fDim1, float fDim2, String sDescription)
        {

            return false;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        [Obsolete("GetSGConfiguration is no longer supported and will return an empty list.", true)]
        public ArrayList GetSGConfiguration()
        {
            return new ArrayList();

        }

        public string GetDefaultVisibleLayers()
        {
            string layers = "";

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "SELECT * FROM SG_Dimension WHERE (((SG_Dimension.Dimension)='VisibleLayers')) ";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            layers = oDS.Tables[0].Rows[0]["DimensionValue"].ToString();
                        }
                    }
                }
                catch { }
            }

            return layers;
        }
        #endregion

        #region Built-In QG Functions
        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public ArrayList GetSGUnitTypes()
        {
            ArrayList types = new ArrayList();

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "SELECT * FROM SG_UnitType ";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow oRow in oDS.Tables[0].Rows)
                                {
                                    string m = "";

                                    try
                                    {
                                        m = (string)oRow["DisplayName"];
                                    }
                                    catch //keep in case it bombs
                                    {}

                                    types.Add(m);
                                }
                            }
                        }
                    }
                }
                catch { }
            }

            return types;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public Hashtable/*<String, int>*/ GetSGDisplayUnits()
        {
            Hashtable realValues = new Hashtable();

            lock (m_oLocker)
            {
                try
                {
                    string sSQL = "SELECT * FROM SG_Dimension WHERE (((SG_Dimension.Dimension) like '%DisplayUnit')) ";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;

                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                        {
                            DataSet oDS = new DataSet();
                            oDataAdapter.Fill(oDS);

                            if (oDS.Tables[0].Rows.Count > 0)
                            {
                                realValues = new Hashtable(oDS.Tables[0].Rows.Count);
                                foreach (DataRow row in oDS.Tables[0].Rows)
                                {
                                    try
                                    {
                                        realValues.Add(row.ItemArray[1].ToString(), Int32.Parse(row.ItemArray[2].ToString()));
                                    }
                                    catch { }
                                }
                            }
                        }
                    }
                }
                catch { }
            }

            return realValues;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="sTableName"></param>
        /// <param name="oDataAdapter"></param>
        /// <returns></returns>
        public DataTable GetDataTable(String sTableName, out ArrayList oDataAdapter)
        {
            oDataAdapter = new ArrayList();
            try
            {
                string sSQL = "SELECT * FROM " + sTableName;

                DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn);
                oCommand.CommandType = System.Data.CommandType.Text;

                DbDataAdapter oDataAdapter1 = DBFactory.GetDataAdapter(m_ProviderType, oCommand);
                DBFactory.BuildCommand(m_ProviderType, oDataAdapter1);
                //Add the data adapter to the array

                oDataAdapter.Add(oDataAdapter1);
                DataSet ds = new DataSet();
                oDataAdapter1.Fill(ds);

                return ds.Tables[0];
            }
            catch {}

            return null;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="AddTo"></param>
        /// <param name="EntryObj"></param>
        /// <returns></returns>
        public bool AddSGData(string AddTo, object EntryObj)
        {
            return false;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="RemoveFrom"></param>
        /// <param name="EntryName"></param>
        /// <returns></returns>
        public bool RemoveSGData(String RemoveFrom, String EntryName)
        {

            return false;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="EntryName"></param>
        /// <returns></returns>
        public object GetSGEntries(String EntryName)
        {

            return null;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="EntryName"></param>
        /// <returns></returns>
        public object GetSGData(String EntryName)
        {

            return null;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="EntryName"></param>
        /// <returns></returns>
        public Image GetSGPicture(String EntryName)
        {


            return null;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="RenameAt"></param>
        /// <param name="EntryPath"></param>
        /// <param name="NewEntry"></param>
        /// <returns></returns>
        public bool RenameSGData(string RenameAt, string EntryPath, string NewEntry)
        {

            return false;
        }
        #endregion

        #region Query Glass/Other Functions
        /// <summary>
        /// 
        /// </summary>
        /// <param name="FieldName"></param>
        /// <param name="TableName"></param>
        /// <param name="FilterField"></param>
        /// <param name="Criteria"></param>
        /// <returns></returns>
        public object GetFieldForTable(string FieldName, string TableName, string FilterField, string Criteria)
        {
            object objResult = null;
            string sSQL = "select ";

            if (m_ProviderType == DataProviderType.SqlServer)
            {
                sSQL += "TOP 1 ";
            }

            sSQL += FieldName + " FROM " + TableName + " WHERE " + FilterField + " = @Criteria";

            if (m_ProviderType == DataProviderType.SqlServerCe)
            {
                sSQL += " LIMIT 1";
            }

            using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
            {
                oCommand.CommandType = CommandType.Text;
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Criteria", (object)Criteria ?? DBNull.Value));

                try
                {
                    using (DbDataReader oDR = oCommand.ExecuteReader())
                    {

                        if (oDR.Read())
                        {
                            objResult = oDR[FieldName];
                        }
                    }
                }
                catch
                {	//Whatever, it's only a null value
                    objResult = null;
                }
            }

            return objResult;
        }
        #endregion

        #region NFRC Functions
        /// <summary>
        /// 
        /// </summary>
        /// <param name="SourceWindow"></param>
        /// <param name="UFactor"></param>
        /// <returns></returns>
        public bool GetNFRCValues(object SourceWindow, out float UFactor)
        {
            float fUnused = -1f;
            string sUnused;
            return GetNFRCValues(SourceWindow, out UFactor, out fUnused, out fUnused, out fUnused, out fUnused, out sUnused, out sUnused);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="perfRowData"></param>
        /// <returns></returns>
        public Dictionary<NFRCFields, string> GetNFRCLookupDataForRow(NFRCAnswerValues perfRowData)
        {
            return DataAccessStatic.GetNFRCLookupDataForRow(pplusConn, perfRowData, m_oNFRCRatingsDynamicTableColumnList);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL)
        {
            string sUnused;
            return GetNFRCValues(SourceWindow, out UFactor, out CR, out SHGC, out VT, out AL, out sUnused, out sUnused);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL, out string CPD)
        {
            string sUnused;
            return GetNFRCValues(SourceWindow, out UFactor, out CR, out SHGC, out VT, out AL, out sUnused, out CPD);
        }

        /// <summary>
        /// Finds the NFRC group matching the window's current answers and returns its values.
        /// </summary>
        /// <returns>true if a matching group with values was found</returns>
        public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL, out string extraFields, out string CPD)
        {
            bool bFound = false;

            UFactor = -1f;
            CR = -1f;
            SHGC = -1f;
            VT = -1f;
            AL = -1f;
            extraFields = string.Empty;
            CPD = string.Empty;

            Dictionary<int, NFRCValue2> nfrcValueDict = BuildNFRCValueList((AWindow)SourceWindow);

            if (nfrcValueDict != null && nfrcValueDict.Keys.Count > 0)
            {
                List<NFRCGroup2> nfrcGroups = null;
                NFRCWindow nfrcWindow = new NFRCWindow((AWindow)SourceWindow);
                _NFRCGroupCache.TryGetValue(nfrcWindow, out nfrcGroups);

                if (nfrcGroups == null)
                {
                    int[] groupIDs = new int[nfrcValueDict.Keys.Count];
                    nfrcValueDict.Keys.CopyTo(groupIDs, 0);

                    nfrcGroups = BuildNFRCGroupList(groupIDs);

                    // Keep the groups in the order of the value list.
                    List<NFRCGroup2> orderedGroups = groupIDs.Join(nfrcGroups,
                        groupID => groupID,
                        nfrcGroup => nfrcGroup.GroupID,
                        (groupID, nfrcGroup) => nfrcGroup).ToList();

                    if (orderedGroups != null)
                    {
                        nfrcGroups = orderedGroups;
                    }

                    _NFRCGroupCache.Add(nfrcWindow, nfrcGroups);
                }

                NFRCGroup2 matchingGroup = null;
                if (nfrcGroups != null)
                {
                    foreach (NFRCGroup2 nfrcGroup in nfrcGroups)
                    {
                        if (nfrcGroup.MatchesWindowsCurrentAnswers(((AWindow)SourceWindow).QuestionGroups))
                        {
                            matchingGroup = nfrcGroup;
                            break;
                        }
                    }
                }

                NFRCValue2 nfrcValue = null;
                if (matchingGroup != null && nfrcValueDict.TryGetValue(matchingGroup.GroupID, out nfrcValue))
                {
                    bFound = true;
                    UFactor = nfrcValue.UFactor;
                    CR = nfrcValue.CR;
                    SHGC = nfrcValue.SHGC;
                    VT = nfrcValue.VT;
                    AL = nfrcValue.AL;
                    extraFields = nfrcValue.ExtraFields;
                    CPD = nfrcValue.CPD;
                }
            }

            return bFound;
        }
        #endregion

        //used in get nfrc values
        #region Private Sub-Functions
        /// <summary>
        /// Gets the NFRC values for the source window, caching them per NFRC key.
        /// </summary>
        /// <param name="SourceWindow"></param>
        /// <returns></returns>
        private Dictionary<int, NFRCValue2> BuildNFRCValueList(AWindow SourceWindow)
        {
            Dictionary<int, NFRCValue2> nfrcValueDict = new Dictionary<int, NFRCValue2>();
            
            if ((int)m_eCurrentSchemaVersion >= 31)
            {
                NFRCWindow nfrcWindow = new NFRCWindow(SourceWindow);
                
                // First, try to get the data from the cache.
                if (_NFRCValueLookupCache.ContainsKey(nfrcWindow))
                {
                    nfrcValueDict = _NFRCValueLookupCache[nfrcWindow];
                }
                //Otherwise, get the data from the database.
                else
                {
#if !NO_RAPTORDB
                    if (UseNfrcDiskCache())
                    {
                        // Second, try to get the data from the NoSql NFRC Values database.
                        nfrcValueDict = GetNfrcValuesFromNoSql(nfrcWindow);
                    }
                    else
                    {
#endif
                        // Finally, get the data from the database.
                        nfrcValueDict = GetNFRCValuesFromDatabase(nfrcWindow);
#if !NO_RAPTORDB

                    }
#endif

                    //Always add to the cache.
                    _NFRCValueLookupCache.Add(nfrcWindow, nfrcValueDict);
                }
            }

            return nfrcValueDict;
        }

        private NFRCValueList GetNfrcValuesFromNoSql(NFRCWindow sourceWindow)
        {
            NFRCValueList nfrcValueDict = null;
            string databaseFilePath = Path.Combine(this.PKMDBPath, "NFRC\\Values");

            using (var nfrcValuesMutex = CreateGlobalMutex(NFRC_VALUES_MUTEX))
            {
                if (nfrcValuesMutex != null && nfrcValuesMutex.WaitOne(NFRC_MUTEX_TIMEOUT))
                {
                    try
                    {
                        using (RaptorDBString32 database = new RaptorDBString32(databaseFilePath, saveOnExit: false, multiThreaded: false, readOnly: true))
                        {
                            try
                            {
                                byte[] nfrcValuesBytes;
                                if (database.Get(sourceWindow.ToString(), out nfrcValuesBytes))
                                {
                                    nfrcValueDict = NFRCValueList.LoadSerialization(nfrcValuesBytes);
                                }
                            }
                            catch (Exception ex)
                            {
                                try
                                {
                                    using (StreamWriter writer = new StreamWriter("NFRC_VALUES_LOG.txt", append: true))
                                    {
                                        writer.WriteLine("[{0}] Error retrieving key: {1}", DateTime.Now, sourceWindow);
                                        writer.WriteLine(ex.ToString());
                                    }
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                    finally
                    {
                        nfrcValuesMutex.ReleaseMutex(); // release the Mutex
                    }
                }
            }

            //if we failed to load disk cache
            if(nfrcValueDict == null)
            {
                nfrcValueDict = GetNFRCValuesFromDatabase(sourceWindow);

                using (var nfrcValuesMutex = CreateGlobalMutex(NFRC_VALUES_MUTEX))
                {
                    if (nfrcValuesMutex != null)
                    {
                        /* Insert it back into the NoSql Values database. */
                        var binaryData = nfrcValueDict.GetBinarySerialization();

                        if (nfrcValuesMutex.WaitOne(NFRC_MUTEX_TIMEOUT))
                        {
                            try
                            {
                                using (RaptorDBString32 database = new RaptorDBString32(databaseFilePath, saveOnExit: false, multiThreaded: false, readOnly: false))
                                {
                                    try
                                    {

                                        database.Set(sourceWindow.ToString(), binaryData);
                                        database.Shutdown();
                                    }
                                    catch (Exception ex)
                                    {
                                        try
                                        {
                                            using (StreamWriter writer = new StreamWriter("NFRC_VALUES_LOG.txt", append: true))
                                            {
                                                writer.WriteLine("[{0}] Error inserting key: {1}", DateTime.Now, sourceWindow.ToString());
                                                writer.WriteLine(ex.ToString());
                                            }
                                        }
                                        catch
                                        { }

                                    }
                                }
                            }
                            finally
                            {
                                nfrcValuesMutex.ReleaseMutex(); // release the Mutex
                            }
                        }
                    }
                }
            }

            return nfrcValueDict;
        }
        #endregion
    }
}
