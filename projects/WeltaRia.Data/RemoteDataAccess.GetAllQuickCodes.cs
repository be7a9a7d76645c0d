/*
 * Reads quick codes, window-set standards, window standards, non-configured items, number-wide
 * values and question GUIDs from SQL Server, and hands out a configured grille engine. Each read
 * opens a connection through GetSQLConnection and disposes it in a finally or using block. Most
 * reads pick a stored procedure or inline SQL by comparing m_eCurrentSchemaVersion with
 * DBSchemaVersions thresholds, then map the rows into QuickCode or Standard objects, an ArrayList
 * or a DataSet. Quick codes get m_iCurrentBrandID and, except fully configured ones, are dropped
 * when their window-set ID is in GetFilteredWindowSetIDs. Several methods hold the shared
 * m_sLocker, and some run several readers in sequence on one connection, closing each before the
 * next opens.
 */
using System;
using WeltaRia.Grille;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using WeltaRia.Data;
using WeltaRia.Data.Cache;
using TormeVex.CentralizedProductFiltering;
using WeltaRia;
using TormeVex;
using System.Linq;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>
    /// This class is a driver and class factory for ParadigmPlus. This class should be the only way 
    /// client allocations access ParadigmPlus and all functions for ParadigmPlus should be memebers of this 
    /// class. 
    /// 
    /// Ex. Get Quickcode should
    /// be a function in this class. All DLL's called by RemoteDataAccess class should not call functions in 
    /// RemoteDataAccess.
    /// </summary>
    public partial class RemoteDataAccess : IAppDataAccess
    {
        #region "API Quickcode Functions"

        /// <summary>
        /// Builds one list of quick codes from four sources, read in fixed order. They are
        /// WindowsetStandards (WindowSetStandards1), WindowsetStandards2 (WindowSetStandards2), the
        /// QuickCode table (QuickCode) and FullyConfiguredQuickCodes rows of type 1
        /// (FullyConfigured1). Entries are appended in that order, so the list is grouped by source
        /// rather than sorted overall. Only the WindowsetStandards2 read is allowed to fail
        /// silently. An exception in any other read propagates after the connection is disposed,
        /// and nothing is returned.
        /// </summary>
        public ZALDETIAArrayList3 GetAllQuickCodes()
        {
            // Holds m_sLocker for the whole read, so this method cannot overlap any other method
            // of this instance that locks the same object.
            lock (m_sLocker)
            {
                QuickCode oQC;
                QuickCodeList oQCList = new QuickCodeList();

                string strSQL;
                SqlCommand oComm;
                // One reader variable is reused for all four queries; the inner catch below tests
                // it before closing.
                SqlDataReader dr = null;
                SqlConnection pplusConn = GetSQLConnection();

                try
                {

                    // Schemas at or above v35_InitialCommit use stored procedures. Older schemas
                    // get the inline SELECT, which depends on the enum values of DBSchemaVersions
                    // being ordered by schema age.
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                    {
                        oComm = new SqlCommand("GetAllQuickCodes", pplusConn);
                        oComm.CommandType = CommandType.StoredProcedure;
                    }
                    else
                    {
                        // Only rows with a non-null quickcode are read, ordered by quickcode.
                        // NOLOCK reads without shared locks, so rows from uncommitted transactions
                        // can be returned.
                        strSQL = "select standardid, quickcode, WSID from WindowsetStandards  with (NOLOCK)  where quickcode is not null order by quickcode";
                        oComm = new SqlCommand(strSQL, pplusConn);
                        oComm.CommandType = CommandType.Text;
                    }

                    // A SqlConnection without multiple active result sets allows one open reader
                    // at a time. Each read loop therefore ends with Close before the next
                    // ExecuteReader.
                    dr = oComm.ExecuteReader();

                    while (dr.Read())
                    {
                        oQC = new QuickCode();
                        // The brand comes from the instance, not from the row, so every entry in
                        // the list carries the current brand.
                        oQC.BrandID = m_iCurrentBrandID;
                        oQC.Code = Convert.ToString(dr["QuickCode"]);
                        // StandardID is cast without a DBNull check here, so a null ID throws and
                        // aborts the whole method.
                        oQC.ID = (Guid)dr["StandardID"];
                        oQC.QuickCodeType = QuickCodeTypes.WindowSetStandards1;
                        oQC.StopAtLayout = false;
                        oQC.WSID = Convert.ToInt32(dr["WSID"]);

                        // Filtered window sets are fetched again for every row. For example, if
                        // the filter holds WSID 12, a row with WSID 12 is skipped and a row with
                        // WSID 7 is added.
                        if (!GetFilteredWindowSetIDs().Contains(oQC.WSID))
                        {
                            oQCList.Add(oQC);
                        }
                    }

                    dr.Close();

                    try
                    {
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                        {
                            oComm = new SqlCommand("GetAllQuickCodesFromWindowsetStandards2", pplusConn);
                            oComm.CommandType = CommandType.StoredProcedure;
                        }
                        else
                        {
                            // The left outer join keeps standards that belong to no group; for
                            // those rows GroupName comes back as DBNull.
                            strSQL =
                                "select standardid, quickcode, WSID, Height, Width, NumberWide, groupname from WindowsetStandards2  with (NOLOCK)  left outer join WindowSetStandardGroup on WindowSetStandardGroup.groupid = WindowsetStandards2.groupid where quickcode is not null order by quickcode";
                            oComm = new SqlCommand(strSQL, pplusConn);
                            oComm.CommandType = CommandType.Text;
                        }

                        dr = oComm.ExecuteReader();

                        while (dr.Read())
                        {
                            oQC = new QuickCode();
                            oQC.BrandID = m_iCurrentBrandID;
                            oQC.Code = Convert.ToString(dr["QuickCode"]);
                            oQC.ID = (Guid)dr["StandardID"];
                            oQC.QuickCodeType = QuickCodeTypes.WindowSetStandards2;
                            oQC.StopAtLayout = false;
                            oQC.WSID = Convert.ToInt32(dr["WSID"]);
                            // Convert.ToSingle accepts any numeric column type and narrows it to
                            // float. A DBNull height or width throws, which the catch below
                            // absorbs.
                            oQC.Height = Convert.ToSingle(dr["Height"]);
                            oQC.Width = Convert.ToSingle(dr["Width"]);
                            oQC.NumberWide = Convert.ToInt32(dr["NumberWide"]);

                            // When the join found no group, GroupName stays at its default.
                            if (dr["GroupName"] != System.DBNull.Value)
                            {
                                oQC.GroupName = (string)dr["GroupName"];
                            }

                            if (!GetFilteredWindowSetIDs().Contains(oQC.WSID))
                            {
                                oQCList.Add(oQC);
                            }
                        }
                        // If the read throws before this point, the catch below closes the reader,
                        // so the next ExecuteReader on the same connection can still run.
                        dr.Close();
                    }
                    catch
                    {
                        // don't throw an error because the user might not have any of these standards
                        // defined in their codebase
                        if (dr != null)
                        {
                            dr.Close();
                        }
                    }

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                    {
                        oComm = new SqlCommand("GetAllQuickCodesFromQuickCode", pplusConn);
                        oComm.CommandType = CommandType.StoredProcedure;
                    }
                    else
                    {
                        // The inline SELECT grows with the schema. For example, a schema at v1_04
                        // but below v1_10 produces "select
                        // id,code,stopatlayout,WindowSetID,numberwide,Description from QuickCode
                        // with (NOLOCK) order by code". The tree columns are added only when both
                        // thresholds are met.
                        strSQL = "select id,code,stopatlayout,WindowSetID,numberwide";
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_04)
                        {
                            strSQL += ",Description";

                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_10)
                            {
                                strSQL += ",TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName";
                            }
                        }
                        strSQL += " from QuickCode with (NOLOCK) order by code";
                        oComm = new SqlCommand(strSQL, pplusConn);
                        oComm.CommandType = CommandType.Text;
                    }

                    dr = oComm.ExecuteReader();

                    while (dr.Read())
                    {
                        oQC = new QuickCode();
                        oQC.BrandID = m_iCurrentBrandID;
                        // This source uses Code, ID and WindowSetID as column names, unlike the
                        // StandardID, QuickCode and WSID columns of the two standards tables.
                        oQC.Code = Convert.ToString(dr["Code"]);
                        oQC.ID = (Guid)dr["ID"];
                        oQC.QuickCodeType = QuickCodeTypes.QuickCode;
                        // StopAtLayout is taken from the row here; the other three sources always
                        // set it to false.
                        oQC.StopAtLayout = Convert.ToBoolean(dr["StopAtLayout"]);
                        oQC.WSID = Convert.ToInt32(dr["WindowSetID"]);
                        oQC.NumberWide = Convert.ToInt32(dr["NumberWide"]);

                        // The same thresholds gate which columns are read, so a column is only
                        // read when the inline SELECT asked for it. When the stored procedure runs
                        // instead, its result set must contain every column these checks read.
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_04)
                        {
                            if (dr["Description"] != System.DBNull.Value)
                            {
                                oQC.Description = dr["Description"].ToString();
                            }

                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_10)
                            {
                                if (dr["TreeID"] != System.DBNull.Value)
                                {
                                    // Unboxing with (int) requires the column to be exactly an
                                    // int. A smallint or bigint value throws InvalidCastException
                                    // even though it is not null.
                                    oQC.TreeID = (int) dr["TreeID"];
                                }

                                if (dr["TreeOrder"] != System.DBNull.Value)
                                {
                                    oQC.TreeOrder = (int) dr["TreeOrder"];
                                }

                                if (dr["ProductTreeImageLocation"] != System.DBNull.Value)
                                {
                                    oQC.ProductTreeImageRelativePath = dr["ProductTreeImageLocation"].ToString();
                                }

                                if (dr["ProductTreeDisplayName"] != System.DBNull.Value)
                                {
                                    oQC.ProductTreeDisplayName = dr["ProductTreeDisplayName"].ToString();
                                }
                            }
                        }

                        // Entries from the QuickCode table are filtered by WindowSetID, in the
                        // same way as the two standards sources.
                        if (!GetFilteredWindowSetIDs().Contains(oQC.WSID))
                        {
                            oQCList.Add(oQC);
                        }
                    }

                    dr.Close();

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                    {
                        oComm = new SqlCommand("GetAllQuickCodesFromFullyConfiguredQuickCodes", pplusConn);
                        oComm.CommandType = CommandType.StoredProcedure;
                    }
                    else
                    {
                        // For example, at v1_10 or later this produces "select
                        // ID,QuickCode,Description,TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName
                        // from FullyConfiguredQuickCodes with (NOLOCK) where QuickCodeType = 1".
                        // There is no ORDER BY, so the row order is not fixed.
                        strSQL = "select ID,QuickCode,Description";
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_10)
                        {
                            strSQL += ",TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName";
                        }
                        strSQL += " from FullyConfiguredQuickCodes with (NOLOCK) where QuickCodeType = 1";
                        oComm = new SqlCommand(strSQL, pplusConn);
                        oComm.CommandType = CommandType.Text;
                    }

                    dr = oComm.ExecuteReader();

                    while (dr.Read())
                    {
                        oQC = new QuickCode();
                        oQC.BrandID = m_iCurrentBrandID;
                        oQC.Code = dr["QuickCode"].ToString();

                        // A null ID leaves the entry with the default Guid instead of throwing.
                        if (dr["ID"] != System.DBNull.Value)
                        {
                            oQC.ID = (Guid)dr["ID"];
                        }

                        oQC.QuickCodeType = QuickCodeTypes.FullyConfigured1;
                        oQC.StopAtLayout = false;

                        // Description is read without a schema check, so this source always needs
                        // that column.
                        if (dr["Description"] != System.DBNull.Value)
                        {
                            oQC.Description = dr["Description"].ToString();
                        }

                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_10)
                        {
                            if (dr["TreeID"] != System.DBNull.Value)
                            {
                                oQC.TreeID = (int) dr["TreeID"];
                            }

                            if (dr["TreeOrder"] != System.DBNull.Value)
                            {
                                oQC.TreeOrder = (int) dr["TreeOrder"];
                            }

                            if (dr["ProductTreeImageLocation"] != System.DBNull.Value)
                            {
                                oQC.ProductTreeImageRelativePath = dr["ProductTreeImageLocation"].ToString();
                            }

                            if (dr["ProductTreeDisplayName"] != System.DBNull.Value)
                            {
                                oQC.ProductTreeDisplayName = dr["ProductTreeDisplayName"].ToString();
                            }
                        }

                        // Fully configured codes are added without the window-set filter, and
                        // their WSID is never set.
                        oQCList.Add(oQC);
                    }

                    dr.Close();
                }
                finally
                {
                    // The connection is disposed whether the reads succeed or throw. Any reader
                    // still open is closed along with it.
                    if (pplusConn != null)
                    {
                        pplusConn.Dispose();
                    }
                }

                // The list is returned after the finally block has run, so the connection is
                // already gone. The list is empty if no source had rows or every row was filtered
                // out.
                return oQCList;
            }
        }

        /// <summary>
        /// Finds one quick code by trying the same four sources in the same order as
        /// GetAllQuickCodes, and stops at the first source that yields a row. If a source returns
        /// several rows, each read overwrites retval, so the last row wins. For example, a code
        /// present in both WindowsetStandards2 and the QuickCode table comes back as a
        /// WindowSetStandards2 entry with Height, Width and NumberWide. It returns null when no
        /// source matches or when the match belongs to a filtered window set.
        /// </summary>
        public QuickCode GetQuickCode(string QuickCode)
        {
            lock (m_sLocker)
            {
                QuickCode retval = null;
                string strSQL;
                SqlCommand oComm;
                SqlDataReader dr;
                SqlParameter spSqlParam;

                SqlConnection pplusConn = GetSQLConnection();

                try
                {

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                    {
                        oComm = new SqlCommand("GetQuickCode", pplusConn);
                        oComm.CommandType = CommandType.StoredProcedure;
                        spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                        spSqlParam.Value = QuickCode;
                        oComm.Parameters.Add(spSqlParam);
                    }
                    else
                    {
                        strSQL = "select standardid, quickcode, WSID from WindowsetStandards  with (NOLOCK)  where quickcode = @QuickCode";
                        oComm = new SqlCommand(strSQL, pplusConn);
                        oComm.CommandType = CommandType.Text;
                        spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                        // A null code is sent as DBNull. Under the usual ANSI_NULLS setting, "=
                        // NULL" matches no row, so a null code falls through all four inline
                        // queries and returns null.
                        spSqlParam.Value = (object)QuickCode ?? DBNull.Value;
                        oComm.Parameters.Add(spSqlParam);
                    }

                    dr = oComm.ExecuteReader();

                    while (dr.Read())
                    {
                        retval = new QuickCode();
                        retval.Code = Convert.ToString(dr["QuickCode"]);

                        // Unlike GetAllQuickCodes, a null StandardID is tolerated here and leaves
                        // ID at the default Guid.
                        if ((dr["StandardID"]) != System.DBNull.Value)
                        {
                            retval.ID = (Guid) dr["StandardID"];
                        }

                        retval.QuickCodeType = QuickCodeTypes.WindowSetStandards1;
                        retval.StopAtLayout = false;
                        retval.WSID = Convert.ToInt32(dr["WSID"]);
                    }

                    dr.Close();
                    dr = null;

                    // Each later source is queried only while every earlier one has found nothing.
                    if (retval == null)
                    {
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                        {
                            oComm = new SqlCommand("GetQuickCode1", pplusConn);
                            oComm.CommandType = CommandType.StoredProcedure;
                            spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                            spSqlParam.Value = QuickCode;
                            oComm.Parameters.Add(spSqlParam);
                        }
                        else
                        {
                            // This lookup selects no groupname, so an entry found here has no
                            // GroupName, unlike the same row returned by GetAllQuickCodes.
                            strSQL = "select standardid, quickcode, WSID, Height, Width, numberwide from WindowsetStandards2  with (NOLOCK)  where quickcode = @QuickCode";
                            oComm = new SqlCommand(strSQL, pplusConn);
                            oComm.CommandType = CommandType.Text;
                            spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                            spSqlParam.Value = (object)QuickCode ?? DBNull.Value;
                            oComm.Parameters.Add(spSqlParam);
                        }

                        dr = oComm.ExecuteReader();

                        while (dr.Read())
                        {
                            retval = new QuickCode();
                            retval.Code = Convert.ToString(dr["QuickCode"]);

                            if ((dr["StandardID"]) != System.DBNull.Value)
                            {
                                retval.ID = (Guid) dr["StandardID"];
                            }

                            retval.QuickCodeType = QuickCodeTypes.WindowSetStandards2;
                            retval.StopAtLayout = false;
                            retval.WSID = Convert.ToInt32(dr["WSID"]);
                            retval.Height = Convert.ToSingle(dr["Height"]);
                            retval.Width = Convert.ToSingle(dr["Width"]);
                            retval.NumberWide = Convert.ToInt32(dr["NumberWide"]);
                        }

                        dr.Close();
                        dr = null;
                    }

                    if (retval == null)
                    {
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                        {
                            oComm = new SqlCommand("GetQuickCode2", pplusConn);
                            oComm.CommandType = CommandType.StoredProcedure;
                            spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                            spSqlParam.Value = QuickCode;
                            oComm.Parameters.Add(spSqlParam);
                        }
                        else
                        {
                            // The QuickCode table is matched on its code column, not on quickcode.
                            strSQL = "select id, code, stopatlayout, Windowsetid, numberwide from QuickCode  with (NOLOCK)  where code = @QuickCode";
                            oComm = new SqlCommand(strSQL, pplusConn);
                            oComm.CommandType = CommandType.Text;
                            spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                            spSqlParam.Value = (object)QuickCode ?? DBNull.Value;
                            oComm.Parameters.Add(spSqlParam);
                        }
                        
                        dr = oComm.ExecuteReader();

                        while (dr.Read())
                        {
                            retval = new QuickCode();
                            retval.Code = Convert.ToString(dr["Code"]);

                            if (dr["ID"] != System.DBNull.Value)
                            {
                                retval.ID = (Guid)dr["ID"];
                            }

                            retval.QuickCodeType = QuickCodeTypes.QuickCode;
                            retval.StopAtLayout = Convert.ToBoolean(dr["StopAtLayout"]);
                            retval.WSID = Convert.ToInt32(dr["WindowSetID"]);
                            retval.NumberWide = Convert.ToInt32(dr["NumberWide"]);
                        }

                        dr.Close();
                        dr = null;
                    }

                    if (retval == null)
                    {
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                        {
                            oComm = new SqlCommand("GetQuickCode3", pplusConn);
                            oComm.CommandType = CommandType.StoredProcedure;
                            spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                            spSqlParam.Value = QuickCode;
                            oComm.Parameters.Add(spSqlParam);
                        }
                        else
                        {
                            strSQL = "select id from FullyConfiguredQuickCodes  with (NOLOCK)  where QuickCode = @QuickCode";
                            oComm = new SqlCommand(strSQL, pplusConn);
                            oComm.CommandType = CommandType.Text;
                            spSqlParam = new SqlParameter("@QuickCode", SqlDbType.VarChar);
                            spSqlParam.Value = (object)QuickCode ?? DBNull.Value;
                            oComm.Parameters.Add(spSqlParam);
                        }
                        
                        dr = oComm.ExecuteReader();

                        while (dr.Read())
                        {
                            retval = new QuickCode();
                            // The FullyConfiguredQuickCodes query returns only the id, so Code is
                            // filled from the caller's argument.
                            retval.Code = QuickCode;

                            if (dr["ID"] != System.DBNull.Value)
                            {
                                retval.ID = (Guid)dr["ID"];
                            }

                            // WSID, Height and NumberWide are left at their defaults for a fully
                            // configured match.
                            retval.QuickCodeType = QuickCodeTypes.FullyConfigured1;
                            retval.StopAtLayout = false;
                        }

                        dr.Close();
                        dr = null;
                    }
                }
                finally
                {
                    if (pplusConn != null)
                    {
                        pplusConn.Dispose();
                    }
                }

                // The brand is stamped once here, after the connection is closed, whichever source
                // matched.
                if (retval != null)
                {
                    retval.BrandID = m_iCurrentBrandID;
                }

                // Fully configured codes are exempt from filtering, as in GetAllQuickCodes. For
                // example, a QuickCode-table match with WSID 12 becomes null when 12 is filtered,
                // which callers cannot tell apart from "not found".
                if (retval != null && retval.QuickCodeType != QuickCodeTypes.FullyConfigured1 &&
                    GetFilteredWindowSetIDs().Contains(retval.WSID))
                {
                    retval = null;
                }

                return retval;
            }
        }

        /// <summary>
        /// Returns every non-configured item in a DataSet table named NonConfiguredItems. The
        /// procedure name depends on the schema version: schemas below v1_03 call
        /// sp_GetAllNonConfiguredItems, and later ones call GetAllNonConfiguredItems.
        /// </summary>
        public DataSet GetAllNonConfiguredItems()
        {
            lock (m_sLocker)
            {
                string oStoredProceedure;
                DataSet oRets;

                SqlConnection pplusConn = GetSQLConnection();

                try
                {

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_03)
                    {
                        oStoredProceedure = "GetAllNonConfiguredItems";
                    }
                    else
                    {
                        oStoredProceedure = "sp_GetAllNonConfiguredItems";
                    }
                    // Other methods call ExecuteReader directly on connections from
                    // GetSQLConnection, which needs an open connection. Fill leaves such a
                    // connection open, so the finally block is what closes it.
                    SqlDataAdapter dt = new SqlDataAdapter(new SqlCommand(oStoredProceedure, pplusConn){CommandType = CommandType.StoredProcedure});
                    oRets = new DataSet();
                    // If the procedure returns more than one result set, Fill names the extra
                    // tables NonConfiguredItems1, NonConfiguredItems2 and so on.
                    dt.Fill(oRets, "NonConfiguredItems");
                }
                finally
                {
                    if (pplusConn != null)
                    {
                        pplusConn.Dispose();
                    }
                }
                

                return oRets;
            }
        }

        /// <summary>
        /// This function returns a unique group of question ID's from the Windows to Questions table.
        /// </summary>
        /// <param name="iWID">The Windowsid to search for</param>
        /// <returns>A Group of unique questionsids</returns>
        public ArrayList GetWindowStandardGUIDS(int iWID)
        {
            // Returns the QuestionID of each WindowsToQuestions row for the window whose
            // DefinesStandard is 1. Rows with a null QuestionID are skipped. The query has no
            // DISTINCT, so a question linked twice appears twice.
            lock (m_sLocker)
            {
                ArrayList alMain = new ArrayList();
                SqlCommand cmd;
                SqlDataReader dr;
                SqlConnection pplusConn = GetSQLConnection();

                try
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                    {
                        cmd = new SqlCommand("GetWindowStandardGUIDS", pplusConn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        SqlParameter spWID = new SqlParameter("@WindowID", SqlDbType.Int);
                        spWID.Value = iWID;
                        cmd.Parameters.Add(spWID);

                    }
                    else
                    {
                        cmd =
                         new SqlCommand(
                             "select WindowsToQuestions.QuestionID as QuestionID, Questions.DisplayName as DisplayName from WindowsToQuestions  with (NOLOCK)  inner join Questions   with (NOLOCK)  on Questions.QuestionID = WindowsToQuestions.QuestionID where WindowsToQuestions.WindowID = " +
                             iWID.ToString() + " and WindowsToQuestions.DefinesStandard = 1", pplusConn);
                        cmd.CommandType = CommandType.Text;
                    }

                    // CommandBehavior.CloseConnection closes the connection when the reader is
                    // disposed. The finally block then disposes the already closed connection.
                    using (dr = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (dr.Read())
                        {
                            if (dr["QuestionID"] != System.DBNull.Value)
                            {
                                // The ArrayList holds boxed Guid values, so callers must unbox
                                // each element as Guid.
                                alMain.Add((Guid) dr["QuestionID"]);
                            }
                        }
                    }
                }
                finally
                {
                    if (pplusConn != null)
                    {
                        pplusConn.Dispose();
                    }
                }

                return alMain;
            }
        }

        #endregion

        

        /// <summary>
        /// Does not take m_sLocker; it hands a fresh connection to DataAccessStatic and disposes
        /// that connection once the image bytes are returned.
        /// </summary>
        public byte[] GetWindowSetImage(int WSID)
        {
            using (var pplusConn = GetSQLConnection())
            {
                return DataAccessStatic.GetWindowSetImage(pplusConn, WSID, true);
            }
        }

        public bool IsWindowSetsQuickcodesAtRoot()
        {
            using (var pplusConn = GetSQLConnection())
            {
                // m_FilteredWindowSetsCache is passed by ref, so the static helper can replace the
                // instance's cache field, not just change its contents.
                return DataAccessStatic.IsWindowSetsQuickcodesAtRoot(pplusConn, true, m_eCurrentSchemaVersion,
                    oClientInfo, oUser, m_eWebContext,
                    ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, null, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Returns the NumberWide values for one window set as boxed ints, in the order the
        /// procedure returns them. Schemas below v1_03 call sp_GetWindowSetNumberWide. For example,
        /// rows 1, 2 and 3 give an ArrayList of [1, 2, 3], and no rows give an empty list.
        /// </summary>
        public System.Collections.ArrayList GetWindowSetNumberWide(int WindowSetID)
        {
            lock (m_sLocker)
            {
                string strSQLQuery;
                DataSet dsData;
                System.Collections.ArrayList alNumberWide = new ArrayList();
                SqlConnection pplusConn = GetSQLConnection();

                try
                {

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.v1_03)
                    {
                        strSQLQuery = "GetWindowSetNumberWide";
                    }
                    else
                    {
                        strSQLQuery = "sp_GetWindowSetNumberWide";
                    }

                    var oSqlCommand = new SqlCommand(strSQLQuery, pplusConn){CommandType = CommandType.StoredProcedure};
                    oSqlCommand.Parameters.Add("@WindowSetID", SqlDbType.Int).Value = WindowSetID;
                    SqlDataAdapter da = new SqlDataAdapter(oSqlCommand);
                    dsData = new System.Data.DataSet();
                    da.Fill(dsData, "NumberWide");

                    if (dsData.Tables[0].Rows.Count > 0)
                    {
                        foreach (DataRow dr in dsData.Tables[0].Rows)
                        {
                            // The (int) unbox requires a non-null int column; a DBNull or other
                            // numeric type throws out of the method after the connection is
                            // disposed.
                            alNumberWide.Add((int) dr["NumberWide"]);
                        }
                    }
                }
                finally
                {
                    if (pplusConn != null)
                    {
                        pplusConn.Dispose();
                    }
                }

                return alNumberWide;
            }
        }

        /// <summary>
        /// This function returns an instance of the GrilleEngine DLL that is the current version.
        /// </summary>
        /// <returns>The appropriate instance of the grille engine DLL</returns>
        public object GetGrilleEngine()
        {
            // Obtains an engine from GetGrilleEngineClass and copies this instance's settings into
            // it before returning it. These include the app config, debug flag, name-value list,
            // security XML, user, client information, performance list and property bag.
            // RemoteMode is always set to true here, and GetLibraryClass is called again on every
            // request. The return type is object, so callers must cast to AGrilleEngine.
            lock (m_sLocker)
            {
                AGrilleEngine obj = GetGrilleEngineClass();
                obj.ParadigmPlusAppConfig = m_oAppConfig;
                obj.RemoteMode = true;
                obj.DebugMode = debugmode;
                obj.ConfigNameValues = cnvList;
                obj.UserSecurityXML = sSecurityXML;
                obj.UserObject = oUser;
                obj.clientInfo = oClientInfo;
                obj.LibraryObject = GetLibraryClass();
                obj.paradigmPerformanceList = ppl;
                obj.PropertyBag = m_ahPropertyBag;
                return (object) obj;
            }
        }

        private AGrilleEngine GetGrilleEngineClass()
        {
            // When m_NoPkDLLs is set, the engine is constructed directly instead of going through
            // the class factory.
            if (m_NoPkDLLs)
            {
                return new clsGrilleEngine();
            }

            // The factory is keyed by "grilleengine" and the current brand. The direct cast throws
            // InvalidCastException if it hands back any other type.
            return (AGrilleEngine)moClassFactory.GetObject("grilleengine", null, m_iCurrentBrandID);
        }

        /// <summary>
        /// Opens a connection for the private overload and disposes it when the list is returned.
        /// </summary>
        public ZALDETIAArrayList3 GetAllWindowSetStandards(int WSID, ZALDETIAArrayList ExcludedGroups)
        {
            using (var pplusConn = GetSQLConnection())
            {
                return GetAllWindowSetStandards(WSID, ExcludedGroups, pplusConn);
            }
        }

        /// <summary>
        /// Collects the standards of a window set, first from windowsetstandards (Standards1) and
        /// then from windowsetstandards2 (Standards2). Rows in the second table are dropped if
        /// their GroupID belongs to one of the excluded group names. A failure in the second read
        /// is swallowed, keeping the first table's results. A failure in the first read discards
        /// everything and returns GetAllWindowSetStandardsOld(WSID) instead.
        /// </summary>
        private ZALDETIAArrayList3 GetAllWindowSetStandards(int WSID, ZALDETIAArrayList ExcludedGroups, SqlConnection pplusConn)
        {
            lock (m_sLocker)
            {
                string strSQL;

                StandardList oSL = new StandardList();
                Standard oStd;
                Double dbVar;

                // Group names are resolved before the try, on a separate connection opened by
                // GetGroupIDs. A failure there propagates to the caller instead of triggering the
                // fallback.
                ZALDETIAArrayList GroupIDs = GetGroupIDs(ExcludedGroups, WSID);

                try
                {

                    //add standards from windowsetstandards
                    strSQL =
                        "select standardid, width, height, name, hashvalue, VisibleInConfigurator, numberwide from windowsetstandards   with (NOLOCK) where wsid = @WindowSetID order by name";

                    using (var cmd = new SqlCommand(strSQL, pplusConn))
                    {
                        SqlParameter spWSID = new SqlParameter("@WindowSetID", SqlDbType.Int);
                        spWSID.Value = WSID;
                        cmd.Parameters.Add(spWSID);

                        cmd.CommandType = CommandType.Text;

                        using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                        {
                            DataSet ds = new DataSet();
                            da.Fill(ds, "windowsetstandards");

                            if (ds.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in ds.Tables[0].Rows)
                                {
                                    oStd = new Standard();
                                    // The height and Width columns must be SQL float, which
                                    // unboxes as Double, before narrowing to float. Any other
                                    // column type throws and sends the call to the fallback.
                                    dbVar = (Double) dr["height"];
                                    oStd.Height = (float) dbVar;

                                    dbVar = (Double) dr["Width"];
                                    oStd.Width = (float) dbVar;

                                    oStd.ID = (Guid) dr["StandardID"];
                                    oStd.Name = (string) dr["Name"];
                                    oStd.standardType = StandardTypes.Standards1;

                                    // If NumberWide or VisibleInConfigurator fails to unbox, for
                                    // example because it is null or not an int, Visible is forced
                                    // to true. NumberWide keeps whatever value it had.
                                    // VisibleInConfigurator 1 means visible, and any other int
                                    // such as 0 or 2 means hidden. A null value leaves Visible at
                                    // the Standard default.
                                    try
                                    {
                                        oStd.NumberWide = (int) dr["NumberWide"];

                                        if (dr["VisibleInConfigurator"] != System.DBNull.Value)
                                        {
                                            if ((int) dr["VisibleInConfigurator"] == 1)
                                            {
                                                oStd.Visible = true;
                                            }
                                            else
                                            {
                                                oStd.Visible = false;
                                            }
                                        }
                                    }
                                    catch
                                    {
                                        oStd.Visible = true;
                                    }

                                    // Convert.ToInt32 accepts any numeric HashValue type. A DBNull
                                    // throws and sends the whole call to the fallback.
                                    oStd.HashCode = Convert.ToInt32(dr["HashValue"]);

                                    oSL.Add(oStd);
                                }
                            }
                        }
                    }

                    try
                    {
                        //now try the windowsetstandard2 table
                        strSQL =
                            "select standardid, width, height, name, hashcode, numberwide " +
                            "from windowsetstandards2  with (NOLOCK)  where wsid = @WindowSetID";

                        // The exclusion list is written into the SQL as quoted Guid strings. For
                        // example, two IDs A and B give " and GroupID not in('A','B')". An empty
                        // list adds no clause, so no rows are excluded.
                        if (GroupIDs.Count > 0)
                        {
                            strSQL += " and GroupID not in(";

                            for (int ii = 0; ii < GroupIDs.Count; ii++)
                            {
                                Guid oID = (Guid) GroupIDs[ii];

                                // The last ID is written without a trailing comma, which keeps the
                                // list valid inside the parentheses.
                                if (ii == GroupIDs.Count - 1)
                                {
                                    strSQL += "'" + oID.ToString() + "'";
                                }
                                else
                                {
                                    strSQL += "'" + oID.ToString() + "',";
                                }
                            }

                            strSQL += ")";
                        }

                        strSQL += " order by name";

                        using (var cmd = new SqlCommand(strSQL, pplusConn))
                        {
                            SqlParameter spWSID = new SqlParameter("@WindowSetID", SqlDbType.Int);
                            spWSID.Value = WSID;
                            cmd.Parameters.Add(spWSID);

                            cmd.CommandType = CommandType.Text;

                            using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                            {
                                DataSet ds = new DataSet();
                                da.Fill(ds, "windowsetstandards");

                                if (ds.Tables[0].Rows.Count > 0)
                                {
                                    foreach (DataRow dr in ds.Tables[0].Rows)
                                    {
                                        oStd = new Standard();
                                        dbVar = (Double) dr["height"];
                                        oStd.Height = (float) dbVar;
                                        dbVar = (Double) dr["Width"];
                                        oStd.Width = (float) dbVar;
                                        oStd.ID = (Guid) dr["StandardID"];
                                        oStd.Name = (string) dr["Name"];
                                        oStd.standardType = StandardTypes.Standards2;

                                        //this field does not exist in Standard2 tables. default it to true.
                                        oStd.Visible = true;

                                        // A NumberWide that fails to unbox is ignored, leaving the
                                        // Standard's default.
                                        try
                                        {
                                            oStd.NumberWide = (int) dr["NumberWide"];
                                        }
                                        catch
                                        {
                                        }

                                        // This table names the hash column hashcode, where the
                                        // first table uses hashvalue.
                                        oStd.HashCode = Convert.ToInt32(dr["HashCode"]);

                                        oSL.Add(oStd);
                                    }
                                }
                            }
                        }
                    }
                    catch
                    {
                        //don't throw an error
                    }

                    // Each table's rows are sorted by name, but the Standards1 rows all come
                    // before the Standards2 rows. The combined list is not sorted as a whole.
                    return oSL;
                }
                catch
                {
                    // The fallback rereads only windowsetstandards without VisibleInConfigurator
                    // or NumberWide. Windowsetstandards2 is not read at all, and no group
                    // exclusions are applied.
                    return GetAllWindowSetStandardsOld(WSID);
                }
            }
        }

        /// <summary>
        /// Turns excluded group names into the GroupIDs defined for this window set. One name can
        /// yield several IDs, and IDs found under different names are all kept. A null GroupNames
        /// returns an empty list without opening a connection. Each element is cast to string by
        /// the foreach, so a non-string element throws.
        /// </summary>
        private ZALDETIAArrayList GetGroupIDs(ZALDETIAArrayList GroupNames, int WSID)
        {
            ZALDETIAArrayList alRets = new ZALDETIAArrayList();

            if (GroupNames != null)
            {
                using (SqlConnection pplusConn = GetSQLConnection())
                {
                    SqlCommand cmd;
                    SqlDataReader dr;
                    SqlParameter spSqlParam, spSqlParam1;

                    foreach (string sTargetGroupName in GroupNames)
                    {
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
                        {
                            cmd = new SqlCommand("GetGroupIDs", pplusConn);
                            cmd.CommandType = CommandType.StoredProcedure;
                            // The stored-procedure parameter is sized at 50 characters, while the
                            // inline query's parameter takes its size from the value.
                            spSqlParam = new SqlParameter("@GroupName", SqlDbType.VarChar, 50);
                            spSqlParam.Value = sTargetGroupName;
                            spSqlParam1 = new SqlParameter("@WSID", SqlDbType.Int);
                            spSqlParam1.Value = WSID;
                            cmd.Parameters.Add(spSqlParam);
                            cmd.Parameters.Add(spSqlParam1);
                        }
                        else
                        {
                            cmd =
                                new SqlCommand(
                                    "select groupid from WindowSetStandardGroup with (NOLOCK)  where GroupName = @GroupName and WindowSetID = @WSID", pplusConn);
                            cmd.CommandType = CommandType.Text;
                            spSqlParam = new SqlParameter("@GroupName", SqlDbType.VarChar);
                            spSqlParam.Value = (object)sTargetGroupName ?? DBNull.Value;
                            spSqlParam1 = new SqlParameter("@WSID", SqlDbType.Int);
                            spSqlParam1.Value = WSID;
                            cmd.Parameters.Add(spSqlParam);
                            cmd.Parameters.Add(spSqlParam1);
                        }

                        using (dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // Only the first column is read, and it is unboxed as a Guid.
                                alRets.Add((Guid) dr[0]);
                            }
                        }
                    }
                }
            }

            return alRets;
        }

        /// <summary>
        /// This function returns a list of standards based on the passed in Window Set ID
        /// </summary>
        /// <param name="WSID">Window Set ID used to look up standards</param>
        /// <returns>A Standard List Of Standards</returns>
        public ZALDETIAArrayList3 GetAllWindowSetStandardsOld(int WSID)
        {
            // Reads only windowsetstandards, with inline SQL and without m_sLocker, whatever the
            // schema version. Every standard is marked visible, and NumberWide is never set. No
            // matching rows produce an empty StandardList.
            DataSet ds;

            StandardList oSL = new StandardList();
            Standard oStd;

            Double dbVar;

            SqlConnection pplusConn = GetSQLConnection();

            try
            {

                //add standards from windowsetstandards
                string strSQL = "select standardid, width, height, name, hashvalue from windowsetstandards with (NOLOCK)  where wsid = " +
                                WSID.ToString() + " order by name";

                SqlDataAdapter da =
                    new SqlDataAdapter(new SqlCommand(strSQL, pplusConn){CommandType = CommandType.Text});
                ds = new DataSet();
                da.Fill(ds, "windowsetstandards");

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow dr in ds.Tables[0].Rows)
                    {
                        oStd = new Standard();
                        dbVar = (Double) dr["height"];
                        oStd.Height = (float) dbVar;

                        dbVar = (Double) dr["Width"];
                        oStd.Width = (float) dbVar;

                        oStd.ID = (Guid) dr["StandardID"];
                        oStd.Name = (string) dr["Name"];

                        oStd.standardType = StandardTypes.Standards1;
                        oStd.Visible = true;

                        oStd.HashCode = Convert.ToInt32(dr["HashValue"]);

                        oSL.Add(oStd);
                    }
                }
            }
            finally
            {
                if (pplusConn != null)
                {
                    pplusConn.Dispose();
                }
            }

            return oSL;
        }

        /// <summary>
        /// Opens a connection for the private overload and disposes it after that overload returns.
        /// </summary>
        public ZALDETIAArrayList3 GetAllWindowStandards(int WID)
        {
            using (var pplusConn = GetSQLConnection())
            {
                return GetAllWindowStandards(WID, pplusConn);
            }
        }

        private ZALDETIAArrayList3 GetAllWindowStandards(int WID, SqlConnection pplusConn)
        {
            string strSQL;
            
            List<SqlParameter> lsSqlParams = new List<SqlParameter>();
            var prmWindowId = new SqlParameter("@WindowID", SqlDbType.Int);
            prmWindowId.Value = WID;
            lsSqlParams.Add(prmWindowId);

            CommandType oCommandType;

            if (m_eCurrentSchemaVersion >= DBSchemaVersions.v35_InitialCommit)
            {
                strSQL = "GetAllWindowStandardsWID";
                oCommandType = CommandType.StoredProcedure;
            }
            else
            {
                // SELECT * returns every column of WindowStandards, so the overload receiving the
                // rows must handle whatever columns the table has at that schema.
                strSQL =
                    "SELECT * FROM WindowStandards WITH (NOLOCK) WHERE WindowStandards.WID = @WindowID ORDER BY WindowStandards.Name";
                oCommandType = CommandType.Text;                
            }

            return GetAllWindowStandards(strSQL, lsSqlParams, oCommandType, pplusConn);
        }

        /// <summary>
        /// Opens a connection and passes all six IDs to the overload that also takes the
        /// connection. The connection is disposed when that call returns.
        /// </summary>
        public ZALDETIAArrayList3 GetAllWindowStandards(int WID, int SeriesID, int ProductTypeID,
            int ShapeID, int BaseProductTypeID,
            int ProductConfigID)
        {
            using (var pplusConn = GetSQLConnection())
            {
                return GetAllWindowStandards(WID, SeriesID, ProductTypeID, ShapeID, BaseProductTypeID, ProductConfigID,
                    pplusConn);
            }
        }
    }
}
