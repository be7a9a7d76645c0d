/*
 * Saves a door model with its presets and size ranges in one SQL transaction, and reads or updates
 * call size grid headers, ratios, ratio values and dimension answers. SaveDoorModel drives the
 * save: it finds or creates the model's preset list, then writes the model row. It then passes
 * each preset and range to AddPreset and AddPresetRange on the same connection and transaction,
 * reusing existing row IDs in ascending order and deleting leftovers, and calls
 * DeleteOrphanPresets before committing. Presets must be written before ranges because AddPreset
 * stores each preset's database ID on the preset object, and AddPresetRange reads it from there.
 * The other methods each open their own connection for a single query or update, and some pass
 * that connection to PKToolsDataAccess.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.Paradigm;
using ZALDETIA.Paradigm.DeploymentManager;
using ZALDETIA.Paradigm.BackEnd;
using ZALDETIA.Paradigm.FrontEnd;
using WeltaRiaEditor.DoorModels;
using WeltaRiaEditor.PricingPlanModule;
using WeltaRia.Data.RemoteDataServices;
using WeltaRia.Editor;
    
namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Remote database access functions
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Method that inserts or updates MultiPar model with its associated Presets and
        /// PresetRanges into their respective tables.
        /// </summary>
        /// <param name="model">model. Model to save.</param>
        public void SaveDoorModel(DoorModel model)
        {
            // Every save step below runs on this one connection and the transaction begun on it,
            // so a failure anywhere undoes the whole save, including any preset list row inserted
            // along the way.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The transaction is disposed before the connection, and disposing a transaction
                // that was never committed rolls it back.
                using (SqlTransaction trans = conn.BeginTransaction())
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // The command must carry the transaction, because SqlClient refuses to run
                    // commands that lack it on a connection with a pending local transaction.
                    cmd.Transaction = trans;

                    try
                    {
                        // IDs of zero or below mark an unsaved model, so 0 and -1 both take the
                        // insert path; any positive ID is treated as an existing row.
                        bool bModelIsNew = model.ID <= 0;
                        // This stays null when the model has no presets, and the model row is then
                        // written with a NULL PresetListID.
                        int? nPresetListID = null;
                        int nModelID;

                        if (model.Presets.Count == 0)
                        {
                            // Because Presets must never be null type, and there are no 
                            // presets at this point, if this is an update then simply delete
                            // all the existing model presets. Also, there will no PresetListID.
                            if (!bModelIsNew)
                            {
                                // The shared command is passed in, and it is already enlisted in
                                // the transaction.
                                DeleteDoorModelPresets(model.ID, cmd);
                            }
                        }
                        else
                        {
                            // All Presets must have a PresetList to associate with.
                            cmd.Parameters.AddWithValue("@ModelID", model.ID);

                            // If updating, find the current PresetListID for this model, if
                            // it exists. If there is no PresetList at this point, create one.
                            if (!bModelIsNew)
                            {
                                // @ModelID was added just above for this lookup. It is cleared
                                // with the other parameters before the model row is written.
                                cmd.CommandText = @"select PresetListID from DoorModels where ID = @ModelID";
                                object result = cmd.ExecuteScalar();
                                // ExecuteScalar returns null when no model row has this ID and
                                // DBNull when the row exists but its PresetListID is NULL. Both
                                // cases leave nPresetListID unset, so a new list is created below.
                                if (result != null && result != DBNull.Value)
                                {
                                    nPresetListID = (int)result;
                                }
                            }

                            if (!nPresetListID.HasValue)
                            {
                                // This wasn't an update, or for some odd reason an existing
                                // model did not have a PresetList for the Presets.
                                cmd.CommandText = @"insert into PresetLists output inserted.ID default values";
                                // The OUTPUT clause returns the new identity from the same
                                // statement, so no separate identity query is needed.
                                nPresetListID = (int)cmd.ExecuteScalar();
                            }
                        }

                        // Now insert/update the DoorModel record with the PresetListID, which
                        // may be null if the list is empty.
                        cmd.Parameters.Clear();
                        // The parameters were cleared first because the lookup's @ModelID would
                        // otherwise be added a second time on the update path.
                        cmd.Parameters.AddWithValue("@BackendName", model.BackendName);
                        cmd.Parameters.AddWithValue("@DisplayName", model.DisplayName);
                        // The parameter type is set explicitly so that the NULL case still goes as
                        // an int rather than leaving the type to AddWithValue inference from
                        // DBNull.
                        cmd.Parameters.Add("@PresetListID", SqlDbType.Int).Value = nPresetListID.HasValue ? (object)nPresetListID.Value : DBNull.Value;

                        if (bModelIsNew)
                        {
                            cmd.CommandText = @"insert into DoorModels (BackendName, DisplayName, PresetListID) output inserted.ID values (@BackendName, @DisplayName, @PresetListID)";
                            // The new model ID comes back through OUTPUT inserted.ID. It is kept
                            // in nModelID and copied to model.ID only after the commit.
                            nModelID = (int)cmd.ExecuteScalar();
                        }
                        else
                        {
                            // An update keeps the caller's ID, and the preset range lookup below
                            // uses it.
                            nModelID = model.ID;
                            cmd.Parameters.AddWithValue("@ModelID", nModelID);

                            cmd.CommandText = @"update DoorModels set BackendName = @BackendName, DisplayName = @DisplayName, PresetListID = @PresetListID where ID = @ModelID";
                            // Zero affected rows means the ID no longer exists in DoorModels. The
                            // throw sends control to the catch, which rolls back any preset list
                            // inserted earlier.
                            if (cmd.ExecuteNonQuery() == 0)
                            {
                                throw new ApplicationException("Cannot update a door model record that no longer exists.");
                            }
                        }

                        // This repeats the earlier check, so nPresetListID always holds a value
                        // inside this block.
                        if (model.Presets.Count != 0)
                        {
                            // Insert or update the model Presets.
                            int nPresetID;
                            cmd.Parameters.Clear();
                            cmd.Parameters.AddWithValue("@PresetListID", nPresetListID.Value);
                            // The list's existing presets are read in ascending ID order, so the
                            // lowest IDs are reused first.
                            cmd.CommandText = @"select ID from Presets where PresetListID = @PresetListID order by ID";
                            // The Queue constructor enumerates ReadIntegers fully, closing its
                            // reader before AddPreset sends more commands, because by default a
                            // SqlConnection allows only one open reader.
                            Queue<int> unusedIDs = new Queue<int>(ReadIntegers(cmd));
                            foreach (DoorModelPreset preset in model.Presets)
                            {
                                // Each preset takes the next existing ID, or 0 once they run out,
                                // which makes AddPreset insert. For example, with stored IDs 5, 7
                                // and 9 and two presets, the presets update rows 5 and 7 and 9
                                // stays queued; with four presets, the fourth gets 0 and is
                                // inserted.
                                nPresetID = (unusedIDs.Count == 0 ? 0 : unusedIDs.Dequeue());
                                // AddPreset writes the database ID back to preset.ID, and the
                                // range loop below reads it.
                                AddPreset(nPresetListID.Value, nPresetID, preset, conn, trans);
                            }

                            // Here any remaining preset IDs in the queue are unused, so delete them.
                            cmd.Parameters.Clear();
                            // One parameter object is reused, and only its Value changes for each
                            // row.
                            var paramUnusedID = cmd.Parameters.Add("@UnusedID", SqlDbType.Int);
                            cmd.CommandText = @"delete from Presets where ID = @UnusedID";
                            // In the example above, only row 9 is deleted here.
                            foreach (int unusedID in unusedIDs)
                            {
                                paramUnusedID.Value = unusedID;
                                cmd.ExecuteNonQuery();
                            }

                            // Insert or update the model preset ranges.
                            int nRangeID;
                            cmd.Parameters.Clear();
                            cmd.Parameters.AddWithValue("@ModelID", nModelID);
                            // Ranges are matched by model, not by preset, so a reused range row
                            // can move to a different preset; the update in AddPresetRange
                            // rewrites its PresetID.
                            cmd.CommandText = @"select ID from DoorModelPresetRanges where DoorModelID = @ModelID order by ID";
                            unusedIDs = new Queue<int>(ReadIntegers(cmd));
                            foreach (DoorModelPreset preset in model.Presets)
                            {
                                // A preset without size ranges adds no range rows and takes no IDs
                                // from the queue.
                                if (preset.SizeRanges != null)
                                {
                                    foreach (DoorModelPresetRange presetRange in preset.SizeRanges)
                                    {
                                        nRangeID = (unusedIDs.Count == 0 ? 0 : unusedIDs.Dequeue());
                                        // preset.ID is the value AddPreset just stored, so ranges
                                        // of newly inserted presets point at the new Presets rows.
                                        AddPresetRange(nModelID, preset.ID, nRangeID, presetRange, conn, trans);
                                    }
                                }
                            }
                            // Here any remaining range IDs in the queue are unused, so delete them.
                            cmd.Parameters.Clear();
                            // The earlier @UnusedID was removed by the Clear above, so it is added
                            // again for the range delete.
                            paramUnusedID = cmd.Parameters.Add("@UnusedID", SqlDbType.Int);
                            // IDs are taken lowest first, so the leftovers are the highest. A
                            // model whose ranges drop from 3 to 1 loses its two highest-ID range
                            // rows here.
                            cmd.CommandText = @"delete from DoorModelPresetRanges where ID = @UnusedID";
                            foreach (int unusedID in unusedIDs)
                            {
                                paramUnusedID.Value = unusedID;
                                cmd.ExecuteNonQuery();
                            }
                        }

                        // Finally, delete orphan presets that were left from an earlier model
                        // save and due to changes not reflected in this model. Also, stale
                        // questions and answers.
                        DeleteOrphanPresets(conn, trans);

                        // The commit comes after the orphan cleanup, so the cleanup is undone
                        // along with the rest of the save if it fails.
                        trans.Commit();
                        // This is set after the commit, so a failed save leaves model.ID unchanged
                        // and a new model still looks unsaved.
                        model.ID = nModelID;
                    }
                    catch {
                        // Rollback errors are swallowed so that the exception rethrown below is
                        // the original failure, and the bare throw keeps its stack trace.
                        try { trans.Rollback(); } catch { }
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// The iterator is lazy: the command runs only when enumeration starts, so the caller's
        /// CommandText and parameters must be set by then. The reader stays open until enumeration
        /// ends or is abandoned.
        /// </summary>
        IEnumerable<int> ReadIntegers(IDbCommand cmd)
        {
            using (IDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    // Convert.ToInt32 accepts any numeric column type, but a DBNull value makes it
                    // throw.
                    yield return Convert.ToInt32(reader[0]);
                }
            }
        }

        // This function gets called after all Presets and Preset Ranges have been created
        // or updated for the model, and all unused records have been deleted.
        // This deletes any Presets no longer being used, and any questions or answer records
        // no longer references. This doesn't delete anything that is in use by other models,
        // and it doesn't delete answers used just for sizes in the shop drawings.
        void DeleteOrphanPresets(SqlConnection conn, SqlTransaction trans)
        {
            // A separate command is created on the caller's connection and enlisted in the
            // caller's transaction.
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.Transaction = trans;
                // Each statement scans whole tables, not just this model's rows, so it removes
                // rows that no Presets row (and, for answers, no DoorModelPresetRanges row) refers
                // to. The is not null filters matter, because a NULL in a NOT IN list makes the
                // test unknown for every row, and nothing would be deleted.
                cmd.CommandText = @"
delete from PresetQuestions where ID not in (select PresetQuestionID from Presets);
delete from PresetAnswers where ID not in (select PresetAnswerID from Presets where PresetAnswerID is not null UNION select PresetAnswerID from DoorModelPresetRanges where PresetAnswerID is not null);
delete from PresetSubUnitPaths where ID not in (select SubUnitPathID from Presets where SubUnitPathID is not null)";
                cmd.ExecuteNonQuery();
            }
        }

        void AddPreset(int presetListID, int presetID, DoorModelPreset preset, SqlConnection conn, SqlTransaction trans)
        {
            // The transaction may be null if it was not created at a higher level and
            // passed in as a parameter. If so, create it here.
            if (trans == null)
            {
                // The using assigns the parameter itself, so the recursive call below gets a
                // non-null transaction and takes the normal path. SaveDoorModel always passes its
                // transaction and never reaches this branch.
                using (trans = conn.BeginTransaction())
                {
                    try
                    {
                        AddPreset(presetListID, presetID, preset, conn, trans);
                        trans.Commit();
                    }
                    catch
                    {
                        try { trans.Rollback(); } catch { }
                        throw;
                    }
                }
                // The return stops the statements below from running a second time after the
                // recursive call has already written the preset.
                return;
            }
            
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.Transaction = trans;
                cmd.Parameters.AddWithValue("@PresetListID", presetListID);
                cmd.Parameters.AddWithValue("@PresetID", presetID);
                cmd.Parameters.AddWithValue("@QuestionLevel", (int)preset.Level);
                // A null group name is sent as NULL, and the SQL below matches NULL to NULL
                // explicitly, because = never treats two NULLs as equal.
                cmd.Parameters.AddWithValue("@QuestionGroupBackendName", (object)preset.QuestionGroupBackendName ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@QuestionBackendName", preset.QuestionBackendName);
                cmd.Parameters.AddWithValue("@AnswerValue", preset.AnswerValue);
                cmd.Parameters.AddWithValue("@SortOrder", preset.SortOrder);
                cmd.Parameters.AddWithValue("@IsCommonQuestion", preset.IsCommonQuestion);
                // The path segments are joined with | into one string, so segments A and B become
                // A|B. That string is looked up or stored in PresetSubUnitPaths.
                cmd.Parameters.AddWithValue("@SubUnitPath",
                    preset.SubUnitPath == null ? DBNull.Value : (object)string.Join("|", preset.SubUnitPath));
                // The batch finds or creates the path, question and answer rows, taking the lowest
                // ID when several match. It then inserts the Presets row when @PresetID is 0 or
                // below, or updates that row otherwise, and selects the resulting ID. One table
                // variable collects IDs from either the lookup or the OUTPUT insert, so the same
                // min(ID) step serves both cases.
                cmd.CommandText = @"
declare @MatchingIDs table (ID int not null);
declare @SubUnitPathID int = null;
if @SubUnitPath is not null
begin
    insert into @MatchingIDs
        select p.ID from PresetSubUnitPaths p where p.DelimitedPath = @SubUnitPath;
    if not exists (select 1 from @MatchingIDs)
        insert into PresetSubUnitPaths (DelimitedPath) output inserted.ID into @MatchingIDs values (@SubUnitPath);
    select @SubUnitPathID = min(ID) from @MatchingIDs;
end

declare @QuestionID int;
delete from @MatchingIDs;
insert into @MatchingIDs
    select p.ID from PresetQuestions p where p.QuestionLevel = @QuestionLevel and (p.QuestionGroupBackendName = @QuestionGroupBackendName or (p.QuestionGroupBackendName is null and @QuestionGroupBackendName is null)) and p.QuestionBackendName = @QuestionBackendName;
if not exists (select 1 from @MatchingIDs)
    insert into PresetQuestions (QuestionLevel, QuestionGroupBackendName, QuestionBackendName) output inserted.ID into @MatchingIDs values (@QuestionLevel, @QuestionGroupBackendName, @QuestionBackendName);
select @QuestionID = min(ID) from @MatchingIDs;

declare @AnswerID int;
delete from @MatchingIDs;
insert into @MatchingIDs
    select p.ID from PresetAnswers p where p.AnswerValue = @AnswerValue;
if not exists (select 1 from @MatchingIDs)
    insert into PresetAnswers (AnswerValue) output inserted.ID into @MatchingIDs values (@AnswerValue);
select @AnswerID = min(ID) from @MatchingIDs;

if @PresetID is null or @PresetID <= 0
begin
    delete from @MatchingIDs;
    insert into Presets (PresetListID, SortOrder, IsCommonQuestion, SubUnitPathID, PresetQuestionID, PresetAnswerID) output inserted.ID into @MatchingIDs values (@PresetListID, @SortOrder, @IsCommonQuestion, @SubunitPathID, @QuestionID, @AnswerID);
    select @PresetID = min(ID) from @MatchingIDs;
end
else
begin
    update Presets set PresetListID = @PresetListID, SortOrder = @SortOrder, IsCommonQuestion = @IsCommonQuestion, SubUnitPathID = @SubUnitPathID, PresetQuestionID = @QuestionID, PresetAnswerID = @AnswerID where ID = @PresetID;
end
select @PresetID as PresetID
";
                // Update preset with new ID.
                preset.ID = (int)cmd.ExecuteScalar();
            }
        }

        void AddPresetRange(int modelID, int presetID, int rangeID, DoorModelPresetRange range, SqlConnection conn, SqlTransaction trans)
        {
            // The transaction may be null if it was not created at a higher level and
            // passed in as a parameter. If so, create it here.
            if (trans == null)
            {
                // As in AddPreset, the using assigns the parameter, so the recursive call runs
                // with this new transaction; SaveDoorModel always passes its own.
                using (trans = conn.BeginTransaction())
                {
                    try
                    {
                        AddPresetRange(modelID, presetID, rangeID, range, conn, trans);
                        trans.Commit();
                    }
                    catch
                    {
                        try { trans.Rollback(); } catch { }
                        throw;
                    }
                }
                // The return stops the statements below from running again once the recursive call
                // has written the range.
                return;
            }
            
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.Transaction = trans;
                cmd.Parameters.AddWithValue("@DoorModelID", modelID);
                cmd.Parameters.AddWithValue("@PresetID", presetID);
                cmd.Parameters.AddWithValue("@RangeID", rangeID);
                cmd.Parameters.AddWithValue("@RangeDimension", (int)range.Dimension);
                // float.MinValue is stored as NULL. Any other value, including other negative
                // values, is stored as given.
                cmd.Parameters.AddWithValue("@LowerBound", range.LowerBound == float.MinValue ? DBNull.Value : (object)range.LowerBound);
                // Likewise, float.MaxValue is stored as NULL and any other upper bound is stored
                // as given.
                cmd.Parameters.AddWithValue("@UpperBound", range.UpperBound == float.MaxValue ? DBNull.Value : (object)range.UpperBound);
                cmd.Parameters.AddWithValue("@IncludeLowerBound", range.IncludeLowerBound);
                cmd.Parameters.AddWithValue("@IncludeUpperBound", range.IncludeUpperBound);
                cmd.Parameters.AddWithValue("@AnswerCalculation", (int)range.AnswerCalculation);
                // A null fixed answer leaves @AnswerID NULL in the batch, so the range row gets no
                // PresetAnswerID.
                cmd.Parameters.AddWithValue("@AnswerValue", range.AnswerFixedValue != null ? (object)range.AnswerFixedValue : DBNull.Value);
                // The offset is stored only for OffsetFromSize. For every other calculation,
                // OffsetValue is NULL even when range.AnswerOffset is set.
                cmd.Parameters.AddWithValue("@OffsetValue", range.AnswerCalculation == WeltaRia.DoorModels.DoorModelAnswerCalculations.OffsetFromSize ? (object)range.AnswerOffset : DBNull.Value);
                // The batch finds or creates the answer row the same way AddPreset does. It
                // inserts when @RangeID is 0 or below and otherwise updates that row; the update
                // leaves DoorModelID as it is, since reused IDs were read for this model.
                cmd.CommandText = @"
declare @MatchingIDs table (ID int not null);
declare @AnswerID int;
if @AnswerValue is not null
begin
    insert into @MatchingIDs
        select p.ID from PresetAnswers p where p.AnswerValue = @AnswerValue;
    if not exists (select 1 from @MatchingIDs)
        insert into PresetAnswers (AnswerValue) output inserted.ID into @MatchingIDs values (@AnswerValue);
    select @AnswerID = min(ID) from @MatchingIDs;
end

if @RangeID is null or @RangeID <= 0
    insert into DoorModelPresetRanges (DoorModelID, PresetID, RangeDimension, LowerBound, UpperBound, IncludeLowerBound, IncludeUpperBound, AnswerCalculation, PresetAnswerID, OffsetValue) values (@DoorModelID, @PresetID, @RangeDimension, @LowerBound, @UpperBound, @IncludeLowerBound, @IncludeUpperBound, @AnswerCalculation, @AnswerID, @OffsetValue)
else
    update DoorModelPresetRanges set PresetID = @PresetID, RangeDimension = @RangeDimension, LowerBound = @LowerBound, UpperBound = @UpperBound, IncludeLowerBound = @IncludeLowerBound, IncludeUpperBound = @IncludeUpperBound, AnswerCalculation = @AnswerCalculation, PresetAnswerID = @AnswerID, OffsetValue = @OffsetValue where ID = @RangeID
";
                // Unlike AddPreset, no ID is returned, so the IDs of new range rows are not
                // written back to the range object.
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Gets dictionary of Call Size Grid Headers, if any are selected, the Selected
        /// Value will be set to 1
        /// </summary>
        public Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders(bool selected)
        {
            Dictionary<TipToTipTypes, string> headers;
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // The open connection is passed to PKToolsDataAccess, which runs the query; the
                // using closes the connection once the dictionary comes back.
                headers = PKToolsDataAccess.PKToolsDataAccess.GetCallSizeGridHeaders(sqlconn, selected);
            }
            return headers;
        }

        /// <summary>
        /// create called for Window Sets
        /// </summary>
        /// <param name="groupID"></param>
        /// <param name="usesCallSizeGrid"></param>
        public bool UpdateWindowsetCallSizeGroupAnswers(int groupID, bool usesCallSizeGrid)
        {
            bool success = false;
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // The flag is whatever PKToolsDataAccess reports. An exception from it propagates
                // instead of producing false.
                success = PKToolsDataAccess.PKToolsDataAccess.UpdateWindowsetCallSizeGroupAnswers(sqlconn, groupID, usesCallSizeGrid);
            }
            return success;
        }

        /// <summary>
        /// update calll for windows
        /// </summary>
        /// <param name="groupID"></param>
        /// <param name="usesCallSizeGrid"></param>
        public bool UpdateWindowCallSizeGroupAnswers(int groupID, bool usesCallSizeGrid)
        {
            bool success = false;
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // This has the same shape as the window set variant but calls the window method of
                // PKToolsDataAccess.
                success = PKToolsDataAccess.PKToolsDataAccess.UpdateWindowCallSizeGroupAnswers(sqlconn, groupID, usesCallSizeGrid);
            }
            return success;
        }

        /// <summary>
        /// This method updates all Selected Values in the CallSizeGridHeaders to 0.
        /// </summary>
        public void ClearCallSizeGridHeaderSelections()
        {
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // There is no WHERE clause, so every header row is reset, OrderNumber included.
                // UpdateCallSizeGridHeaderSelection can then mark headers one at a time.
                using (SqlCommand cmd = new SqlCommand("UPDATE CallSizeGridHeaders SET Selected = 0, OrderNumber = 0", sqlconn))
                {
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// This method updates the passed in ID and order number with a Selected Value of 1 in the CallSizeGridHeaders
        /// </summary>
        /// <param name="id">id</param>
        /// <param name="orderNumber">orderNumber</param>
        public void UpdateCallSizeGridHeaderSelection(int id, int orderNumber)
        {
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // Only the row with the given ID changes. An unknown ID updates nothing and raises
                // no error.
                using (SqlCommand cmd = new SqlCommand(@"UPDATE CallSizeGridHeaders SET Selected = 1, OrderNumber = @OrderNumber WHERE CallSizeGridHeaderID = @ID", sqlconn))
                {
                    cmd.Parameters.AddWithValue("@OrderNumber", orderNumber);
                    cmd.Parameters.AddWithValue("@ID", id);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets all ratios based on the ratio configuration.
        /// </summary>
        /// <param name="ratioConfiguration">ratioConfiguration. Ratio configuration</param>
        /// <returns>Returns all ratios based on the ratio configuration.</returns>
        public List<Ratios> GetAllRatios(RatioConfiguration ratioConfiguration)
        {
            List<Ratios> listRatios = new List<Ratios>();
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // DISTINCT covers the whole row including AnswerOrder, so a ratio linked to
                // answers with different AnswerOrder values appears once per distinct order. The
                // enum goes into the SQL as its integer text.
                SqlCommand cmd = new SqlCommand(@"SELECT DISTINCT R.*,AnswerOrder FROM Ratios R
                                INNER JOIN WSDimensionAnswersToRatios W on R.RatioID = W.RatioID
                                INNER JOIN DimensionAnswers D ON W.AnswerID = D.AnswerID
                                WHERE RatioConfiguration = " + ((int)ratioConfiguration).ToString() + " ORDER BY AnswerOrder", sqlconn);
                cmd.CommandType = CommandType.Text;
                using (SqlDataReader myReader = cmd.ExecuteReader())
                {
                    while (myReader.Read())
                    {
                        Ratios ratios = new Ratios();
                        // Columns are read by name, and a NULL in any of the numeric columns makes
                        // Convert.ToInt32 throw.
                        ratios.RatioID = Convert.ToInt32(myReader["RatioID"]);
                        ratios.Name = myReader["Name"].ToString();
                        ratios.NumRatios = Convert.ToInt32(myReader["NumRatios"]);
                        ratios.RatioType = Convert.ToInt32(myReader["RatioTypeID"]);
                        ratios.RatioConfiguration = Convert.ToInt32(myReader["RatioConfiguration"]);
                        listRatios.Add(ratios);
                    }
                }
            }

            return listRatios;
        }

        /// <summary>
        /// Gets all ratios based on the ratio configuration.
        /// </summary>
        /// <param name="ratioConfiguration">ratioConfiguration. Ratio configuration</param>
        /// <returns>Returns all ratios based on the ratio configuration.</returns>
        public List<Ratios> GetAllRatios(RatioConfiguration ratioConfiguration, int numberOfUnits)
        {
            List<Ratios> listRatios = new List<Ratios>();
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // This is the same query as the one-argument overload, with an added filter that
                // keeps only ratios whose NumRatios equals numberOfUnits.
                SqlCommand cmd = new SqlCommand(@"SELECT DISTINCT R.*,AnswerOrder FROM Ratios R
                                INNER JOIN WSDimensionAnswersToRatios W on R.RatioID = W.RatioID
                                INNER JOIN DimensionAnswers D ON W.AnswerID = D.AnswerID
                                WHERE RatioConfiguration = " + ((int)ratioConfiguration).ToString() + " AND R.NumRatios = " + numberOfUnits.ToString() + " ORDER BY AnswerOrder", sqlconn);
                cmd.CommandType = CommandType.Text;
                using (SqlDataReader myReader = cmd.ExecuteReader())
                {
                    while (myReader.Read())
                    {
                        Ratios ratios = new Ratios();
                        ratios.RatioID = Convert.ToInt32(myReader["RatioID"]);
                        ratios.Name = myReader["Name"].ToString();
                        ratios.NumRatios = Convert.ToInt32(myReader["NumRatios"]);
                        ratios.RatioType = Convert.ToInt32(myReader["RatioTypeID"]);
                        ratios.RatioConfiguration = Convert.ToInt32(myReader["RatioConfiguration"]);
                        listRatios.Add(ratios);
                    }
                }
            }

            return listRatios;
        }

        /// <summary>
        /// Gets ratio values from database based on a passed in ratioID
        /// </summary>
        /// <param name="ratioID">ratioID. Ratio ID.</param>
        /// <returns>Returns ratio values based on a passed in ratioID</returns>
        public List<RatioValues> GetRatioValuesByRatioID(int ratioID)
        {
            List<RatioValues> listRatioValues = new List<RatioValues>();
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // The ORDER BY RatioOrder makes the list come back in ratio order.
                SqlCommand cmd = new SqlCommand(@"SELECT * FROM RatioValues WHERE RatioID = @RatioID ORDER BY RatioOrder", sqlconn);
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@RatioID", ratioID);
                using (SqlDataReader myReader = cmd.ExecuteReader())
                {
                    while (myReader.Read())
                    {
                        RatioValues ratioValues = new RatioValues();
                        ratioValues.RatioValueID = Convert.ToInt32(myReader["RatioValueID"]);
                        // The value is converted through its string form, which Convert.ToDecimal
                        // parses with the current culture's number format.
                        ratioValues.Value =
                            Convert.ToDecimal(myReader["RatioValue"].ToString());
                        ratioValues.Order = Convert.ToInt32(myReader["RatioOrder"]);
                        ratioValues.RatioID = Convert.ToInt32(myReader["RatioID"]);
                        listRatioValues.Add(ratioValues);
                    }
                }
            }

            return listRatioValues;
        }

        /// <summary>
        /// Gets WSDdimensionAnswers to ratio by ratioID
        /// </summary>
        /// <param name="ratioID">ratioID. Ratio ID.</param>
        /// <returns>Returns WSDdimensionAnswers to ratio by ratioID</returns>
        private WSDimensionAnswersToRatios GetWSDimensionAnswersToRatiosByRatioID(int ratioID)
        {
            WSDimensionAnswersToRatios wsDimensionAnswersToRatios = new WSDimensionAnswersToRatios();
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                // If the ratio is linked to several answers, only the first returned row is used.
                SqlCommand cmd = new SqlCommand(@"SELECT * FROM WSDimensionAnswersToRatios WHERE RatioID = @RatioID", sqlconn);
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@RatioID", ratioID);
                using (SqlDataReader myReader = cmd.ExecuteReader())
                {
                    // When no row matches, the object keeps its default field values and is
                    // returned instead of null.
                    if (myReader.Read())
                    {
                        // The direct casts require uniqueidentifier values, and a NULL column
                        // would throw.
                        wsDimensionAnswersToRatios.DimensionID = (Guid)myReader["DimensionID"];
                        wsDimensionAnswersToRatios.AnswerID = (Guid)myReader["AnswerID"];
                        wsDimensionAnswersToRatios.RatioID = Convert.ToInt32(myReader["RatioID"]);
                    }
                }
            }

            return wsDimensionAnswersToRatios;
        }

        /// <summary>
        /// Gets dimension answers by ratioID.
        /// </summary>
        /// <param name="ratioID">ratioID</param>
        /// <returns>Returns dimension answers by ratioID.</returns>
        public DimensionAnswers GetDimensionAnswersByRatioID(int ratioID)
        {
            // The answer is first resolved through the link table on a separate connection, and
            // then looked up here on a second connection.
            WSDimensionAnswersToRatios wsAnswersToRatios = GetWSDimensionAnswersToRatiosByRatioID(ratioID);
            // This is returned as null when no DimensionAnswers row matches the resolved AnswerID.
            DimensionAnswers dimensionAnswers = null;

            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlconn.Open();
                SqlCommand cmd = new SqlCommand(@"SELECT * FROM DimensionAnswers WHERE AnswerID = @AnswerID", sqlconn);
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@AnswerID", wsAnswersToRatios.AnswerID);
                using (SqlDataReader myReader = cmd.ExecuteReader())
                {
                    if (myReader.Read())
                    {
                        dimensionAnswers = new DimensionAnswers();
                        dimensionAnswers.AnswerID = (Guid)myReader["AnswerID"];
                        // ToString turns a NULL column into an empty string rather than null, for
                        // this and the other text fields below.
                        dimensionAnswers.DisplayName = myReader["DisplayName"].ToString();
                        // The value is read as a double and narrowed to float, so any precision
                        // beyond float's is lost.
                        dimensionAnswers.FloatValue = ((float)Convert.ToDouble(myReader["FloatValue"]));
                        dimensionAnswers.AnswerOrder = Convert.ToInt32(myReader["AnswerOrder"]);
                        dimensionAnswers.Visible = Convert.ToInt32(myReader["Visible"]);
                        dimensionAnswers.BackendName = myReader["BackendName"].ToString();
                        dimensionAnswers.HelpImage = myReader["HelpImage"].ToString();
                        dimensionAnswers.HelpDescription = myReader["HelpDescription"].ToString();
                        dimensionAnswers.InfoLinkIconURL = myReader["InfoLinkIconURL"].ToString();
                        dimensionAnswers.InfoLinkURL = myReader["InfoLinkURL"].ToString();
                        dimensionAnswers.InfoLinkToolTipMessage = myReader["InfoLinkToolTipMessage"].ToString();
                    }
                }
            }

            return dimensionAnswers;
        }

        /// <summary>
        /// Get dimension by measurementType
        /// </summary>
        /// <param name="measurementType">measurementType</param>
        /// <returns>dataset with measurementType lists</returns>
        private DataSet GetDimensionsByMeasurementType(int measurementType)
        {
            DataSet dsDimensions = new DataSet();
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                // The connection is never opened here, because SqlDataAdapter.Fill opens a closed
                // connection itself and closes it again when done.
                using (SqlCommand cmd = new SqlCommand(@"SELECT * FROM Dimensions WHERE MeasurementType = @MeasurementType"
                                                            , sqlconn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@MeasurementType", measurementType);
                    SqlDataAdapter sqlAdapterVarComponent = new SqlDataAdapter(cmd);
                    // The rows land in a DataTable named Dimensions inside the returned DataSet.
                    sqlAdapterVarComponent.Fill(dsDimensions, "Dimensions");
                }
            }
            return dsDimensions;
        }

        /// <summary>
        /// Gets dataset of window sets to dimensions by dimensionID.
        /// </summary>
        /// <param name="dimensionID">dimensionID. Dimension ID</param>
        /// <returns>Returns dataset of window sets to dimensions by dimensionID.</returns>
        private DataSet GetWindowSetsToDimensionsByDimensionID(System.Guid dimensionID)
        {
            DataSet dsWindowSetsToDimensions = new DataSet();
            using (SqlConnection sqlconn = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand cmd = new SqlCommand(@"SELECT * FROM WindowSetsToDimensions WHERE DimensionID = @DimensionID"
                                                            , sqlconn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@DimensionID", dimensionID);
                    SqlDataAdapter sqlAdapterVarComponent = new SqlDataAdapter(cmd);
                    // Fill opens and closes the connection as above, and the rows go into a table
                    // named WindowSetsToDimensions.
                    sqlAdapterVarComponent.Fill(dsWindowSetsToDimensions, "WindowSetsToDimensions");
                }
            }
            return dsWindowSetsToDimensions;
        }
    }
}
