/*
 * Data access for the editor that saves and deletes attribute and pricing groups, loads and writes
 * back each group's record rows, and reads lookup support data from SQL Server. Every method opens
 * its own SqlConnection from m_sPPlusConnectionString and disposes it before returning, so the
 * connection string is the only state they share. The PricingType value picks the group table and
 * record tables for each call. GetAttributeRecords loads a group's rows, or only the table schema
 * when the group id is not positive, and UpdateAttributeRecords later writes the edited DataTable
 * back. Both build their SELECT through GetAttributeRecordQuery, so the adapter's generated
 * commands match the columns the editor was given.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Inserts the group when GroupId is not positive and updates it otherwise, then writes the
        /// database's group id back into groupToSave. A null group is ignored and nothing is run.
        /// </summary>
        public void SaveAttributeGroup(AttributesGroup groupToSave)
        {
            if (groupToSave != null)
            {
                string tableName = null;
                // Only the two attribute-style group tables have an AttributesFormat column, so
                // this flag decides whether that column appears in the SQL text.
                bool usesAttributesNFormat = false;
                // Maps the group type to its group table; any type not listed throws before a
                // connection is opened.
                switch (groupToSave.GroupType)
                {
                    case PricingType.PricingAttribute:
                        tableName = "AttrPricingGroup";
                        usesAttributesNFormat = true;
                        break;
                    case PricingType.PricingDimension:
                        tableName = "DimPricingGroup";
                        break;
                    case PricingType.PricingNonDimension:
                        tableName = "NonDimPricingGroup";
                        break;
                    case PricingType.Attribute:
                        tableName = "AttributesGroup";
                        usesAttributesNFormat = true;
                        break;
                    case PricingType.DimAttrPricing:
                        tableName = "DimAttrPricingGroup";
                        break;
                    default:
                        throw new Exception(String.Format("Unsupported attribute type {0}", groupToSave.GroupType.ToString()));
                }

                // build the update / insert query
                string query = string.Empty;

                // A positive id means the row already exists; zero or a negative id is treated as
                // a new group.
                if (groupToSave.GroupId > 0)
                {
                    // update
                    query = string.Format("UPDATE {0} SET Name = @name, TableType = @tableType ", tableName);
                    if (usesAttributesNFormat)
                    {
                        query += ", AttributesFormat = @attributesFormat ";
                    }

                    // SELECT @groupId makes the UPDATE batch return the existing id, so the single
                    // ExecuteScalar call below works for both update and insert.
                    query += "WHERE GroupID = @groupId; SELECT @groupId";
                }
                else
                {
                    // insert
                    query = string.Format("INSERT INTO {0} (Name, TableType", tableName);
                    if (usesAttributesNFormat)
                    {
                        query += ", AttributesFormat ";
                    }
                    // OUTPUT INSERTED.GroupID returns the identity the database assigned, so the
                    // insert batch also yields one scalar value.
                    query += ") OUTPUT INSERTED.GroupID VALUES (@name, @tableType ";
                    if (usesAttributesNFormat)
                    {
                        query += ", @attributesFormat ";
                    }
                    query += ")";
                }

                // now run the query
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand(query, conn))
                    {
                        cmd.Parameters.AddWithValue("@name", groupToSave.Name);
                        // A null TableType is sent as DBNull.Value, so the column is stored as SQL
                        // NULL.
                        if (groupToSave.TableType == null)
                        {
                            cmd.Parameters.AddWithValue("@tableType", DBNull.Value);
                        }
                        else
                        {
                            cmd.Parameters.AddWithValue("@tableType", groupToSave.TableType);
                        }
                        // This parameter is added for every group type, even when the SQL text
                        // does not reference @attributesFormat; the enum is sent as its int value.
                        cmd.Parameters.AddWithValue("@attributesFormat", (int) groupToSave.AttributeFormat);
                        // For an insert this carries the non-positive id, which the INSERT text
                        // never uses.
                        cmd.Parameters.AddWithValue("@groupId", groupToSave.GroupId);
                        // The scalar is cast straight to int, so the returned GroupID must be an
                        // int; after an insert groupToSave holds its new id.
                        groupToSave.GroupId = (int) cmd.ExecuteScalar();
                    }
                }
            }
        }

        // Delete a group and all it's records
        public void DeleteAttributeGroup(PricingType tableType, int groupId)
        {
            // The statements are joined into one batch that removes the group row and then its
            // record rows in every record table of that type. For example, PricingAttribute clears
            // AttrPricingGroup, AttrPricing and AttrPricingN.
            string query = string.Empty;
            // An unlisted type leaves the query empty, and the guard below then skips the database
            // entirely.
            switch (tableType)
            {
                case PricingType.PricingAttribute:
                    query = "DELETE FROM AttrPricingGroup WHERE GroupID = @groupId ";
                    query += "DELETE FROM AttrPricing WHERE GroupID = @groupId ";
                    query += "DELETE FROM AttrPricingN WHERE GroupID = @groupId";
                    break;
                case PricingType.PricingDimension:
                    query = "DELETE FROM DimPricingGroup WHERE GroupID = @groupId ";
                    query += "DELETE FROM dimpricing WHERE GroupID = @groupId";
                    break;
                case PricingType.PricingNonDimension:
                    query = "DELETE FROM NonDimPricingGroup WHERE GroupID = @groupId ";
                    query += "DELETE FROM nondimpricing WHERE GroupID = @groupId";
                    break;
                case PricingType.Attribute:
                    query = "DELETE FROM AttributesGroup WHERE GroupID = @groupId ";
                    query += "DELETE FROM Attributes WHERE GroupID = @groupId ";
                    query += "DELETE FROM AttributesN WHERE GroupID = @groupId";
                    break;
                case PricingType.DimAttrPricing:
                    query = "DELETE FROM DimAttrPricingGroup WHERE GroupID = @groupId ";
                    query += "DELETE FROM DimAttrPricing WHERE GroupID = @groupId";
                    break;
            }

            if (!string.IsNullOrWhiteSpace(query))
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand(query, conn))
                    {
                        // One @groupId parameter serves every DELETE statement in the batch.
                        cmd.Parameters.AddWithValue("@groupId", groupId);
                        cmd.ExecuteNonQuery();
                    }
                }
            }

        }

        /// <summary>
        /// Returns the group's record rows as a DataTable named after the source table, or a table
        /// with columns but no rows when groupId is not positive. Null is returned only when the
        /// fill produced no table.
        /// </summary>
        public DataTable GetAttributeRecords(PricingType tableType, int groupId, AttributesTableFormat attributesTableFormat)
        {
            DataSet outputDataSet = new DataSet();

            string tableName;
            // groupId > 0 decides between the filtered, ordered query and the schema-only WHERE
            // 1=0 query, so passing 0 gives an empty editable table for a new group.
            string sqlQuery = GetAttributeRecordQuery(tableType, groupId > 0, attributesTableFormat, out tableName);

            if (!string.IsNullOrWhiteSpace(sqlQuery))
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand(sqlQuery, conn))
                    {
                        // The parameter is added even for the schema-only query, which does not
                        // reference it.
                        cmd.Parameters.AddWithValue("@groupId", groupId);
                        cmd.CommandType = CommandType.Text;
                        SqlDataAdapter da = new SqlDataAdapter(cmd);

                        // required for UpdateAttributeRecords below
                        SqlCommandBuilder sqlCommandBuilder = new SqlCommandBuilder(da);

                        // Filling with tableName names the resulting DataTable after the database
                        // table, for example AttrPricing or dimpricing.
                        da.Fill(outputDataSet, tableName);
                    }
                }
            }

            // Tables[0] is the table just filled, since the DataSet was created empty in this
            // method.
            if (outputDataSet.Tables.Count > 0)
            {
                return outputDataSet.Tables[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns a query string and a value for the tableName output parameter for getting the attributes records
        /// of the given table type and format.
        /// </summary>
        /// <param name="tableType"></param>
        /// <param name="includeGroupFilter"></param>
        /// <param name="attributesTableFormat"></param>
        /// <param name="tableName">output param for the table name</param>
        /// <returns></returns>
        private string GetAttributeRecordQuery(PricingType tableType, bool includeGroupFilter, AttributesTableFormat attributesTableFormat, out string tableName)
        {
            // Builds the SELECT for a record table along with the table name. The traditional and
            // N formats of the two attribute-style types read different tables with different
            // columns, and every other type has one table.
            string sqlQuery = string.Empty;
            tableName = string.Empty;
            string orderClause = string.Empty;
            // A type not listed here leaves sqlQuery and tableName empty, and only the WHERE text
            // below gets appended.
            switch (tableType)
            {
                case PricingType.PricingAttribute:
                    // Any format other than TraditionalTable selects the N table, which has
                    // RowNumber and none of the ID, flddesc or EffectiveDate columns.
                    if (attributesTableFormat == AttributesTableFormat.TraditionalTable)
                    {
                        tableName = "AttrPricing";
                        sqlQuery = string.Format("SELECT ID, pricecode, attr1, attr2, price, flddesc, EffectiveDate, BizSegment, groupid, PriceBook, ProdGroupID FROM {0} ", tableName);
                        orderClause = "pricecode, attr1, attr2, EffectiveDate";
                    }
                    else
                    {
                        tableName = "AttrPricingN";
                        sqlQuery = string.Format("SELECT pricecode, attr1, attr2, price, groupid, RowNumber FROM {0} ", tableName);
                        orderClause = "pricecode, attr1, attr2";
                    }
                    break;
                case PricingType.PricingDimension:
                    tableName = "dimpricing";
                    sqlQuery = string.Format("SELECT ID, pricecode, width, height, price, fldDesc, EffectiveDate, BizSegment, groupid, PriceBook, ProdGroupID, TotalWidthAndHeight FROM {0} ", tableName);
                    orderClause = "pricecode, width, height, EffectiveDate";
                    break;
                case PricingType.PricingNonDimension:
                    tableName = "nondimpricing";
                    sqlQuery = string.Format("SELECT ID, pricecode, price, flddesc, EffectiveDate, BizSegment, groupid, PriceBook, ProdGroupID FROM {0} ", tableName);
                    orderClause = "pricecode, EffectiveDate";
                    break;
                case PricingType.Attribute:
                    if (attributesTableFormat == AttributesTableFormat.TraditionalTable)
                    {
                        tableName = "Attributes";
                        sqlQuery = string.Format("SELECT ID, attr1, attr2, attr3, attrvalue, flddesc, EffectiveDate, groupid FROM {0} ", tableName);
                        orderClause = "attr1, attr2, attr3, EffectiveDate";
                    }
                    else
                    {
                        tableName = "AttributesN";
                        sqlQuery = string.Format("SELECT groupid, RowNumber, attr1, attr2, attr3, attrvalue FROM {0} ", tableName);
                        orderClause = "attr1, attr2, attr3";
                    }
                    break;
                case PricingType.DimAttrPricing:
                    tableName = "DimAttrPricing";
                    sqlQuery = string.Format("SELECT ID, code, width, height, attrvalue, flddesc, EffectiveDate, BizSegment, groupid, PriceBook, ProdGroupID, TotalWidthAndHeight FROM {0} ", tableName);
                    orderClause = "code, width, height, EffectiveDate";
                    break;
            }

            // Callers that only need the column list pass false, as UpdateAttributeRecords does
            // when building its adapter.
            if (includeGroupFilter)
            {
                // Rows are sorted by their key columns and then EffectiveDate where present. For
                // example, dimpricing rows are ordered by pricecode, width, height and then
                // EffectiveDate.
                sqlQuery += "WHERE groupId = @groupId ORDER BY " + orderClause;
            }
            else
            {
                // The column list is still sent, so the reader and SqlCommandBuilder get full
                // metadata without transferring any rows.
                sqlQuery += "WHERE 1=0"; // we want to return only the schema of the table
            }

            return sqlQuery;
        }

        /// <summary>
        /// Writes the edited DataTable back for one group and returns the sum of rows affected by
        /// the pre-delete and by the adapter's insert, update and delete commands. Before saving,
        /// it normalises the rows: it stamps the group id, fills missing RowNumbers, recomputes
        /// TotalWidthAndHeight and replaces null key strings, and only then runs the adapter.
        /// </summary>
        public int UpdateAttributeRecords(DataTable attributeRecords, int groupId, PricingType tableType, AttributesTableFormat attributesTableFormat)
        {
            // Counts the rows removed by the pre-delete plus the rows returned by each adapter
            // Update call, so it can exceed the number of rows in the table.
            int recordsUpdated = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // First delete all the records in the table. Cannot do an update since the user might have deleted some records. Of 
                // course, for the regular attribute tables we could work out which rows were deleted but it is easier to consistently
                // do DELETE/INSERT for both formats of attribute tables. Pricing tables have always been DELETE/INSERT.
                string deleteQuery = string.Empty;
                // Only the two attribute-style types run a pre-delete here; the other types go
                // straight to the adapter with no delete.
                if (tableType == PricingType.Attribute)
                {
                    if (attributesTableFormat == AttributesTableFormat.TraditionalTable)
                    {
                        deleteQuery = "DELETE FROM AttributesN WHERE GroupId = @groupId";
                    }
                    else
                    {
                        deleteQuery = "DELETE FROM Attributes WHERE GroupId = @groupId";
                    }
                }
                else if (tableType == PricingType.PricingAttribute)
                {
                    if (attributesTableFormat == AttributesTableFormat.TraditionalTable)
                    {
                        deleteQuery = "DELETE FROM AttrPricingN WHERE GroupId = @groupId";
                    }
                    else
                    {
                        deleteQuery = "DELETE FROM AttrPricing WHERE GroupId = @groupId";
                    }
                }

                // The pre-delete runs on the same open connection as the later adapter commands.
                if (!string.IsNullOrWhiteSpace(deleteQuery))
                {
                    using (SqlCommand deleteCmd = new SqlCommand(deleteQuery, conn))
                    {
                        deleteCmd.Parameters.AddWithValue("@groupId", groupId);
                        // Rows removed here are added into the returned count.
                        recordsUpdated += deleteCmd.ExecuteNonQuery();
                    }
                }

                // insert / update

                if (attributeRecords != null)
                {
                    // This is very important - we must go through and update our records manually as the data in this data table
                    // might have been changed by the user and wouldn't have the correct group ID assigned
                    int ordinalForGroupId = attributeRecords.Columns["groupid"].Ordinal;
                    // Deleted and Detached rows are skipped because reading their current values
                    // would throw; the same state filter is used in each loop below.
                    foreach (DataRow r in attributeRecords.Rows)
                    {
                        if (r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified || r.RowState == DataRowState.Unchanged)
                        {
                            var groupIdInRecord = r[ordinalForGroupId];
                            // The id is overwritten only when it is missing or different, so rows
                            // that already carry groupId are left as they are.
                            if (groupIdInRecord == null || groupIdInRecord == DBNull.Value || Convert.ToInt32(groupIdInRecord) != groupId)
                            {
                                r[ordinalForGroupId] = groupId;
                            }
                        }
                    }

                    // In the older non-pricing version of an N attribute table, the user enters only three attrX-value columns. 
                    // This is... not great from a performance perspective, but to avoid losing any user data we assign new rowNumbers.
                    // To avoid changing this for an prior code being unaware of this or for the case where RowNumber was already 
                    // manually assigned, we only do this for the N tables that are new in parent-child Paradigm.
                    if (attributesTableFormat == AttributesTableFormat.FixedColumnName && (tableType == PricingType.PricingAttribute || tableType == PricingType.Attribute))
                    {
                        // The "RowNumber" column must exist in the table, or the Columns indexer
                        // returns null and reading Ordinal throws; the same holds for the other
                        // column lookups below.
                        int ordinalForRowNumber = attributeRecords.Columns["RowNumber"].Ordinal;

                        // first find all the exist row numbers so we don't duplicate them
                        HashSet<int> existingRowNumbers = new HashSet<int>();
                        // The first pass collects every RowNumber already in use so that the
                        // numbers handed out below never collide with them.
                        foreach (DataRow r in attributeRecords.Rows)
                        {
                            if (r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified || r.RowState == DataRowState.Unchanged)
                            {
                                var rowNumberInRecord = r[ordinalForRowNumber];
                                if (rowNumberInRecord != null && rowNumberInRecord != DBNull.Value)
                                {
                                    existingRowNumbers.Add(Convert.ToInt32(rowNumberInRecord));
                                }
                            }
                        }

                        // The second pass hands the smallest unused numbers, in row order, to rows
                        // with no RowNumber. For example, with existing numbers {1, 3} and two
                        // empty rows, the first gets 2 and the second gets 4.
                        int rowNumber = 1;
                        foreach (DataRow r in attributeRecords.Rows)
                        {
                            if (r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified || r.RowState == DataRowState.Unchanged)
                            {
                                var rowNumberInRecord = r[ordinalForRowNumber];
                                if (rowNumberInRecord == null || rowNumberInRecord == DBNull.Value)
                                {
                                    // HashSet.Add returns false for a number already taken, so
                                    // this loop skips ahead; because the chosen number is also
                                    // added, the next empty row cannot receive it.
                                    while (!existingRowNumbers.Add(rowNumber))
                                    {
                                        rowNumber++;
                                    }

                                    r[ordinalForRowNumber] = rowNumber;
                                }
                            }
                        }
                    }

                    // For dimension tables, range lookups, we need to calc 'TotalWidthAndHeight' as it won't
                    // be calculated in the editor after the user's modifications. Note that this isn't great because it
                    // leaves us with yet another variant range lookup behavior where dimension pricing is different from
                    // dimension range pricing but that is due to a relatively poor table design on the product side and 
                    // unfortunately we must delay a cleanup here for a bigger product design overhaul.
                    if (tableType == PricingType.PricingDimension || tableType == PricingType.DimAttrPricing)
                    {
                        // This block needs width, height and TotalWidthAndHeight columns; the
                        // dimpricing and DimAttrPricing queries both select them.
                        int ordinalForTotalWidthAndHeight = attributeRecords.Columns["TotalWidthAndHeight"].Ordinal;
                        int ordinalForWidth = attributeRecords.Columns["width"].Ordinal;
                        int ordinalForHeight = attributeRecords.Columns["height"].Ordinal;
                        foreach (DataRow r in attributeRecords.Rows)
                        {
                            if (r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified || r.RowState == DataRowState.Unchanged)
                            {
                                double total = Convert.ToDouble(r[ordinalForWidth]) + Convert.ToDouble(r[ordinalForHeight]);
                                var totalInExistingRecord = r[ordinalForTotalWidthAndHeight];
                                // The total is written only when it is missing or differs from the
                                // sum, so a correct value leaves the row untouched.
                                if (totalInExistingRecord == null || totalInExistingRecord == DBNull.Value || Convert.ToDouble(totalInExistingRecord) != total)
                                {
                                    r[ordinalForTotalWidthAndHeight] = total;
                                }
                            }
                        }
                    }

                    // Collects the ordinals of the key and value text columns present in this
                    // table; the set varies by type, for example the attribute tables have no
                    // pricecode.
                    List<int> ordinalsOfStringColumns = new List<int>();
                    foreach (DataColumn dc in attributeRecords.Columns)
                    {
                        string colName = dc.ColumnName;
                        if (colName == "pricecode" || colName == "code" || colName == "attr1" || colName == "attr2" ||
                            colName == "attr3" || colName == "attrvalue")
                        {
                            ordinalsOfStringColumns.Add(dc.Ordinal);
                        }
                    }
                    // In each live row, null values in those columns are replaced with an empty
                    // string before saving.
                    if (ordinalsOfStringColumns.Count > 0)
                    {
                        foreach (DataRow r in attributeRecords.Rows)
                        {
                            if (r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified || r.RowState == DataRowState.Unchanged)
                            {
                                foreach (int ordinal in ordinalsOfStringColumns)
                                {
                                    var value = r[ordinal];
                                    if (value == null || value == DBNull.Value)
                                    {
                                        r[ordinal] = string.Empty;
                                    }
                                }
                            }
                        }
                    }

                    // Next, insert rows back into the database as appropriate. We specify the columns to add instead of doing a * though
                    // since the attribute table stores some other columns not meant to be visible to the user.
                    string tableName = string.Empty;

                    // The adapter's SELECT is the schema-only query, so SqlCommandBuilder derives
                    // INSERT, UPDATE and DELETE commands for exactly the columns the editor works
                    // with.
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // tableName is filled by this call but is not read later in this method.
                        cmd.CommandText = GetAttributeRecordQuery(tableType, false, attributesTableFormat, out tableName);

                        using (SqlDataAdapter pagAdapter = new SqlDataAdapter(cmd))
                        {
                            using (SqlCommandBuilder sqlCommandBuilder = new SqlCommandBuilder(pagAdapter))
                            {
                                // if we don't have this set to ignore, we will get a bad schema error ("Update requires a valid UpdateCommand...") 
                                // when we go to update (actually insert, in this case) the new rows that don't correspond to an existing schema.
                                pagAdapter.MissingSchemaAction = MissingSchemaAction.Ignore;

                                // we must process deleted records first.
                                DataRow[] deletedRows = attributeRecords.Select(null, null, DataViewRowState.Deleted);
                                // Deleted rows are sent on their own first; each successful update
                                // accepts its rows, so the full-table update that follows does not
                                // send them again.
                                if (deletedRows != null && deletedRows.Length > 0)
                                {
                                    recordsUpdated += pagAdapter.Update(deletedRows);
                                }

                                // fine, do the update
                                recordsUpdated += pagAdapter.Update(attributeRecords);
                            }
                        }
                    }
                }
            }

            // Unchanged rows produce no command in DataAdapter.Update, so the returned count
            // reflects only rows that were actually written or deleted.
            return recordsUpdated;
        }

        /// <summary>
        /// Reads the business segments that are not marked deleted, treating a NULL Deleted flag as
        /// not deleted.
        /// </summary>
        public BusinessSegmentList GetBusinessSegments()
        {
            BusinessSegmentList segmentList = new BusinessSegmentList();
            string cmdText = "SELECT ID, Name, Code FROM BusinessSegments WHERE (Deleted IS NULL OR deleted = 0)";
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(cmdText, conn))
                {
                    cmd.CommandType = CommandType.Text;

                    using (SqlDataReader oReader = cmd.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            String strCode = "";
                            String strName = "";
                            int iTmp = 0;

                            // A row is added only when ID, Name and Code are all non-null; a row
                            // with any null among them is skipped.
                            if (!Convert.IsDBNull(oReader[0]))
                            {
                                iTmp = oReader.GetSqlInt32(0).Value;
                                if (!Convert.IsDBNull(oReader[1]))
                                {
                                    strName = oReader.GetString(1);
                                    if (!Convert.IsDBNull(oReader[2]))
                                    {
                                        strCode = oReader.GetString(2);
                                        BusinessSegment item = new BusinessSegment();
                                        item.ID = iTmp;
                                        item.Name = strName;
                                        item.Code = strCode;
                                        segmentList.Add(item);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return segmentList;
        }

        /// <summary>
        /// Returns product group names keyed by ID, excluding deleted groups. Passing null returns
        /// every type.
        /// </summary>
        public Dictionary<int, string> GetProductGroups(ProductGroupTypes? productGroupType)
        {
            Dictionary<int, string> productGroups = new Dictionary<int, string>();

            string cmdText = "SELECT ID, Name FROM ProductGroups WHERE (Deleted IS NULL OR deleted = 0) ";
            if (productGroupType != null)
            {
                cmdText += "AND (type = @productGroupType ";
                // BuiltProduct also matches groups whose type is NULL, so untyped groups are
                // counted as built products.
                if (productGroupType == ProductGroupTypes.BuiltProduct)
                {
                    cmdText += "OR type IS NULL ";
                }
                cmdText += ") ";
            }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(cmdText, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    if (productGroupType != null)
                    {
                        cmd.Parameters.AddWithValue("@productGroupType", productGroupType.Value);
                    }

                    using (SqlDataReader oReader = cmd.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            string strName = "";
                            int iTmp = 0;

                            if (!Convert.IsDBNull(oReader[0]))
                            {
                                iTmp = oReader.GetSqlInt32(0).Value;
                                if (!Convert.IsDBNull(oReader[1]))
                                {
                                    strName = oReader.GetString(1);
                                    // Dictionary.Add throws on a duplicate ID, and rows with a
                                    // null ID or Name are skipped.
                                    productGroups.Add(iTmp, strName);
                                }
                            }
                        }
                    }
                }
            }

            return productGroups;
        }

        /// <summary>
        /// Deletes each record's DimAttrPricing row by its GUID and returns true only when the
        /// total rows removed equals the list count. For example, three records where one is
        /// already gone remove two rows, which gives false.
        /// </summary>
        public bool DeleteRuleLookupDimRecordList(RuleLookupDimRecordList oDimRecordList)
        {
            bool bSuccess = false;

            int iCount = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // A single command on a single open connection is reused for every record, with
                // only the @ID parameter replaced on each pass.
                SqlCommand oCmd = new SqlCommand("DELETE FROM DimAttrPricing WHERE ID = @ID", conn);
                oCmd.CommandType = CommandType.Text;
                foreach (RuleLookupDimRecord dimRecord in oDimRecordList)
                {
                    oCmd.Parameters.Clear();
                    oCmd.Parameters.AddWithValue("@ID", dimRecord.GUID);

                    SqlDataReader oReader = oCmd.ExecuteReader();
                    iCount += oReader.RecordsAffected;
                    oReader.Close();
                }

                // An empty list removes nothing, so the counts match at 0 and the method returns
                // true.
                bSuccess = (oDimRecordList.Count == iCount);
            }

            return bSuccess;
        }

        /// <summary>
        /// Checks whether no other lookup table of the same kind already uses the given name. The
        /// table that is searched depends on the use type.
        /// </summary>
        public bool IsRuleLookupNameAvailable(int lookupTableId, RuleLookupUseTypes useType, string name, int priceBookId)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // ID <> @ID excludes the table being edited, so keeping its own name still
                    // counts as available.
                    if (useType == RuleLookupUseTypes.DrawingParameter)
                    {
                        cmd.CommandText = "SELECT 1 FROM DrawingParameterLookupTables WHERE Name = @Name AND ID <> @ID";
                    }
                    else if (useType == RuleLookupUseTypes.PartPricing)
                    {
                        // Part pricing names only need to be unique within one price book.
                        cmd.CommandText = "SELECT 1 FROM PricingLookupsIdentityID WHERE Name = @Name AND ID <> @ID AND PriceBookID = @PriceBookID";
                        cmd.Parameters.AddWithValue("@PriceBookID", priceBookId);
                    }
                    else if (useType == RuleLookupUseTypes.BOM)
                    {
                        cmd.CommandText = "SELECT 1 FROM BOM_LookupTables WHERE blt_Name = @Name AND blt_ID <> @ID";
                    }
                    else
                    {
                        cmd.CommandText = "SELECT 1 FROM RuleLookupTables WHERE Name = @Name AND ID <> @ID AND UseType = @UseType";
                    }
                    cmd.Parameters.AddWithValue("@Name", name);
                    cmd.Parameters.AddWithValue("@ID", lookupTableId);
                    // @UseType is added for every query but only the RuleLookupTables query
                    // references it; it is sent as the enum's int value.
                    cmd.Parameters.AddWithValue("@UseType", (int) useType);

                    // result will be DBNull.Value if no record exists
                    object result = cmd.ExecuteScalar();
                    // ExecuteScalar returns null when no row matches, and both null and DBNull are
                    // treated as "name is free".
                    return (result == null || result == DBNull.Value); 
                }
            }
        }

        /// <summary>
        /// Returns the answer choices for a rule question as a DataTable. The query or stored
        /// procedure is chosen by question type, and an unsupported type throws
        /// NotImplementedException before any connection is opened.
        /// </summary>
        public DataTable GetRuleLookupQuestionColumn(SimpleRuleQuestion question)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // Each text query aliases its columns to DisplayName, BackendName and
                    // AnswerOrder, so those results share one column shape.
                    switch (question.Type)
                    {
                        // window questions
                        case SimpleRuleQuestionTypes.Window:
                            cmd.CommandText = "GetRuleLookupWindowQuestionColumn";
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@QuestionID", question.QuestionID);
                            break;
                        // wrapping
                        case SimpleRuleQuestionTypes.Wrapping:
                            cmd.CommandText = "GetRuleLookupWrappingQuestionColumn";
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@QuestionID", question.QuestionID);
                            break;
                        // grille
                        case SimpleRuleQuestionTypes.WindowDecorations:
                            cmd.CommandText = "GetRuleLookupGrilleQuestionColumn";
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@QuestionID", question.QuestionID);
                            break;
                        // grille pattern
                        case SimpleRuleQuestionTypes.GrilleAsDisplay:
                            cmd.CommandText = "GetRuleLookupGrillePatternQuestionColumn";
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@QuestionID", question.QuestionID);
                            break;
                        // extensible window attribute
                        case SimpleRuleQuestionTypes.LayoutQuestion:
                            cmd.CommandText = "SELECT DISTINCT A.DisplayName, A.BackendName, A.AnswerOrder FROM LayoutAnswers A " +
                                              "INNER JOIN LayoutQuestionsToAnswers J ON J.AnswerID = A.AnswerID " +
                                              "WHERE J.QuestionID = @QuestionID ORDER BY A.AnswerOrder";
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@QuestionID", question.QuestionID);
                            break;
                        // custom window size
                        case SimpleRuleQuestionTypes.CustomWindowSizeCategory:
                            // This case takes no parameter and returns every MullValues entry,
                            // ordered by nothing, with MullOrder reported as AnswerOrder.
                            cmd.CommandText = "SELECT DISTINCT A.BackendName AS DisplayName, A.BackendName, A.MullOrder AS AnswerOrder FROM MullValues A";
                            cmd.CommandType = CommandType.Text;
                            break;
                        // extensible custom window size attribute
                        case SimpleRuleQuestionTypes.ExtensibleCustomWindowSizeCategory:
                            cmd.CommandText = "SELECT DISTINCT A.BackendName As DisplayName, A.BackendName, A.AnswerOrder FROM MullAnswers A " +
                                              "INNER JOIN MullQuestionsToMullAnswers J ON J.AnswerID = A.AnswerID " +
                                              "WHERE J.QuestionID = @QuestionID ORDER BY A.AnswerOrder";
                            // This case filters on ExtensibleMullQuestionID rather than
                            // QuestionID.
                            cmd.Parameters.AddWithValue("@QuestionID", question.ExtensibleMullQuestionID);
                            cmd.CommandType = CommandType.Text;
                            break;
                        // dimensions
                        case SimpleRuleQuestionTypes.WindowDimension:
                            cmd.CommandText = "SELECT DISTINCT A.DisplayName, A.BackendName, A.AnswerOrder FROM WindowDimensionAnswers A " +
                                              "INNER JOIN WindowDimensionsToDimensionAnswers J ON J.AnswerID = A.AnswerID " +
                                              "WHERE J.DimensionID = @QuestionID ORDER BY A.AnswerOrder";
                            cmd.CommandType = CommandType.Text;
                            // This case filters on DimensionID, which is bound under the
                            // @QuestionID parameter name.
                            cmd.Parameters.AddWithValue("@QuestionID", question.DimensionID);
                            break;
                        default:
                            throw new NotImplementedException();
                    }

                    // The connection is opened only after a command has been chosen.
                    conn.Open();
                    using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                    {
                        using (DataSet ds = new DataSet())
                        {
                            da.Fill(ds);
                            // Only the first result set is returned; any further result sets a
                            // stored procedure produces are ignored.
                            return ds.Tables[0];
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns each grille application's display name and GAI value.
        /// </summary>
        public DataTable GetRuleLookupGrilleTypeColumn()
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT DisplayName, GAI FROM GrilleApp";
                    conn.Open();
                    using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                    {
                        using (DataSet ds = new DataSet())
                        {
                            da.Fill(ds);
                            return ds.Tables[0];
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns each grille pattern's display name and GPI value.
        /// </summary>
        public DataTable GetRuleLookupGrillePatternColumn()
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT DisplayName, GPI FROM GrillePattern";
                    conn.Open();
                    using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                    {
                        using (DataSet ds = new DataSet())
                        {
                            da.Fill(ds);
                            return ds.Tables[0];
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the distinct range values of a lookup as a single string column named AttrValue.
        /// Part pricing takes its values from DimPricing prices, and every other use type takes
        /// them from the DimAttrPricing values of the lookup's group.
        /// </summary>
        public DataTable GetRuleLookupRangeLookupColumn(RuleLookup dimRangeLookup)
        {
            // This flag selects both the Limitation row filter in SQL and the bracket stripping
            // applied after the read.
            bool childDimAttrTable =
                dimRangeLookup.UseType == RuleLookupUseTypes.WindowOrDoor && dimRangeLookup.LookupType == RuleLookupTypes.VariantRangeLookup;

            List<string> rangeLookupValues = new List<string>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // Part pricing matches prices by the lookup's Name as price code, within its
                    // price book.
                    if (dimRangeLookup.UseType == RuleLookupUseTypes.PartPricing)
                    {
                        cmd.CommandText = "select distinct Price from DimPricing where PriceCode = @PriceCode and PriceBook = @PriceBookID order by Price";
                        cmd.Parameters.AddWithValue("@PriceCode", dimRangeLookup.Name);
                        cmd.Parameters.AddWithValue("@PriceBookID", dimRangeLookup.PriceBookID);

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            // Each price is narrowed to float and written with the round-trip "R"
                            // format under the invariant culture, so a price of 12.5 becomes
                            // "12.5" whatever the current culture is.
                            while (reader.Read())
                            {
                                // gotta be locale-safe, ugh, especially since this is compared with float.TryParse which likely? uses the CurrentCulture
                                // (don't really want to go back and verify that every Range Lookup logic uses InvariantCulture or CurrentCulture...)
                                rangeLookupValues.Add(((float)Convert.ToDouble(reader[0])).ToString("R", System.Globalization.CultureInfo.InvariantCulture));
                            }
                        }
                    }
                    else
                    {
                        // The values come out sorted by AttrValue, and that order is kept through
                        // the bracket stripping below.
                        cmd.CommandText = "select distinct AttrValue from DimAttrPricing where GroupID = @GroupID";
                        if (childDimAttrTable)
                            cmd.CommandText += " and fldDesc = 'Limitation'";
                        cmd.CommandText += " order by AttrValue";

                        cmd.Parameters.AddWithValue("@GroupID", dimRangeLookup.GroupID);

                        // The placeholder value that marks an empty entry depends on the use type,
                        // and matching values are left out of the results.
                        var noValueLabel =
                            dimRangeLookup.UseType == RuleLookupUseTypes.BOM
                                ? "-"
                                // NoValueNV123 is the hardcoded label for empty values
                                : "NoValueNV123";

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var value = reader.GetString(0);
                                if (value != noValueLabel)
                                    rangeLookupValues.Add(value);
                            }
                        }
                    }
                }
            }

            // Text inside square brackets, brackets included, is removed from each value, and the
            // duplicates this creates are dropped, keeping the first occurrence.
            if (childDimAttrTable)
            {
                // alas, we can't filter this out in the SQL statement so we need to handle this after the fact

                var resultsNoBrackets = new List<string>();
                foreach (string r in rangeLookupValues)
                {
                    bool inBrackets = false;
                    var builder = new StringBuilder(r.Length);

                    // For example, "Red[12]" becomes "Red"; a '[' with no closing ']' drops the
                    // rest of the value, and a stray ']' is itself dropped.
                    foreach (char c in r)
                    {
                        if (c == '[')
                        {
                            inBrackets = true;
                        }
                        else if (c == ']')
                        {
                            inBrackets = false;
                        }
                        else
                        {
                            if (!inBrackets)
                            {
                                builder.Append(c);
                            }
                        }
                    }

                    var value = builder.ToString();
                    // For example, "Red[1]" and "Red[2]" both reduce to "Red" and produce a single
                    // entry.
                    if (!resultsNoBrackets.Contains(value))
                        resultsNoBrackets.Add(value);
                }

                rangeLookupValues = resultsNoBrackets;
            }

            // convert now to a datatable... can't share w/ above cause data types

            DataTable results = new DataTable();
            // Note that all types are always as strings for this type
            results.Columns.Add("AttrValue", typeof(string));

            // Every value becomes one row; an empty list gives a table with the column but no
            // rows.
            foreach (string range in rangeLookupValues)
            {
                results.Rows.Add(new object[] {range});
            }

            // The column is always typed as string, so prices come back as their text form.
            return results;
        }

        /// <summary>
        /// Gets the notes for a given lookup table's Id and useType from the database. Can return String.Empty.
        /// </summary>
        /// <param name="useType">The use type of the lookup table.</param>
        /// <param name="lookupId">The Id of the lookup table.</param>
        public string GetNotesForLookupTable(RuleLookupUseTypes useType, int lookupId)
        {
            // NoUse returns the empty string without a query, as does a lookup whose notes are
            // NULL or that has no row.
            string notes = String.Empty;

            // Every use type except NoUse must be listed in the switch, or the method throws
            // NotImplementedException.
            if (useType != RuleLookupUseTypes.NoUse)
            {
                string sqlQuery;
                // get the notes from the database based on the use type
                switch (useType)
                {
                    // drawing parameters
                    case RuleLookupUseTypes.DrawingParameter:
                        // grouping table that has notes is the drawing parameter's attribute group
                        sqlQuery = "select g.TableNotes from DrawingParameterLookupTables t inner join AttributesGroup g on t.GroupID = g.GroupID where t.ID = @LookupTableID";
                        // Drawing parameter notes are stored on the attribute group the lookup
                        // table points to, not on the lookup table itself.
                        break;
                    case RuleLookupUseTypes.PartPricing:
                        sqlQuery = "select t.TableNotes from PricingLookupsIdentityID t where t.ID = @LookupTableID";
                        break;
                    case RuleLookupUseTypes.BOM:
                        sqlQuery = "select t.TableNotes from BOM_LookupTables t where t.blt_ID = @LookupTableID";
                        break;
                    case RuleLookupUseTypes.SimpleStandardPart:
                    case RuleLookupUseTypes.CompoundStandardPart:
                    case RuleLookupUseTypes.WindowOrDoor:
                    case RuleLookupUseTypes.CustomWindowSizeCategory:
                    case RuleLookupUseTypes.CloseOutPrice:
                        // These use types all share RuleLookupTables, which is keyed by ID alone
                        // here.
                        sqlQuery = "select t.TableNotes from RuleLookupTables t where t.ID = @LookupTableID";
                        break;

                    default:
                        throw new NotImplementedException();
                }

                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = sqlQuery;
                        cmd.Parameters.AddWithValue("@LookupTableID", lookupId);
                        object obj = cmd.ExecuteScalar();
                        // The cast requires TableNotes to be a string column; NULL and missing
                        // rows both leave notes empty.
                        if (obj != null && obj != DBNull.Value)
                            notes = (string)obj;
                    }
                }
            }

            // The returned value is never null.
            return notes;
        }

    }
}
