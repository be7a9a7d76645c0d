/*
 * Reads and writes editor lookup data in SQL Server through two connection strings held by the
 * class, m_sPPlusConnectionString and m_sBrabeRenConnectionString. It checks whether a rating
 * value exists, lists the values a rating column allows, loads and saves drawing offset groups
 * with their offsets and cases, lists answers for simple rule questions, and looks up client
 * groupings. Each method opens its own SqlConnection, runs its commands and disposes the
 * connection before it returns, so no connection state carries between calls. Loaded groups go
 * through PopulateDrawingOffsetGroup for their type, offsets and cases, and SaveDrawingOffsetGroup
 * writes all of those back.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Globalization;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Returns true when the lookup table chosen for nfrcColumn holds a row that matches the
        /// value, or the ID when nfrcID is positive. It also returns true without running its query
        /// for the unanswered marker, and for the null marker on columns that allow null.
        /// CPD_IA_CODE checks NFRCRatingsDynamic or NFRCRatings. CPD_PRODUCT_LINE checks
        /// NFRCRatingsUniqueCPDProductLine. Every other column checks the NFRCRatingsUnique table
        /// named after its parent group's base name.
        /// </summary>
        public bool ValidateThatNFRCValueExists(NFRCFields nfrcColumn, int nfrcID, string nfrcValue)
        {
            // Only the final else branch uses this, to map the column to its parent group's base
            // name.
            NFRCTableInfo nfrcTableInfo = new NFRCTableInfo();
            bool exists = false;

            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                using (SqlCommand ppCommand = ppConnection.CreateCommand())
                {
                    ppConnection.Open();

                    string query;
                    if (nfrcColumn == NFRCFields.CPD_IA_CODE)
                    {
                        bool t;
                        // The flag picks the table for CPD numbers. The second output value is
                        // read into t and not used.
                        bool useDynamicRatings = PKToolsDataAccess.PKToolsDataAccess.UseDynamicNFRCRatings(ppConnection, out t);
                        // In dynamic mode only rows with IGNORE = 0 count. The text becomes
                        // "SELECT TOP 1 1 FROM NFRCRatingsDynamic WHERE IGNORE = 0 AND  CPDNumber
                        // = @Value", where the doubled space does no harm. Otherwise it becomes
                        // "... FROM NFRCRatings WHERE  CPDNumber = @Value".
                        query = "SELECT TOP 1 1 FROM " + (useDynamicRatings ? "NFRCRatingsDynamic WHERE IGNORE = 0 AND " : "NFRCRatings WHERE ") + " CPDNumber = @Value";
                    }
                    else if (nfrcColumn == NFRCFields.CPD_PRODUCT_LINE)
                    {
                        query = "SELECT TOP 1 1 FROM NFRCRatingsUniqueCPDProductLine WHERE CPDProductLine = @Value";
                    }
                    else
                    {
                        // Columns that share a parent group share one table. For a base name X,
                        // the table is NFRCRatingsUniqueX and its value column is X.
                        string columnBaseName = nfrcTableInfo.GetColumnInfo(nfrcColumn).ParentGroup.BaseName;
                        // A positive ID matches by primary key. Zero or a negative ID matches on
                        // the value column instead.
                        if (nfrcID > 0)
                        {
                            // Here only @ID is referenced. @Value is still added below, which the
                            // server accepts as an unused parameter.
                            query = "SELECT TOP 1 1 FROM NFRCRatingsUnique" + columnBaseName + " WHERE ID = @ID";
                        }
                        else
                        {
                            query = "SELECT TOP 1 1 FROM NFRCRatingsUnique" + columnBaseName + " WHERE " + columnBaseName + " = @Value";
                        }
                    }
                    ppCommand.CommandText = query;

                    // This runs for every column type whenever nfrcID is positive, even where the
                    // chosen query only uses @Value.
                    if (nfrcID > 0)
                    {
                        ppCommand.Parameters.AddWithValue("@ID", nfrcID);
                    }

                    // These early returns come after the connection is opened. They leave through
                    // the using blocks, so the command and the connection are still disposed.
                    if (nfrcValue.Equals("###Unanswered###")) { return true; } // Unanswered is a valid value for updating
                    // If the column does not allow null, the null marker falls through and is
                    // looked up like any other value. On a decimal column the conversion below
                    // then throws a FormatException.
                    if (nfrcValue.Equals("###NULL###") && NFRCConfigurationValue.FieldIsAllowNullValue(nfrcColumn)) { return true; } // NULL is valid if the value is allowed to be null
                    if (NFRCConfigurationValue.FieldIsDecimalField(nfrcColumn)) // Decimal fields can only be SHGC for now
                    {
                        // The parameter is typed as decimal and parsed with the invariant culture,
                        // so "0.25" parses the same under any thread culture. Text that is not a
                        // number throws a FormatException.
                        ppCommand.Parameters.Add("@Value", SqlDbType.Decimal).Value = Convert.ToDecimal(nfrcValue, CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        // AddWithValue infers an nvarchar parameter from the string.
                        ppCommand.Parameters.AddWithValue("@Value", nfrcValue);    
                    }
                    // ExecuteScalar returns null when the query yields no rows. Since SELECT TOP 1
                    // 1 yields the constant 1 for any match, a non-null result means at least one
                    // row matched.
                    exists = ppCommand.ExecuteScalar() != null;

                }
            }

            return exists;
        }

        /// <summary>
        /// Opens a connection and passes it to the PKToolsDataAccess lookup, returning its result
        /// unchanged. The connection is disposed after the call.
        /// </summary>
        public int GetCPDManufacturerIdentifierID(string cpdManufacturerIdentifier)
        {
            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                return PKToolsDataAccess.PKToolsDataAccess.GetCPDManufacturerIdentifierID(ppConnection, cpdManufacturerIdentifier);
            }
        }

        /// <summary>
        /// Follows the same pattern as GetCPDManufacturerIdentifierID, with a different
        /// PKToolsDataAccess lookup.
        /// </summary>
        public int GetCPDIACodeID(string code)
        {
            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                return PKToolsDataAccess.PKToolsDataAccess.GetCPDIACodeID(ppConnection, code);
            }
        }

        /// <summary>
        /// Reads every case row stored for the group and builds one DrawingOffsetCase per row. A
        /// group with no rows yields an empty array, not null.
        /// </summary>
        public DrawingOffsetCase[] GetAssignedDrawingOffsetCases(int groupID)
        {
            List<DrawingOffsetCase> offsetCases = new List<DrawingOffsetCase>();

            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                string queryString = "SELECT * FROM DrawingOffsetGroupCases WHERE GroupID = @groupID";
                using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                {
                    command.Parameters.AddWithValue("@groupID", groupID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DrawingOffsetCase offsetCase = new DrawingOffsetCase();
                            // The reader is positioned on the current row, and the helper copies
                            // that row's columns into the new case.
                            PouplateDrawingOffsetCaseFromReader(offsetCase, reader);
                            offsetCases.Add(offsetCase);
                        }
                    }
                }
            }

            return offsetCases.ToArray();
        }

        /// <summary>
        /// Loads every group in the table. When loadAssignedRecords is false, only ID and Name are
        /// set, and the group type, offsets and cases keep their constructed values.
        /// </summary>
        public DrawingOffsetGroup[] GetAllDrawingOffsetGroups(Boolean loadAssignedRecords)
        {           
            List<DrawingOffsetGroup> offsetGroups = new List<DrawingOffsetGroup>();

            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                string queryString = "SELECT * FROM DrawingOffsetGroups";
                using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DrawingOffsetGroup group = new DrawingOffsetGroup();
                            group.ID = Convert.ToInt32(reader["ID"]);
                            // A null Name leaves the group's default name in place.
                            if (reader["Name"] != DBNull.Value)
                            {
                                group.Name = reader["Name"].ToString();
                            }

                            if (loadAssignedRecords)
                            {
                                // PopulateDrawingOffsetGroup opens its own connections for offsets
                                // and cases while this reader is still open on the outer
                                // connection. The queries never share a connection, so each group
                                // costs two more connections and queries.
                                PopulateDrawingOffsetGroup(group, Convert.ToInt32(reader["GroupTypeID"]));
                            }
                            offsetGroups.Add(group);
                        }
                    }
                }
            }           

            return offsetGroups.ToArray();
        }

        /// <summary>
        /// The join brings in the owning group's GroupTypeID, which GetDrawingOffsetType needs
        /// together with each row's OffsetTypeID to resolve the offset type.
        /// </summary>
        private ADrawingOffset[] GetAssignedDrawingOffsets(int groupID)
        {
            List<ADrawingOffset> offsets = new List<ADrawingOffset>();
            
            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                string queryString = "SELECT DrawingOffsetGroupOffsets.ID, DrawingOffsetGroupOffsets.OffsetTypeID," +
                    " DrawingOffsetGroupOffsets.GroupID, DrawingOffsetGroupOffsets.Value, DrawingOffsetGroups.GroupTypeID " +
                    " FROM DrawingOffsetGroupOffsets INNER JOIN DrawingOffsetGroups ON GroupID = DrawingOffsetGroups.ID" +
                    " WHERE GroupID = @groupID";
                using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                {
                    command.Parameters.AddWithValue("@groupID", groupID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DrawingOffset offset = new DrawingOffset();
                            offset.ID = Convert.ToInt32(reader["ID"]);
                            offset.OffsetType = GetDrawingOffsetType(Convert.ToInt32(reader["OffsetTypeID"]), Convert.ToInt32(reader["GroupTypeID"]));
                            // GetDouble requires the Value column to be a SQL float. The value is
                            // narrowed to a .NET float here, and SaveDrawingOffsetGroup widens it
                            // back to double when writing.
                            offset.Value = (float)reader.GetDouble(reader.GetOrdinal("Value"));
                            offsets.Add(offset);
                        }
                    }
                }
            }

            return offsets.ToArray();
        }

        /// <summary>
        /// When no group has targetID, this returns the newly constructed group with default fields
        /// rather than null. The caller can't tell the two cases apart by null.
        /// </summary>
        public DrawingOffsetGroup GetDrawingOffsetGroup(int targetID)
        {
            DrawingOffsetGroup offsetGroup = new DrawingOffsetGroup();

            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                string queryString = "SELECT ID, Name, GroupTypeID FROM DrawingOffsetGroups WHERE ID = @targetID";
                using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                {
                    command.Parameters.AddWithValue("@targetID", targetID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            offsetGroup.ID = Convert.ToInt32(reader["ID"]);
                            if (reader["Name"] != DBNull.Value)
                            {
                                offsetGroup.Name = reader["Name"].ToString();
                            }

                            // Type, offsets and cases are only loaded when a row was found.
                            PopulateDrawingOffsetGroup(offsetGroup, Convert.ToInt32(reader["GroupTypeID"]));
                        }
                    }
                }
            }            

            return offsetGroup;
        }

        /// <summary>
        /// Sets the group type from groupTypeID, then adds the stored offsets and cases to the
        /// collections the group already holds. Nothing is cleared first, so calling this twice on
        /// one object lists each child twice.
        /// </summary>
        private void PopulateDrawingOffsetGroup(DrawingOffsetGroup offsetGroup, int groupTypeID)
        {
            offsetGroup.GroupType = GetDrawingOffsetGroupType(groupTypeID);

            // The lookup keys on offsetGroup.ID, so the ID must be set before this is called.
            foreach (ADrawingOffset offset in GetAssignedDrawingOffsets(offsetGroup.ID))
            {
                offsetGroup.DrawingOffsets.Add(offset);
            }

            foreach (DrawingOffsetCase offsetCase in GetAssignedDrawingOffsetCases(offsetGroup.ID))
            {
                offsetGroup.DrawingOffsetCases.Add(offsetCase);
            }
        }

        /// <summary>
        /// An ID of -1 inserts a new group row and writes the generated ID back onto groupToSave.
        /// Any other ID updates the name, then deletes the group's offsets, cases and flattened
        /// DrawingOffsets rows. Every offset and case is then inserted again, so child IDs are
        /// replaced on each save. Example: 2 cases and 3 offsets, one with a negative type ID,
        /// write 3 offset rows, 2 case rows and 2 × 2 = 4 DrawingOffsets rows.
        /// </summary>
        public void SaveDrawingOffsetGroup(ADrawingOffsetGroup groupToSave)
        {
            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();

                // Only exactly -1 counts as new. Zero or any other value goes down the update
                // path.
                if (groupToSave.ID == -1)
                {
                    // if -1 it's a new group
                    string queryString = "INSERT INTO DrawingOffsetGroups (Name, GroupTypeID) OUTPUT INSERTED.ID VALUES (@name, @groupTypeID) ";
                    using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                    {
                        command.Parameters.AddWithValue("@name", groupToSave.Name);
                        command.Parameters.AddWithValue("@groupTypeID", groupToSave.GroupType.ID);
                        // OUTPUT INSERTED.ID returns the new identity as a one-value result, and
                        // the cast needs it to be an int. The ID is set before the children are
                        // inserted, so they get the new GroupID.
                        groupToSave.ID = (int)command.ExecuteScalar();
                    }
                }
                else
                {
                    // otherwise it's an existing group (update)
                    string updateQueryString = "UPDATE DrawingOffsetGroups SET Name = @name WHERE ID = @id";
                    // Only Name is updated. GroupType is written on insert and stays unchanged for
                    // existing groups.
                    using (SqlCommand updateCommand = new SqlCommand(updateQueryString, ppConnection))
                    {
                        updateCommand.Parameters.AddWithValue("@name", groupToSave.Name);
                        updateCommand.Parameters.AddWithValue("@id", groupToSave.ID);
                        updateCommand.ExecuteNonQuery();
                    }

                    // delete the existing offsets
                    string deleteQueryString = "DELETE FROM DrawingOffsetGroupOffsets WHERE GroupID = @id";
                    // The child rows are removed so that the inserts below replace the stored set
                    // rather than adding to it.
                    using (SqlCommand deleteCommand = new SqlCommand(deleteQueryString, ppConnection))
                    {
                        deleteCommand.Parameters.AddWithValue("@id", groupToSave.ID);
                        deleteCommand.ExecuteNonQuery();
                    }

                    // delete the existing cases
                     string deleteCaseQueryString = "DELETE FROM DrawingOffsetGroupCases WHERE GroupID = @id";
                     using (SqlCommand deleteCaseCommand = new SqlCommand(deleteCaseQueryString, ppConnection))
                     {
                         deleteCaseCommand.Parameters.AddWithValue("@id", groupToSave.ID);
                         deleteCaseCommand.ExecuteNonQuery();
                     }


                    // we need to delete the existing edge mullion offsets
                    string deleteEdgeQueryString = "DELETE FROM DrawingOffsets WHERE GroupID = @id";
                    // DrawingOffsets holds the flattened case-by-offset rows written at the end of
                    // this method. They are dropped here and rebuilt from the current collections.
                    using (SqlCommand deleteEdgeCommand = new SqlCommand(deleteEdgeQueryString, ppConnection))
                    {
                        deleteEdgeCommand.Parameters.AddWithValue("@id", groupToSave.ID);
                        deleteEdgeCommand.ExecuteNonQuery();
                    }
                }

                // now insert drawing offsets
                foreach (ADrawingOffset drawingOffset in groupToSave.DrawingOffsets)
                {
                    // The insert returns the new row ID through OUTPUT INSERTED.ID, and that ID is
                    // written back onto the offset.
                    string queryString = "INSERT INTO DrawingOffsetGroupOffsets (OffsetTypeID, GroupID, Value) OUTPUT INSERTED.ID VALUES (@offsetTypeID, @groupID, @value)";
                    using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                    {
                        command.Parameters.AddWithValue("@offsetTypeID", drawingOffset.OffsetType.ID);
                        command.Parameters.AddWithValue("@groupID", groupToSave.ID);
                        // The float is widened to double so the parameter matches the SQL float
                        // column that GetAssignedDrawingOffsets reads with GetDouble.
                        command.Parameters.AddWithValue("@value", (double)drawingOffset.Value);
                        drawingOffset.ID = (int)command.ExecuteScalar(); 
                    }
                }

                // now insert drawing offsets cases
                foreach (DrawingOffsetCase offsetCase in groupToSave.DrawingOffsetCases)
                {
                    string queryString = "INSERT INTO DrawingOffsetGroupCases (GroupID, SeriesID, ProductTypeID, ShapeID, " +
                        "BaseProductTypeID, ProductConfigurationID) " +
                        " OUTPUT INSERTED.ID VALUES (@groupID, @seriesID, @productTypeID, @shapeID, @baseProductTypeID, @productConfigurationID)";

                    using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                    {
                        command.Parameters.AddWithValue("@groupID", groupToSave.ID);
                        command.Parameters.AddWithValue("@seriesID", offsetCase.SeriesID);
                        // ProductType, Shape, BaseProductType and ProductConfiguration are stored
                        // as int IDs through Convert.ToInt32.
                        command.Parameters.AddWithValue("@productTypeID", Convert.ToInt32(offsetCase.ProductType));
                        command.Parameters.AddWithValue("@shapeID", Convert.ToInt32(offsetCase.Shape));
                        command.Parameters.AddWithValue("@baseProductTypeID", Convert.ToInt32(offsetCase.BaseProductType));
                        command.Parameters.AddWithValue("@productConfigurationID", Convert.ToInt32(offsetCase.ProductConfiguration));

                        // The generated case ID is written back onto the case object, replacing
                        // any ID it held before the save.
                        offsetCase.ID = (int)command.ExecuteScalar();
                    }
                }

                // do the old style edge offsets
                foreach (DrawingOffsetCase offsetCase in groupToSave.DrawingOffsetCases)
                {
                    // This nested loop writes one row for each pairing of a case with an offset.
                    // With no cases or no offsets, nothing is written.
                    foreach (ADrawingOffset drawingOffset in groupToSave.DrawingOffsets)
                    {
                        // Offsets with a negative type ID are kept in DrawingOffsetGroupOffsets
                        // but get no flattened row.
                        if (drawingOffset.OffsetType.ID >= 0)
                        {
                            // Each flattened row copies the case's series, shape and product
                            // columns next to the offset type and value, and is tagged with
                            // GroupID so the update and delete paths can remove it.
                            string queryString = "INSERT INTO DrawingOffsets (" +
                                "SeriesID, ShapeID, ProductTypeID, BaseProductTypeID, ProductConfigurationID, " +
                                "OffsetTypeID, OffsetValue, GroupID) " +
                                "VALUES (@seriesID, @shapeID, @productTypeID, @baseProductTypeID, @productConfigurationID, @offsetTypeID, @offsetValue, @groupID)";

                            using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                            {
                                command.Parameters.AddWithValue("@seriesID", offsetCase.SeriesID);
                                command.Parameters.AddWithValue("@shapeID", Convert.ToInt32(offsetCase.Shape));
                                command.Parameters.AddWithValue("@productTypeID", Convert.ToInt32(offsetCase.ProductType));
                                command.Parameters.AddWithValue("@baseProductTypeID", Convert.ToInt32(offsetCase.BaseProductType));
                                command.Parameters.AddWithValue("@productConfigurationID", Convert.ToInt32(offsetCase.ProductConfiguration));
                                command.Parameters.AddWithValue("@offsetTypeID", drawingOffset.OffsetType.ID);
                                command.Parameters.AddWithValue("@offsetValue", (double)drawingOffset.Value);
                                command.Parameters.AddWithValue("@groupID", groupToSave.ID);

                                command.ExecuteNonQuery();
                            }
                        }
                    }
                }
            }
        }

        public void DeleteDrawingOffsetGroup(int groupID)
        {
            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                string queryString = "DELETE FROM DrawingOffsetGroupCases WHERE GroupID = @groupID; " +
                    "DELETE FROM DrawingOffsetGroupOffsets WHERE GroupID = @groupID; " +
                    "DELETE FROM DrawingOffsetGroups WHERE ID = @groupID; " +
                    "DELETE FROM DrawingOffsets WHERE GroupID = @groupID ";

                using (SqlCommand command = new SqlCommand(queryString, ppConnection))
                {
                    command.Parameters.AddWithValue("@groupID", groupID);
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// This is a helper function to support the UI drop down fields to select the different NFRC column values. 
        /// It returns a list of possible values for a given column.
        /// </summary>
        /// <param name="NFRCColumn">The enumerated value of the NFRC column to retrieve values for</param>
        public List<NFRCConfigurationValue> GetNFRCConfigurationValues(NFRCFields NFRCColumn)
        {            
            // The dynamic-ratings flag is only read after the value query, and it decides whether
            // the two special entries are appended at the end.
            bool useDynamicNFRCRatings = false;
            List<NFRCConfigurationValue> nfrcValues = new List<NFRCConfigurationValue>();

            using (SqlConnection ppConnection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                ppConnection.Open();
                
                // Convert the enum value to string so we can use that as the table name. The table naming convention is forced and always follows that pattern
                string strNFRCField = NFRCColumn.ToString();

                // Check to see if this NFRCFields is a decimal field (only SHGC for now). We need to know data type to be able to query appropriately
                bool isDecimalField = NFRCConfigurationValue.FieldIsDecimalField(NFRCColumn);

                // This fixes a very ugly case where the column name has a trailing number because it's part of a multi-column grouping (CSG_TB_FRAME_COMPONENT for example).
                // The trailing number would mess up the table name so we can handle it by parsing off just the base column name (derived groups become "CSG_TB_FRAME_COMPONENT1" and "CSG_TB_FRAME_COMPONENT2", for example).
                string columnName = strNFRCField;
                // When the enum name ends in a digit and does not start with ExtraCode, every
                // digit in the name is dropped, not only the trailing ones. For example,
                // CSG_TB_FRAME_COMPONENT2 becomes CSG_TB_FRAME_COMPONENT, so the query reads
                // NFRCRatingsUniqueCSG_TB_FRAME_COMPONENT.
                if (!strNFRCField.StartsWith("ExtraCode") && char.IsDigit(strNFRCField[strNFRCField.Length - 1]))
                {
                    string tempColumnName = String.Empty;
                    foreach (char character in strNFRCField)
                    {
                        if (!char.IsDigit(character))
                        {
                            tempColumnName += character.ToString();
                        }
                    }
                    columnName = tempColumnName;
                }

                // Run the query to get available values
                using (SqlCommand sqlCommand = new SqlCommand("SELECT ID," + columnName + " FROM NFRCRatingsUnique" + columnName + " ORDER BY " + columnName + " ASC", ppConnection))
                {
                    // Column 0 of the result is the row ID and column 1 is the value, sorted in
                    // ascending order. The table and column names both come from the trimmed enum
                    // name.
                    using (SqlDataReader dataReader = sqlCommand.ExecuteReader())
                    {
                        // An empty table leaves the list empty, although the special entries may
                        // still be added below.
                        if (dataReader.HasRows)
                        {
                            while (dataReader.Read())
                            {
                                int id = Convert.ToInt32(dataReader[0]);
                                object valueResult = dataReader[1];

                                NFRCConfigurationValue value;
                                if (isDecimalField)
                                {
                                    // The direct cast needs the column to come back as a SQL
                                    // decimal. A DBNull value would throw an InvalidCastException
                                    // here.
                                    value = new NFRCConfigurationValue(NFRCColumn, id, (decimal)valueResult);
                                }
                                else
                                {
                                    // For text columns the value goes through ToString, so a
                                    // DBNull value becomes an empty string.
                                    value = new NFRCConfigurationValue(NFRCColumn, id, valueResult.ToString());
                                }
                                nfrcValues.Add(value);
                            }
                        }
                    }
                }

                bool b;
                bool c;
                bool d;
                // The flag is read on the same open connection after the value reader has been
                // disposed. The three output values are not used.
                useDynamicNFRCRatings = PKToolsDataAccess.PKToolsDataAccess.UseDynamicNFRCRatings(ppConnection, out b, out c, out d);
            }

            // If this is a dynamic rating and this column allows a null value, add an Unanswered value
            if (useDynamicNFRCRatings && NFRCConfigurationValue.FieldIsAllowNullValue(NFRCColumn))
            {
                // The null entry and then the unanswered entry go after the sorted database
                // values, so they always appear last in the list.
                nfrcValues.Add(new NFRCConfigurationValue(NFRCColumn, SpecialNFRCConfigurationValues.Null));
                nfrcValues.Add(new NFRCConfigurationValue(NFRCColumn, SpecialNFRCConfigurationValues.Unanswered));                
            }

            return nfrcValues;
        }

        /// <summary>
        /// Returns a single PKClientGrouping by ID, or returns null if none exists.
        /// </summary>
        /// <param name="groupID"></param>
        /// <returns></returns>
        public ClientInfoForRule GetPKClientGroupingByID(int groupID)
        {
            // The NOLOCK hint reads without taking shared locks, so the row may reflect
            // uncommitted changes.
            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("select GroupBackendName, GroupType from PKClientGroupings with (NOLOCK) where ID = @GroupID", conn))
                {
                    command.Parameters.AddWithValue("@GroupID", groupID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // GetString throws if GroupBackendName or GroupType is null in the
                            // matched row. IntID is taken from the argument, not from the row.
                            return new ClientInfoForRule()
                            {
                                IntID = groupID,
                                Name = reader.GetString(0),
                                ClientGroupingType = reader.GetString(1)
                            };
                        }
                    }
                }
            }

            return null;
        }


        public GenericQuestionAnswerObjectList GetAnswersForSimpleRuleQuestion(SimpleRuleQuestion ruleQuestion)
        {
            GenericQuestionAnswerObjectList answers = new GenericQuestionAnswerObjectList();
            string targetTable = null;
            string questionAnswerTable = null;
            string orderColumn = null;
            bool isDimensionAnswer = false;
            string answerIDcolumn = "AnswerID";
            string query = string.Empty;

            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = conn;

                    // Each case sets the answer table, the mapping table, the order column and the
                    // source of @questionID. The three dimension types bind DimensionID and set
                    // isDimensionAnswer. ExtensibleMullion binds ExtensibleMullQuestionID.
                    // ExtensibleMullionType binds no parameter and reads MullID and MullOrder.
                    switch (ruleQuestion.Type)
                    {
                        case SimpleRuleQuestionTypes.Window:
                            targetTable = "WindowQuestionsToAnswers";
                            questionAnswerTable = "Answers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.QuestionID);
                            break;

                        case SimpleRuleQuestionTypes.Wrap:
                            targetTable = "WrapQuestionsToAnswers";
                            questionAnswerTable = "WrappingAnswers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.QuestionID);
                            break;

                        case SimpleRuleQuestionTypes.GrilleApp:
                            targetTable = "GrilleAppQuestionToAnswer";
                            questionAnswerTable = "GrilleAppAnswer";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.QuestionID);
                            break;

                        case SimpleRuleQuestionTypes.GrillePattern:
                            targetTable = "GrillePatternQuestionToAnswer";
                            questionAnswerTable = "GrillePatternAnswer";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.QuestionID);
                            break;

                        case SimpleRuleQuestionTypes.WindowDimensions:
                            targetTable = "WindowDimensionsToDimensionAnswers";
                            questionAnswerTable = "WindowDimensionAnswers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.DimensionID);
                            isDimensionAnswer = true;
                            break;

                        case SimpleRuleQuestionTypes.Dimensions:
                            targetTable = "DimensionsToDimensionAnswers";
                            questionAnswerTable = "DimensionAnswers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.DimensionID);
                            isDimensionAnswer = true;
                            break;

                        case SimpleRuleQuestionTypes.GroupDimensions:
                            targetTable = "WindowGroupDimensionsToDimensionAnswers";
                            questionAnswerTable = "WindowGroupDimensionAnswers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.DimensionID);
                            isDimensionAnswer = true;
                            break;

                        case SimpleRuleQuestionTypes.ExtensibleMullion:
                            questionAnswerTable = "MullAnswers";
                            targetTable = "MullQuestionsToMullAnswers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.ExtensibleMullQuestionID);
                            break;

                        case SimpleRuleQuestionTypes.ExtensibleMullionType:
                            questionAnswerTable = "MullValues";
                            targetTable = null;
                            orderColumn = "MullOrder";
                            answerIDcolumn = "MullID";
                            break;

                        case SimpleRuleQuestionTypes.Layout:
                            targetTable = "LayoutQuestionsToAnswers";
                            questionAnswerTable = "LayoutAnswers";
                            orderColumn = "AnswerOrder";
                            command.Parameters.AddWithValue("@questionID", ruleQuestion.QuestionID);
                            break;

                        default:
                            // An unsupported type throws before any query runs. The connection
                            // that is already open is disposed by its using block.
                            throw new ApplicationException("The simple rule question type selected is not currently supported by the rule builder.");
                    }

                    // The aliases give every type the same result column names, so the reader
                    // below can always use AnswerID and AnswerOrder. For ExtensibleMullionType,
                    // A.MullID is returned as AnswerID.
                    query = "SELECT DISTINCT A.DisplayName, A.BackendName, A." + answerIDcolumn + " AS AnswerID, A." + orderColumn + " AS AnswerOrder FROM " + questionAnswerTable + " A ";
                    // Only ExtensibleMullionType leaves targetTable null, so its query returns
                    // every row of MullValues with no join or filter.
                    if (!string.IsNullOrWhiteSpace(targetTable))
                    {
                        // The join column is answerIDcolumn on both sides, so the mapping table
                        // must use the same ID column name as the answer table.
                        query = query + "INNER JOIN " + targetTable + " J ON J." + answerIDcolumn + " = A." + answerIDcolumn + " ";
                        if (isDimensionAnswer)
                        {
                            query = query + "WHERE J.DimensionID = @questionID";
                        }
                        else
                        {
                            query = query + "WHERE J.QuestionID = @questionID";
                        }
                    }
                    // SQL Server requires ORDER BY columns to appear in the select list when
                    // SELECT DISTINCT is used, which is why the order column is also selected
                    // above.
                    query = query + " ORDER BY A." + orderColumn;

                    command.CommandText = query;
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            GenericQuestionAnswerObject answerObject = new GenericQuestionAnswerObject();
                            answerObject.DisplayName = reader["DisplayName"].ToString();
                            answerObject.BackendName = reader["BackendName"].ToString();

                            // ExtensibleMullion answers carry int IDs and get ID = Guid.Empty.
                            // Every other type casts AnswerID to Guid and sets IntID to 0, and the
                            // cast throws if the column is not a uniqueidentifier.
                            if (ruleQuestion.Type == SimpleRuleQuestionTypes.ExtensibleMullion)
                            {
                                answerObject.IntID = (int)reader["AnswerID"];
                                answerObject.ID = Guid.Empty;
                            }
                            else
                            {
                                answerObject.ID = (Guid)reader["AnswerID"];
                                answerObject.IntID = 0;
                            }
                            answers.Add(answerObject);
                        }
                    }
                }
            }

            return answers;
        }

        /// <summary>
        /// Calls the GetDistinctClientGroupingTypes stored procedure and skips rows whose GroupType
        /// is null. The returned order is whatever the procedure returns.
        /// </summary>
        public List<string> GetDistinctClientGroupingTypes()
        {
            List<string> clientGroupingTypes = new List<string>();

            // The client grouping lookups below run against the BrabeRen connection and its
            // stored procedures, not the Paradigm Plus database. The PK versions at the end of the
            // file use Paradigm Plus.
            using (SqlConnection conn = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetDistinctClientGroupingTypes", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!Convert.IsDBNull(reader["GroupType"])) 
                            {
                                clientGroupingTypes.Add(reader["GroupType"].ToString());
                            }
                        }
                    }
                }
            }

            return clientGroupingTypes;
        }
        /// <summary>
        /// Returns the first non-null GroupType that the GetClientGroupingTypeForID procedure
        /// returns, or null when there is none.
        /// </summary>
        public string GetClientGroupingTypeForID(Guid clientGroupingID, string integrationID, string integrationID2)
        {
            string clientGroupingType = null;

            using (SqlConnection conn = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetClientGroupingTypeForID", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
                    // A null parameter value is not sent at all, so a missing integration ID is
                    // passed as DBNull.Value so that the procedure receives an explicit SQL NULL.
                    command.Parameters.AddWithValue("@IntegrationID", (integrationID == null) ? DBNull.Value : (object)integrationID);
                    command.Parameters.AddWithValue("@IntegrationID2", (integrationID2 == null) ? DBNull.Value : (object)integrationID2);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!Convert.IsDBNull(reader["GroupType"]))
                            {
                                clientGroupingType = reader["GroupType"].ToString();
                                break;
                            }
                        }
                    }
                }
            }

            return clientGroupingType;
        }

        /// <summary>
        /// This method returns a list of client groupings for a given type. It does not load the full client info type to keep the
        /// return payload small and the query speed fast
        /// </summary>
        public List<ClientInfoForRule> GetClientGroupingsForClientGroupingType(string clientGroupingType)
        {
            // Null columns in a row leave the matching ClientInfoForRule properties at their
            // defaults.
            List<ClientInfoForRule> clientGroupings = new List<ClientInfoForRule>();

            using (SqlConnection conn = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetClientGroupingsForClientGroupingType", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.AddWithValue("@ClientGroupingType", clientGroupingType);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClientInfoForRule clientInfoForRule = new ClientInfoForRule();

                            if (!Convert.IsDBNull(reader["ClientGroupingID"]))
                            {
                                clientInfoForRule.ID = (Guid)reader["ClientGroupingID"];
                            }

                            if (!Convert.IsDBNull(reader["GroupBackendName"]))
                            {
                                clientInfoForRule.Name = reader["GroupBackendName"].ToString();
                            }

                            if (!Convert.IsDBNull(reader["IntegrationID"]))
                            {
                                clientInfoForRule.IntegrationID = reader["IntegrationID"].ToString();
                            }

                            if (!Convert.IsDBNull(reader["IntegrationID2"]))
                            {
                                clientInfoForRule.IntegrationID2 = reader["IntegrationID2"].ToString();
                            }

                            // A row whose ClientGroupingID was null keeps ID at its default and is
                            // dropped. The grouping type is copied from the argument, not read
                            // from the row.
                            if (clientInfoForRule.ID != Guid.Empty)
                            {
                                clientInfoForRule.ClientGroupingType = clientGroupingType;
                                clientGroupings.Add(clientInfoForRule);
                            }
                        }
                    }
                }
            }

            return clientGroupings;
        }

        /// <summary>
        /// Calls the GetClientsForRules stored procedure and maps ClientID and ClientName onto ID
        /// and Name. Rows without a ClientID are dropped, and ClientGroupingType is never set.
        /// </summary>
        public List<ClientInfoForRule> GetClientsForRules()
        {
            List<ClientInfoForRule> clients = new List<ClientInfoForRule>();
            using (SqlConnection conn = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetClientsForRules", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClientInfoForRule clientInfoForRule = new ClientInfoForRule();

                            if (!Convert.IsDBNull(reader["ClientID"]))
                            {
                                clientInfoForRule.ID = (Guid)reader["ClientID"];
                            }

                            if (!Convert.IsDBNull(reader["ClientName"]))
                            {
                                clientInfoForRule.Name = reader["ClientName"].ToString();
                            }

                            if (!Convert.IsDBNull(reader["IntegrationID"]))
                            {
                                clientInfoForRule.IntegrationID = reader["IntegrationID"].ToString();
                            }

                            if (!Convert.IsDBNull(reader["IntegrationID2"]))
                            {
                                clientInfoForRule.IntegrationID2 = reader["IntegrationID2"].ToString();
                            }

                            if (clientInfoForRule.ID != Guid.Empty)
                            {
                                clients.Add(clientInfoForRule);
                            }
                        }
                    }
                }
            }

            return clients;
        }

        /// <summary>
        /// Returns the list of ClientGrouping Types configured in Paradigm Plus
        /// </summary>
        public List<string> GetDistinctPKClientGroupingTypes()
        {
            // The query returns distinct types sorted by GroupType. GetString throws if a
            // GroupType is null.
            List<string> clientGroupingTypes = new List<string>();

            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("select distinct GroupType from PKClientGroupings order by GroupType", conn))
                {  
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            clientGroupingTypes.Add(reader.GetString(0));                            
                        }
                    }
                }
            }

            return clientGroupingTypes;
        }

        /// <summary>
        /// Returns the list of ClientGroupings of the given type configured in Paradigm Plus
        /// </summary>
        public List<ClientInfoForRule> GetPKClientGroupingsForClientGroupingType(string clientGroupingType)
        {
            List<ClientInfoForRule> clientGroupingTypes = new List<ClientInfoForRule>();

            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                conn.Open();

                // There is no ORDER BY, so the groupings come back in whatever order the server
                // returns them. GetString throws on a null GroupBackendName.
                using (SqlCommand command = new SqlCommand("select ID, GroupBackendName from PKClientGroupings where GroupType = @GroupType", conn))
                {
                    command.Parameters.AddWithValue("@GroupType", clientGroupingType);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClientInfoForRule clientGroupingItem = new ClientInfoForRule();
                            // The ID column is read as an int, whereas the BrabeRen groupings
                            // use Guid IDs. That is why the result is stored in IntID and ID is
                            // left at its default.
                            clientGroupingItem.IntID = reader.GetInt32(0);
                            clientGroupingItem.Name = reader.GetString(1);
                            // The type is copied from the argument, so every item in the list
                            // carries the same ClientGroupingType.
                            clientGroupingItem.ClientGroupingType = clientGroupingType;
                            clientGroupingTypes.Add(clientGroupingItem);
                        }
                    }
                }
            }

            return clientGroupingTypes;
        }
    }
}
