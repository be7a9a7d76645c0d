/*
 * Reads and writes entry door slab/glass offset groups, entry door group definitions, and brand
 * and configurator settings in a SQL Server database through ADO.NET. The private helpers take a
 * connection from their caller and open it only if it is closed, so several of them can share one
 * connection. They build offset rows, glass cases (a slab definition paired with a glass answer)
 * and daylight opening offsets. The public group save runs in one TransactionScope: it writes the
 * group row first so Group.ID is known, then deletes and reinserts each child set. The settings
 * methods each open their own connection and work on the BrandSettings and ConfiguratorSettings
 * tables, several creating the row with an insert when an update touches none.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Text;

using ZALDETIA.BusinessLogic;
using TormeVex;
using System.Security.Cryptography;
using System.Security;
using System.ComponentModel;

using ZALDETIA.PkTools;

using ZALDETIA.Services.Data;
using System.Data.SqlTypes;
namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Entry Door Methods



        #region Slab/Glass Offset Group



        /// <summary>
        /// Glass cases for Slab/Glass offsets
        /// </summary>
        /// <param name="oConn">Open connection to database</param>
        /// <param name="GroupID">Slab/Glass offset record ID</param>
        /// <returns>List of offsets for a Slab/Glass offset record</returns>
        private EntryDoorSlabGlassOffsetList GetEntryDoorSlabGlassOffsetList(SqlConnection oConn, Int32 GroupID)
        {
            EntryDoorSlabGlassOffsetList Ret_list = new EntryDoorSlabGlassOffsetList();
            EntryDoorSlabGlassOffset K;
            SqlDataReader Rdr = null;
            StringBuilder sSQL = new StringBuilder();
            try
            {
                // Reopening only when closed lets callers pass either a fresh connection or one
                // already opened by a previous helper in the same unit of work.
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorSlabGlassOffsets");
                // GroupID is an Int32, so the text added to the query is always a plain integer.
                sSQL.AppendLine("WHERE GroupID = " + GroupID.ToString());
                // Sorting by [Order] in SQL makes the list order match the stored sequence, so
                // callers can rely on list position.
                sSQL.Append("ORDER BY [Order]");
                SqlCommand myCommand = new SqlCommand(sSQL.ToString(), oConn);
                Rdr = myCommand.ExecuteReader();
                while (Rdr.Read())
                {
                    K = new EntryDoorSlabGlassOffset();
                    // GroupID is taken from the argument, not the row, since every row returned
                    // already matches it.
                    K.GroupID = GroupID;
                    // Order must be present and numeric; a NULL here turns into an empty string
                    // and Int32.Parse throws, which leaves the loop and disposes the reader in
                    // finally.
                    K.Order = Int32.Parse(Rdr["Order"].ToString());
                    // A NULL CenterOffsetX defaults to false. Otherwise the bit value's text
                    // ("True" or "False") is parsed back into a Boolean.
                    K.CenterX = (Rdr["CenterOffsetX"] != DBNull.Value) ? Boolean.Parse(Rdr["CenterOffsetX"].ToString()) : false;
                    // A NULL OffsetX defaults to 0. Unlike X, Y below has no NULL fallback, so
                    // OffsetY must always hold a value.
                    K.X = Rdr["OffsetX"] != DBNull.Value ? Single.Parse(Rdr["OffsetX"].ToString()) : 0;
                    K.Y = Single.Parse(Rdr["OffsetY"].ToString());
                    Ret_list.Add(K);
                }
            }
            finally
            {
                // The finally block releases the reader even when a parse throws partway through
                // the rows.
                DisposeReader(Rdr);
            }

            return Ret_list;
        }

        /// <summary>
        /// Glass cases for Slab/Glass offsets
        /// </summary>
        /// <param name="oConn">Open connection to database</param>
        /// <param name="GroupID">Slab/Glass offset record ID</param>
        /// <returns>List of glass cases for a Slab/Glass offset record</returns>
        private EntryDoorSlabGlassOffsetCaseList GetEntryDoorSlabGlassOffsetCaseList(SqlConnection oConn, Int32 GroupID)
        {
            EntryDoorSlabGlassOffsetCaseList Ret_list = new EntryDoorSlabGlassOffsetCaseList();
            EntryDoorSlabGlassOffsetCase K;
            SqlDataReader Rdr = null;
            StringBuilder sSQL = new StringBuilder();
            // Maps each slab definition ID to the glass answer IDs stored with it, so each
            // distinct slab is loaded once however many glass answers share it.
            Dictionary<Int32, List<Guid>> SlabGlassList = new Dictionary<int, List<Guid>>();
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorSlabGlassOffsetCases WITH (NOLOCK)");
                // Unlike the offset query, this one has no ORDER BY, so rows arrive in whatever
                // order the server returns them.
                sSQL.Append("WHERE GroupID = " + GroupID.ToString());
                SqlCommand myCommand = new SqlCommand(sSQL.ToString(), oConn);
                Rdr = myCommand.ExecuteReader();
                while (Rdr.Read())
                {
                    Int32 iSlabId = Int32.Parse(Rdr["SlabDefinitionID"].ToString());
                    Guid gGlassAnswerId = new Guid(Rdr["GlassAnswerID"].ToString());
                    // The first row for a slab ID creates its list and later rows append to it.
                    // For example, rows (5, A), (5, B), (-1, C) give two keys: 5 holding A and B,
                    // and -1 holding C.
                    if (!SlabGlassList.ContainsKey(iSlabId))
                    {
                        SlabGlassList.Add(iSlabId, new List<Guid>());
                    }
                    SlabGlassList[iSlabId].Add(gGlassAnswerId);
                }
                // The reader is closed before the nested lookups because, unless multiple active
                // result sets are enabled, a connection allows only one open reader, and the
                // following calls run their own queries on oConn.
                DisposeReader(Rdr);
                // Results follow the dictionary's enumeration order, grouped by slab, not the row
                // order from the query.
                foreach (KeyValuePair<Int32, List<Guid>> Kvp in SlabGlassList)
                {
                    EntryDoorSlabDefinitionData oSlab;
                    // The slab ID -1 marks the default slab. It has no definition row, so an
                    // in-memory definition is built with the default slab name instead of a
                    // database lookup.
                    if (Kvp.Key != -1)
                    {
                        oSlab = GetEntryDoorSlabDefinition(oConn, Kvp.Key);
                    }
                    else
                    {
                        oSlab = new EntryDoorSlabDefinitionData();
                        oSlab.ID = -1;
                        oSlab.Name = Strings.EntryDoorDefaultSlabName;
                    }
                    // Each glass answer costs one more query. In the example above, slab 5 is
                    // looked up once, slab -1 not at all, and three answer queries produce three
                    // cases.
                    foreach (Guid gGlassAnswerId in Kvp.Value)
                    {
                        K = new EntryDoorSlabGlassOffsetCase();
                        K.GlassAnswer = GetWindowQuestionAnswer(oConn, gGlassAnswerId);
                        // Each case gets the result of Clone() rather than the shared oSlab, so
                        // one slab instance is not placed on several cases.
                        K.SlabDefinition = oSlab.Clone();
                        Ret_list.Add(K);
                    }
                }
            }
            finally
            {
                DisposeReader(Rdr);
            }

            return Ret_list;
        }


        /// <summary>
        /// Glass case name for Slab/Glass offsets
        /// </summary>
        /// <param name="oConn">Open connection to database</param>
        /// <param name="ID">Slab/Glass case record id</param>
        /// <returns>Record containing the id and the display name for the window question answer</returns>
        private RecordIdAndName GetWindowQuestionAnswer(SqlConnection oConn, Guid ID)
        {
            // Stays null when no Answers row matches, so callers receive null for an unknown
            // answer ID.
            RecordIdAndName Retvalue = null;
            SqlDataReader Rdr = null;
            StringBuilder sb = new StringBuilder();
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                sb.AppendLine("SELECT *");
                sb.AppendLine("FROM Answers WITH (NOLOCK)");
                // The Guid is written with its standard ToString format and wrapped in quotes as a
                // string literal for the comparison.
                sb.Append("WHERE AnswerID = '" + ID.ToString() + "'");
                SqlCommand myCommand = new SqlCommand(sb.ToString(), oConn);
                Rdr = myCommand.ExecuteReader();
                // If more than one row matched, each pass replaces Retvalue, so the last row read
                // wins.
                while (Rdr.Read())
                {
                    Retvalue = new RecordIdAndName();
                    Retvalue.ID = ID;
                    Retvalue.DisplayName = Rdr["DisplayName"].ToString();
                    // A NULL BackendName becomes an empty string. DisplayName has no such check,
                    // and a NULL there would come through as the empty string that DBNull.ToString
                    // gives.
                    Retvalue.BackendName = Rdr["BackendName"] != DBNull.Value ? Rdr["BackendName"].ToString() : string.Empty;
                }
            }
            finally
            {
                DisposeReader(Rdr);
            }

            return Retvalue;
        }

        /// <summary>
        /// Persists a whole offset group: the group row and its glass cases, offsets and daylight
        /// opening offsets. Each child set is replaced by deleting the stored rows and inserting
        /// the in-memory ones.
        /// </summary>
        public void SaveEntryDoorSlabGlassOffsetGroup(EntryDoorSlabGlassOffsetGroupData Group)
        {
            // Returns without saving anything when ValidPPConnectionString reports false, so a
            // caller sees no error in that case.
            if (!ValidPPConnectionString()) { return; }
            // Because the connection opens inside the scope, it enlists in the ambient
            // transaction. If any step throws, Complete is never reached and every change made
            // here is rolled back together.
            using (System.Transactions.TransactionScope oScope = new System.Transactions.TransactionScope())
            {
                using (SqlConnection sqlConnection = new SqlConnection(m_sPPlusConnectionString))
                {
                    sqlConnection.Open();

                    // The group must be saved first: the stored procedure writes the group's ID
                    // back into Group.ID, and every later delete and insert keys off that value.
                    SaveEntryDoorSlabGlassOffsetGroup(sqlConnection, Group);
                    // Cases are cleared before reinsertion, so a case removed in the editor
                    // disappears from the table and re-saving an unchanged case adds no duplicate
                    // row.
                    DeleteEntryDoorSlabGlassOffsetGroupCases(sqlConnection, Group);
                    foreach (EntryDoorSlabGlassOffsetCase oCase in Group.Cases)
                    {
                        SaveEntryDoorSlabGlassOffsetGroupCase(sqlConnection, Group.ID, oCase);
                    }

                    DeleteEntryDoorSlabGlassOffsets(sqlConnection, Group);
                    foreach (EntryDoorSlabGlassOffset oOffset in Group.Offsets)
                    {
                        // Overload resolution picks the EntryDoorSlabGlassOffset version of
                        // SaveEntryDoorSlabGlassOffsetGroupCase, which calls the offset procedure,
                        // not the case procedure.
                        SaveEntryDoorSlabGlassOffsetGroupCase(sqlConnection, Group.ID, oOffset);
                    }

                    DeleteEntryDoorDaylightOpeningOffsets(sqlConnection, Group.ID);
                    foreach (EntryDoorDaylightOpeningOffset daylightOpeningOffset in Group.DaylightOpeningOffsets)
                    {
                        // Entries whose OffsetValue is 0 or which are null are skipped by the
                        // callee, so after this loop only non-zero daylight offsets remain stored.
                        SaveEntryDoorDaylightOpeningOffset(sqlConnection, Group.ID, daylightOpeningOffset);
                    }
                }
                // Complete is called after the connection's using block has disposed it, so the
                // commit happens when the scope itself is disposed.
                oScope.Complete();
            }
        }

        /// <summary>
        /// The method for persisting entry door glass/slab offset lists given an
        /// open database connection.
        /// </summary>
        /// <param name="oConn">The active database connection.</param>
        /// <param name="Group">The offset list to save.</param>
        private void SaveEntryDoorSlabGlassOffsetGroup(SqlConnection oConn, EntryDoorSlabGlassOffsetGroupData Group)
        {
            SqlCommand oCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                oCmd = new SqlCommand("AddEditEntryDoorSlabGlassOffsetGroup", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@ID", Group.ID);
                oCmd.Parameters.AddWithValue("@Name", Group.Name);
                oCmd.Parameters.AddWithValue("@EntryDoorGroupID", Group.EntryDoorGroupID);
                // @ID is made InputOutput so the procedure can hand back the ID it used, which
                // matters when the group is new and its ID is assigned by the database.
                oCmd.Parameters["@ID"].Direction = ParameterDirection.InputOutput;
                oCmd.ExecuteNonQuery();
                // The returned value goes through ToString and int.Parse. A NULL output would give
                // an empty string and throw, which under the public save rolls the transaction
                // back.
                Group.ID = int.Parse(oCmd.Parameters["@ID"].Value.ToString());
            }
            finally
            {
                DisposeCommand(oCmd);
            }
        }

        /// <summary>
        /// Removes only the group through a single stored procedure. What happens to its child rows
        /// depends on that procedure, since nothing here deletes them.
        /// </summary>
        private void DeleteEntryDoorSlabGlassOffsetGroup(SqlConnection oConn, EntryDoorSlabGlassOffsetGroupData Group)
        {
            SqlCommand oCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                oCmd = new SqlCommand("DeleteEntryDoorSlabGlassOffsetGroup", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@ID", Group.ID);
                oCmd.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCmd);
            }
        }


        /// <summary>
        /// Runs the delete on its own connection with no transaction scope, and does nothing when
        /// ValidPPConnectionString is false.
        /// </summary>
        public void DeleteEntryDoorSlabGlassOffsetGroup(EntryDoorSlabGlassOffsetGroupData Group)
        {
            if (!ValidPPConnectionString()) { return; }
            SqlConnection oConn = null;
            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();
                DeleteEntryDoorSlabGlassOffsetGroup(oConn, Group);
            }
            finally
            {
                // The finally block releases the connection whether or not the delete throws.
                DisposeConnection(oConn);
            }
        }

        private void DeleteEntryDoorSlabGlassOffsetGroupCases(SqlConnection oConn, EntryDoorSlabGlassOffsetGroupData Group)
        {
            SqlCommand oCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                // Despite the singular procedure name, it is passed only @GroupID, so it works per
                // group and the public save relies on it to clear all of a group's cases.
                oCmd = new SqlCommand("DeleteEntryDoorSlabGlassOffsetCase", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@GroupID", Group.ID);
                oCmd.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCmd);
            }
        }

        private void SaveEntryDoorSlabGlassOffsetGroupCase(SqlConnection oConn, Int32 GroupID, EntryDoorSlabGlassOffsetCase Case)
        {
            SqlCommand oCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                oCmd = new SqlCommand("AddEntryDoorSlabGlassOffsetCase", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@GroupID", GroupID);
                // SlabDefinition and GlassAnswer must both be set. The default slab is stored with
                // ID -1, which GetEntryDoorSlabGlassOffsetCaseList turns back into the default
                // slab on reload.
                oCmd.Parameters.AddWithValue("@SlabDefinitionID", Case.SlabDefinition.ID);
                oCmd.Parameters.AddWithValue("@GlassAnswerID", Case.GlassAnswer.ID);
                oCmd.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCmd);
            }
        }

        /// <summary>
        /// Saves one offset row. Order carries the position that GetEntryDoorSlabGlassOffsetList
        /// later sorts by, so callers must assign distinct, sequential Order values to keep the
        /// sequence.
        /// </summary>
        private void SaveEntryDoorSlabGlassOffsetGroupCase(SqlConnection oConn, Int32 GroupID, EntryDoorSlabGlassOffset Offset)
        {
            SqlCommand oCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                oCmd = new SqlCommand("AddEditEntryDoorSlabGlassOffset", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@GroupID", GroupID);
                oCmd.Parameters.AddWithValue("@Order", Offset.Order);
                // CenterX, X and Y are written as they are. On reload, NULLs in CenterOffsetX and
                // OffsetX become false and 0, so stored rows round-trip to the same values.
                oCmd.Parameters.AddWithValue("@CenterOffsetX", Offset.CenterX);
                oCmd.Parameters.AddWithValue("@OffsetX", Offset.X);
                oCmd.Parameters.AddWithValue("@OffsetY", Offset.Y);
                oCmd.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCmd);
            }
        }

        private void DeleteEntryDoorSlabGlassOffsets(SqlConnection oConn, EntryDoorSlabGlassOffsetGroupData Group)
        {
            SqlCommand oCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed) { oConn.Open(); }
                oCmd = new SqlCommand("DeleteEntryDoorSlabGlassOffsets", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@GroupID", Group.ID);
                oCmd.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCmd);
            }
        }

        /// <summary>
        /// Clears every daylight opening offset for the group so the save loop can reinsert the
        /// current set.
        /// </summary>
        private void DeleteEntryDoorDaylightOpeningOffsets(SqlConnection sqlConnection, int groupID)
        {
            if (sqlConnection.State == ConnectionState.Closed) { sqlConnection.Open(); }
            using (SqlCommand sqlCommand = new SqlCommand("DeleteEntryDoorDaylightOpeningOffsets", sqlConnection))
            {
                sqlCommand.CommandType = CommandType.StoredProcedure;
                sqlCommand.Parameters.AddWithValue("@GroupID", groupID);
                sqlCommand.ExecuteNonQuery();
            }
        }

        private void SaveEntryDoorDaylightOpeningOffset(SqlConnection sqlConnection, int groupID, EntryDoorDaylightOpeningOffset daylightOpeningOffset)
        {
            // A zero offset is treated as "no offset" and not stored. On reload, a type with no
            // row is filled in by GetEntryDoorDaylightOpeningOffsetList.
            if (daylightOpeningOffset != null && daylightOpeningOffset.OffsetValue != 0.0f)
            {
                if (sqlConnection.State == ConnectionState.Closed) { sqlConnection.Open(); }
                using (SqlCommand sqlCommand = new SqlCommand("AddEntryDoorDaylightOpeningOffset", sqlConnection))
                {
                    sqlCommand.CommandType = CommandType.StoredProcedure;
                    sqlCommand.Parameters.AddWithValue("@GroupID", groupID);
                    sqlCommand.Parameters.AddWithValue("@OffsetType", daylightOpeningOffset.OffsetType);
                    sqlCommand.Parameters.AddWithValue("@OffsetValue", daylightOpeningOffset.OffsetValue);
                    sqlCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns the stored daylight opening offsets for a group, plus one entry for every enum
        /// value that has no stored row, so the editor always sees each offset type.
        /// </summary>
        private EntryDoorDaylightOpeningOffsetList GetEntryDoorDaylightOpeningOffsetList(SqlConnection sqlConnection, Int32 groupID)
        {
            EntryDoorDaylightOpeningOffsetList daylightOpeningOffsetList = new EntryDoorDaylightOpeningOffsetList();
            StringBuilder sb = new StringBuilder();
            // Records which offset types came back from the table, so the gap-filling loop below
            // can tell which enum values are missing.
            List<DaylightOpeningOffsetType> retrieved = new List<DaylightOpeningOffsetType>();

            if (sqlConnection.State == ConnectionState.Closed) { sqlConnection.Open(); }

            sb.AppendLine("SELECT ID, GroupID, OffsetType, OffsetValue");
            sb.AppendLine(" FROM EntryDoorDaylightOpeningOffsets WITH (NOLOCK)");
            sb.Append(" WHERE GroupID = " + groupID.ToString());
            using (SqlCommand sqlCommand = new SqlCommand(sb.ToString(), sqlConnection))
            {
                using (SqlDataReader sqlReader = sqlCommand.ExecuteReader())
                {
                    while (sqlReader.Read())
                    {
                        EntryDoorDaylightOpeningOffset daylightOpeningOffset = new EntryDoorDaylightOpeningOffset();
                        daylightOpeningOffset.ID = Convert.ToInt32(sqlReader["ID"]);
                        daylightOpeningOffset.GroupID = Convert.ToInt32(sqlReader["GroupID"]);
                        // The stored integer is cast straight to the enum. A number with no
                        // matching member still becomes an entry and does not count as any defined
                        // type.
                        daylightOpeningOffset.OffsetType = (DaylightOpeningOffsetType)Convert.ToInt32(sqlReader["OffsetType"]);
                        daylightOpeningOffset.OffsetValue = Convert.ToSingle(sqlReader["OffsetValue"]);
                        daylightOpeningOffsetList.Add(daylightOpeningOffset);
                        retrieved.Add(daylightOpeningOffset.OffsetType);
                    }
                }
            }

            // For example, if the enum has three values and the table holds a row only for the
            // second, the result has three entries: the stored one first, then placeholders for
            // the first and third.
            foreach (DaylightOpeningOffsetType offsetType in Enum.GetValues(typeof(DaylightOpeningOffsetType)))
            {
                if (!retrieved.Contains(offsetType)) {
                    // Placeholders set only OffsetType. Their ID, GroupID and OffsetValue keep
                    // whatever EntryDoorDaylightOpeningOffset's constructor gives them.
                    EntryDoorDaylightOpeningOffset daylightOpeningOffset = new EntryDoorDaylightOpeningOffset();
                    daylightOpeningOffset.OffsetType = offsetType;
                    daylightOpeningOffsetList.Add(daylightOpeningOffset);
                }
            }

            return daylightOpeningOffsetList;
        }

        #endregion Slab/Glass Offset Group

        #region Entry Door Settings
        /// <summary>
        /// The method for persisting the option to use the EntryDoorGroups.
        /// </summary>
        /// <param name="UseGroups">bool container to update on the server.</param>
        public void UpdateUseEntryDoorGroups(Boolean UseGroups)
        {
            if (!ValidPPConnectionString()) { return; }
            // Does nothing when ValidPPConnectionString is false.
            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();
                using (SqlCommand myCommand = oConn.CreateCommand())
                {
                    // The UPDATE has no WHERE clause, so it sets the flag on every BrandSettings
                    // row. When the table is empty no row changes and nothing is inserted.
                    myCommand.CommandText = "UPDATE BrandSettings SET UseEntryDoorGroups = @UseGroups";
                    myCommand.Parameters.AddWithValue("@UseGroups", UseGroups.ToBit());
                    myCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// The method for checking if entry door groups are in use
        /// </summary>
        /// <returns>true if entry door groups are in use.</returns>
        public Boolean UseEntryDoorGroups()
        {
            Boolean retVal = false;
            if (!ValidPPConnectionString()) { return retVal; }
            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();
                using (SqlCommand myCommand = oConn.CreateCommand())
                {
                    // ExecuteScalar returns the first column of the first row, so with several
                    // BrandSettings rows only the first one returned decides the result.
                    myCommand.CommandText = "SELECT UseEntryDoorGroups FROM BrandSettings";
                    Object oTemp = myCommand.ExecuteScalar();
                    // No row (null) or a NULL value leaves the result false.
                    if (oTemp != null && oTemp != DBNull.Value)
                    {
                        // The direct cast requires the column to come back as a bit, which ADO.NET
                        // surfaces as a Boolean.
                        retVal = (Boolean)oTemp;
                    }
                }
            }
            return retVal;
        }
        #endregion Entry Door Settings

        #region Entry Door Groups

        /// <summary>
        /// Gets the list of entry door groups from the server.
        /// </summary>
        /// <returns>list of entry door groups or empty list if none were found.</returns>
        public EntryDoorGroupList GetEntryDoorGroups()
        {
            EntryDoorGroupList retVal = new EntryDoorGroupList();

            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();

                using (SqlCommand sqlCmd = new SqlCommand("SELECT ID, Name, SizeType FROM EntryDoorGroupDefinitions", connection))
                {
                    using (SqlDataReader sqlReader = sqlCmd.ExecuteReader())
                    {
                        while (sqlReader.Read())
                        {
                            // The ordinal is looked up by name so that IsDBNull and GetByte can
                            // address the SizeType column by position.
                            int ordinal = sqlReader.GetOrdinal("SizeType");
                            EntryDoorGroupSizeType sizeType = EntryDoorGroupSizeType.CallSize; // support a default for safety

                            if (!sqlReader.IsDBNull(ordinal)) {

                                // SizeType is read as a byte. When TryGetFromId finds no size type
                                // with that ID it returns null, and the ?? keeps the CallSize
                                // default, so a NULL or an unrecognized ID both give CallSize.
                                sizeType = AEnumeration.TryGetFromId<EntryDoorGroupSizeType>(Convert.ToInt32(sqlReader.GetByte(ordinal))) ?? sizeType;
                            }

                            // ID and Name are cast directly, so both columns must be non-null,
                            // with ID an int and Name a string.
                            EntryDoorGroup entryDoorGroup = new EntryDoorGroup((int)sqlReader["ID"], (string)sqlReader["Name"], sizeType);

                            retVal.Add(entryDoorGroup);
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Adds or edits an entry door group using a controlled stored proc.
        /// </summary>
        /// <param name="id">the entryDoorGroup identifier</param>
        /// <param name="name">the display name</param>
        /// <param name="sizeType">size type</param>
        /// <returns>result of the add/edit</returns>
        public int AddEditEntryDoorGroup(int id, string name, byte sizeType)
        {
            // Checks the connection string through VerifyValidConnectionString, unlike the methods
            // that return silently when ValidPPConnectionString is false.
            VerifyValidConnectionString();

            using (SqlConnection sqlConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlConnection.Open();

                // The connection is opened here and disposed by the using block after the
                // PKToolsDataAccess call returns, and that call's result is passed back unchanged.
                return PKToolsDataAccess.PKToolsDataAccess.AddEditEntryDoorGroup(sqlConnection, id, name, sizeType);
            }
        }

        /// <summary>
        /// Copies an entry door group using a controlled stored proc.
        /// </summary>
        /// <param name="name">entry door group name</param>
        /// <param name="sourceEdsGroupID">source entry door group id</param>
        /// <returns>new entry door group id</returns>
        public int CopyEntryDoorGroup(string name, int sourceEdsGroupID)
        {
            using (SqlConnection myConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand mySqlCommand = new SqlCommand("CopyEntryDoorGroup", myConnection))
                {
                    // The timeout is in seconds, so 900 allows the copy procedure up to fifteen
                    // minutes before the command fails.
                    mySqlCommand.CommandTimeout = 900; // to accomodate really really really big entry door groups copies.  can timeout on the sql query
                    mySqlCommand.CommandType = CommandType.StoredProcedure;

                    // The name parameter is declared as NVarChar(50), which sets the length sent
                    // to the procedure.
                    var nameParam = new SqlParameter("@Name", SqlDbType.NVarChar, 50) { Value = name };
                    mySqlCommand.Parameters.Add(nameParam);

                    var sourceEdsGroupIDParam = new SqlParameter("@OldGroupID", SqlDbType.Int) { Value = sourceEdsGroupID };
                    mySqlCommand.Parameters.Add(sourceEdsGroupIDParam);

                    // The procedure reports the new group's ID through this output parameter,
                    // which is read after ExecuteNonQuery.
                    var newGroupIDParam = new SqlParameter("@NewGroupID", SqlDbType.Int) { Direction = ParameterDirection.Output };
                    mySqlCommand.Parameters.Add(newGroupIDParam);

                    myConnection.Open();

                    mySqlCommand.ExecuteNonQuery();

                    // A missing or NULL output ID is reported as -1, so callers can test for -1
                    // rather than catching an error.
                    return ((newGroupIDParam.Value == null) || (newGroupIDParam.Value == DBNull.Value)) ? -1 : Convert.ToInt32(newGroupIDParam.Value);
                }
            }
        }

        /// <summary>
        /// Deletes an entryDoorGroup using a controlled stored proc.
        /// </summary>
        /// <param name="id">entryDoorGroup identifier</param>
        /// <returns>true if succeeded, false otherwise</returns>
        public bool DeleteEntryDoorGroup(int id)
        {
            // Returns false, not an error, when ValidPPConnectionString is false. Otherwise the
            // result comes from PKToolsDataAccess.
            if (!ValidPPConnectionString()) { return false; }

            using (SqlConnection sqlConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlConnection.Open();

                return PKToolsDataAccess.PKToolsDataAccess.DeleteEntryDoorGroup(sqlConnection, id);
            }
        }
        #endregion Entry Door Groups

        #endregion Entry Door Methods

        #region Measurement Type Methods

        /// <summary>
        /// Used to get the Measurement Type preference
        /// </summary>
        /// <param name="ReturnMeasurementType">the Measurement to Return</param>
        /// <returns>True on Success, False otherwise</returns>
        public Boolean GetMeasurementType(out ManufacturerMeasurementTypes ReturnMeasurementType)
        {
            // InchModeStandard is preset so the out parameter holds a defined value even when
            // LoadMeasurementType finds no row and leaves it untouched.
            ReturnMeasurementType = ManufacturerMeasurementTypes.InchModeStandard;
            return LoadMeasurementType(ref ReturnMeasurementType);
        }

        /// <summary>
        /// Load Measurement format from [ConfiguratorSettings] table
        /// </summary>
        /// <param name="TargetMeasurementType">the ManufacturerMeasurementTypes to load</param>
        /// <returns>True on success, false otherwise</returns>
        public Boolean LoadMeasurementType(ref ManufacturerMeasurementTypes TargetMeasurementType)
        {
            Boolean bSuccess = false;

            using (SqlConnection myConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                myConnection.Open();

                // The state check runs after Open, which throws on failure, so the block runs
                // whenever Open returned.
                if (myConnection.State == ConnectionState.Open)
                {
                    SqlCommand mySqlCommand = myConnection.CreateCommand();
                    mySqlCommand.CommandText = "SELECT Name, Value FROM ConfiguratorSettings WHERE Name = N'MeasurementType'";
                    // SingleRow limits the read to the first matching row, so at most one value is
                    // applied.
                    using (SqlDataReader myReader = mySqlCommand.ExecuteReader(CommandBehavior.SingleRow))
                    {
                        while (myReader.Read())
                        {
                           int iIndex = myReader.GetOrdinal("Value");
                           if (iIndex > -1)
                           {
                              // The setting is stored as text and parsed as an int before the enum
                              // cast. Non-numeric text makes int.Parse throw, and nothing is
                              // returned in that case.
                              TargetMeasurementType = (ManufacturerMeasurementTypes)(int.Parse(myReader.GetString(iIndex)));
                              bSuccess = true;
                           }
                        }
                    }

                    myConnection.Close();
                }
            }

           return bSuccess;
        }

        /// <summary>
        /// Stores the measurement type as the enum's integer text, updating the existing
        /// MeasurementType row or inserting one when none exists. Returns true when either
        /// statement affects a row.
        /// </summary>
        public Boolean SaveMeasurementType(ManufacturerMeasurementTypes SourceMeasurementType)
        {
            Boolean bSuccess = false;
            using (SqlConnection myConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                myConnection.Open();

                if (myConnection.State == ConnectionState.Open)
                {
                    SqlCommand mySqlCommand = myConnection.CreateCommand();
                    // The value added to the SQL is the enum's integer, so the command text holds
                    // only digits and an optional minus sign.
                    mySqlCommand.CommandText = "UPDATE ConfiguratorSettings SET Value = '" + ((int)SourceMeasurementType).ToString() +
                       "' WHERE Name = 'MeasurementType'";

                    int updated = mySqlCommand.ExecuteNonQuery();
                    // An update count above zero means the row existed. Zero falls through to the
                    // insert, so the first save creates the setting.
                    if (updated > 0)
                    {
                        bSuccess = true;
                    }
                    else
                    {
                        // The same command object is reused with new text, which the second
                        // ExecuteNonQuery runs on the still-open connection.
                        mySqlCommand.CommandText = "INSERT INTO ConfiguratorSettings (Name, Value) VALUES (N'MeasurementType', N'" + ((int)SourceMeasurementType).ToString() + "')";
                        int inserted = mySqlCommand.ExecuteNonQuery();
                        if (inserted > 0)
                        {
                            bSuccess = true;
                        }

                    }
                    myConnection.Close();
                }
            }
            return bSuccess;
        }
        /// <summary>
        /// Used to remove the MeasurementType key
        /// </summary>
        /// <returns>True on Success, False otherwise</returns>
        public Boolean ClearMeasurementType()
        {
            Boolean bSuccess = false;
            using (SqlConnection myConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                myConnection.Open();

                if (myConnection.State == ConnectionState.Open)
                {
                    SqlCommand mySqlCommand = myConnection.CreateCommand();
                    mySqlCommand.CommandText = "DELETE FROM ConfiguratorSettings WHERE Name = N'MeasurementType'";

                    // Returns true only when a row was deleted, so clearing an absent setting
                    // reports false.
                    int updated = mySqlCommand.ExecuteNonQuery();
                    if (updated > 0)
                    {
                        bSuccess = true;
                    }
                    myConnection.Close();
                }
            }
            return bSuccess;
        }

        #endregion Measurement Type Methods

        /// <summary>
        /// clears ConfiguratorSettings table
        /// </summary>
        /// <param name="ConfigName">name of the Configurator item to clear</param>
        /// <returns>true on success, false otherwise</returns>
        public bool ClearConfiguratorSettingsTable(string ConfigName)
        {
            bool bSuccess = false;
            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();
                if (connection.State == ConnectionState.Open)
                {
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = "DELETE FROM ConfiguratorSettings WHERE Name = @Name";
                    // A null ConfigName is sent as DBNull. Under standard NULL comparison, Name =
                    // NULL matches no rows, so nothing is deleted and the method returns false.
                    command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = (object)ConfigName ?? DBNull.Value;

                    int updated = command.ExecuteNonQuery();
                    if (updated > 0)
                    {
                        bSuccess = true;
                    }
                }
            }
            return bSuccess;
        }




        /// <summary>
        /// Returns the stored text for the key, or null when no row exists or the stored value is
        /// NULL. Callers cannot tell these two cases apart.
        /// </summary>
        public string LoadConfiguratorSettingsValue(string Key)
        {
            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();

                string returnValue = null;
                SqlCommand command = connection.CreateCommand();
                command.CommandText = "SELECT Value FROM ConfiguratorSettings WHERE Name = @Name";
                command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = (object)Key ?? DBNull.Value;
                // ExecuteScalar gives null when no row matches and DBNull when the row's Value is
                // NULL. Both are checked below.
                object oValue = command.ExecuteScalar();
                if (oValue != DBNull.Value && oValue != null)
                {
                    returnValue = oValue.ToString();
                }
                return returnValue;
            }
        }

        /// <summary>
        /// Upserts a configurator setting: it tries an UPDATE, then INSERTs only when no row was
        /// updated, so an existing key is overwritten and a new key is created.
        /// </summary>
        public void SaveConfiguratorSettingsValue(string Key, string Value)
        {
            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();
                SqlParameter param = command.CreateParameter();
                param.SqlDbType = SqlDbType.NVarChar;
                // The Value parameter is declared as NVarChar with a size of 255, which limits how
                // much of the value is sent.
                param.Size = 255;
                param.Value = Value;
                param.ParameterName = "@Value";
                command.Parameters.Add(param);
                command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = (object)Key ?? DBNull.Value;
                command.CommandText = "UPDATE ConfiguratorSettings SET Value = @Value WHERE Name = @Name";
                // Both statements share the same @Name and @Value parameters, so the INSERT uses
                // exactly the values the failed UPDATE tried.
                if (command.ExecuteNonQuery() <= 0)
                {
                    command.CommandText = "INSERT INTO ConfiguratorSettings (Name, Value) VALUES (@Name, @Value)";
                    command.ExecuteNonQuery();
                }
            }
        }

        public Boolean HaveExistingLocalDBPassword()
        {
            Boolean w_HaveExisting = false;

            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = connection;

                    // True when any BrandSettings row has a non-null LocalDBPassword. Reading one
                    // row is enough, so the rest are not read.
                    command.CommandText = "select 1 from BrandSettings where LocalDBPassword is not null";
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            w_HaveExisting = true;
                        }
                    }
                }
            }

            return w_HaveExisting;
        }

        /// <summary>
        /// True when BrandSettings has at least one row, whatever its values. SaveLocalDBPassword
        /// uses it to choose between update and insert.
        /// </summary>
        private Boolean HaveExistingBrandSettingsRecord()
        {
            Boolean w_HaveExisting = false;

            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = connection;

                    command.CommandText = "select UseSQLiteLocalDatabase from BrandSettings";
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            w_HaveExisting = true;
                        }
                    }
                }
            }

            return w_HaveExisting;
        }
        public Byte[] GetLocalDBPassword()
        {
            Byte[] w_Password = null;

            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = connection;

                    command.CommandText = "select LocalDBPassword from BrandSettings";
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // Only the first row is read. The cast requires the column to hold
                            // binary data, and the method returns null only when BrandSettings has
                            // no rows.
                            w_Password = (Byte[])reader[0];
                        }
                    }
                }
            }

            return w_Password;
        }

        public void SaveLocalDBPassword(Byte[] password)
        {
            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();

                // HaveExistingBrandSettingsRecord opens its own second connection. The one opened
                // here is used only for the update or insert that follows.
                if (HaveExistingBrandSettingsRecord())
                {
                    using (SqlCommand command = new SqlCommand())
                    {
                        command.Connection = connection;

                        // With no WHERE clause, the update writes the password to every
                        // BrandSettings row.
                        command.CommandText = "update brandsettings set LocalDBPassword = @LocalDBPassword";

                        command.Parameters.AddWithValue("@LocalDBPassword", password);
                        command.ExecuteNonQuery();
                    }
                }
                else
                {
                    using (SqlCommand command = new SqlCommand())
                    {
                        command.Connection = connection;

                        // The insert supplies only LocalDBPassword, so the new row's other columns
                        // take their database defaults or NULL.
                        command.CommandText = "insert into brandsettings (LocalDBPassword) values(@LocalDBPassword)";
                        command.Parameters.AddWithValue("@LocalDBPassword", password);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        public Boolean IsSqlLiteEnabled()
        {
           return IsSqlLiteEnabled(m_sPPlusConnectionString);
        }

        /// <summary>
        /// The static form takes an explicit connection string so the flag can be read without an
        /// instance. The instance overload passes the connection string field.
        /// </summary>
        public static Boolean IsSqlLiteEnabled(String paradigmPlusConnectionString)
        {
            Boolean w_RetVal = false;

            using (SqlConnection connection = new SqlConnection(paradigmPlusConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = connection;

                    command.CommandText = "select UseSQLiteLocalDatabase from BrandSettings";
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // No row or a NULL value both leave the result false. Otherwise
                            // Convert.ToBoolean decides from the first row's value.
                            if (reader[0] != DBNull.Value)
                            {
                                if (Convert.ToBoolean(reader[0]))
                                {
                                    w_RetVal = true;
                                }
                            }
                        }
                    }
                }
            }

            return w_RetVal;
        }

        /// <summary>
        /// Updates the SQLite Enabled settings in the SQL server database.
        /// </summary>
        /// <param name="enabled">new setting</param>
        public void UpdateSQLiteEnabledSetting(bool enabled)
        {
            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();
                using (SqlCommand myCommand = oConn.CreateCommand())
                {
                    // One batch updates every row and, when @@ROWCOUNT shows that none changed,
                    // inserts a row, so the setting exists after the first call even on an empty
                    // table.
                    myCommand.CommandText = "update BrandSettings set UseSQLiteLocalDatabase = @UseSQLiteLocalDatabase; if @@ROWCOUNT = 0 insert into BrandSettings (UseSQLiteLocalDatabase) values (@UseSQLiteLocalDatabase)";

                    myCommand.Parameters.AddWithValue("@UseSQLiteLocalDatabase", enabled);
                    myCommand.ExecuteNonQuery();
                }
            }
        }
    }
}
