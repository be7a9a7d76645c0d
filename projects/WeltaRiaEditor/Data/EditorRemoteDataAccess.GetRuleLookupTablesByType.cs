/*
 * Loads the rule lookup tables of one use type from SQL Server and links each table to its
 * columns, custom calculation, dimensions, simple rule questions and drawing parameters.
 * GetRuleLookupTablesByType drives the work: it reads the table rows into a dictionary keyed by
 * ID, attaches the columns to their tables, runs one query each for custom calculations, questions
 * and drawing parameters, and then joins those results to tables and columns in memory by ID.
 * Every reader picks one of four SQL shapes from the use type: drawing parameter, pricing, bill of
 * materials, or the shared RuleLookupTables store. Each shape aliases its columns to common names
 * so that a single mapping loop serves all four. A lookupTableId of 0 loads every table of the
 * type, while a nonzero value narrows each query to that one table. The dimension lookup opens the
 * shared connection when it is closed, but the table query runs first and calls ExecuteReader
 * directly, so the connection must already be open on entry.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Transactions;
using System.Xml.Serialization;
using System.Text;
using System.ComponentModel;
using System.Resources;
using ZALDETIA.Legacy.WebServicesCommon.Encryption;
using ZALDETIA.Legacy.WebServicesCommon.Interfaces;
using WeltaRiaServices.DataAccess;
using WeltaRiaShared.Models;
using CommonLibrary;
using OmniObject;

namespace WeltaRiaEditor.Data
{
   public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
   {
      #region "Methods([Mostly Private])"
      /// <summary>
      /// Builds the full list for one use type, or for one table when lookupTableId is nonzero. The
      /// order is fixed: tables first, then columns, then the side data that is matched by ID.
      /// loadSubLookups only matters for a single-table request, where it decides whether range
      /// columns fetch their sub-lookup with a nested call.
      /// </summary>
      private static RuleLookupList GetRuleLookupTablesByType(SqlConnection pplusConn, RuleLookupUseTypes useType, int lookupTableId, int priceBookId, bool loadSubLookups = true)
      {
         // This dictionary is the index for the rest of the method. Columns are attached through
         // it, and when all tables are loaded, range lookups are resolved from it.
         Dictionary<int, RuleLookup> tableIdToTable = GetRuleLookupTables(pplusConn, useType, lookupTableId, priceBookId);

         RuleLookupList tables = new RuleLookupList();
         // The later steps fill the tables through the dictionary after this copy is made, so they
         // depend on the list and the dictionary referring to the same lookup objects.
         tables.AddRange(tableIdToTable.Values);
         // When no table matches, the method returns an empty list rather than null, and it runs
         // none of the column, calculation, question, parameter or dimension queries.
         if (tables.Count == 0)
            return tables;

         // This must run before the loop below, because that loop walks lookupTable.Columns to
         // link questions, range lookups and parameters.
         LoadRuleLookupTableColumns(pplusConn, useType, lookupTableId, priceBookId, tableIdToTable);
         // For drawing parameter and bill of materials types, this comes back empty without
         // querying, so no table of those types gets a CustomCalculation.
         Dictionary<int, CustomCalculation> customCalculationIdToCustomCalculation = GetCustomCalculations(pplusConn, useType, lookupTableId, priceBookId);

         Dictionary<int, SimpleRuleQuestion> sQuestionIdToSRQ = GetSimpleRuleQuestions(pplusConn, priceBookId, null, useType, lookupTableId);
         foreach (KeyValuePair<int, SimpleRuleQuestion> sQuestionIdAndSRQ in sQuestionIdToSRQ)
         {
            // Each question gets its condition type set once here, before it is shared by every
            // column that references it.
            sQuestionIdAndSRQ.Value.SetQuestionConditionTypeFromQuestionType();
         }

         // This is empty for every use type except DrawingParameter, so only drawing parameter
         // columns receive a parameter name and type.
         Dictionary<int, Tuple<string, ParametricParameterValueTypes>> drawingIdToParametricValues =
            GetDrawingParameters(pplusConn, useType, lookupTableId);

         // The cache is shared by all tables in this call, so each dimension GUID costs at most
         // one stored procedure call. For example, ten tables with the same main dimension issue
         // one call, and all ten get the same RecordIdAndName.
         Dictionary<Guid, RecordIdAndName> dimensionIDToNameMapping = new Dictionary<Guid, RecordIdAndName>();

         foreach (RuleLookup lookupTable in tables)
         {
            CustomCalculation customCalc;
            // A custom calculation is linked only for the CustomCalculationErrorDatabase lookup
            // type, and only when the table has a positive ID that was loaded. Otherwise
            // CustomCalculation is left as it was.
            if (lookupTable.LookupType == RuleLookupTypes.CustomCalculationErrorDatabase && 
               lookupTable.CustomCalculationID > 0 && customCalculationIdToCustomCalculation.TryGetValue(lookupTable.CustomCalculationID, out customCalc))
            {
               lookupTable.CustomCalculation = customCalc;
            }

            // Guid.Empty marks a table with no dimension, and no lookup is made for it. Main and
            // compare dimensions go through the same cache.
            if (lookupTable.MainDimensionID != Guid.Empty)
               lookupTable.MainDimension = GetDimensionForLookup(pplusConn, lookupTable.MainDimensionID, dimensionIDToNameMapping);

            if (lookupTable.CompareDimensionID != Guid.Empty)
               lookupTable.CompareDimension = GetDimensionForLookup(pplusConn, lookupTable.CompareDimensionID, dimensionIDToNameMapping);

            foreach (RuleLookupColumn column in lookupTable.Columns)
            {
               SimpleRuleQuestion sRuleQuestion;
               // A zero or negative ID, or an ID with no loaded question, leaves SRQ unset.
               if (column.SimpleRuleQuestionID > 0 && sQuestionIdToSRQ.TryGetValue(column.SimpleRuleQuestionID, out sRuleQuestion))
               {
                  column.SRQ = sRuleQuestion;
               }

               if (column.RangeLookupID > 0)
               {
                  // sometimes we need the rangelookup to know what properties we need to use.
                  // but we don't want to include the entire thing, so we stop at one level subLookup
                  if (lookupTableId == 0)
                  {
                     RuleLookup rangeLookup;
                     if (tableIdToTable.TryGetValue(column.RangeLookupID, out rangeLookup))
                     {
                        column.RangeLookup = rangeLookup;
                     }
                  }
                  else if (loadSubLookups)
                  {
                     // When a single table is requested, each range column loads its sub-lookup
                     // with a nested call for that table ID and price book 0. The nested call
                     // does not load range lookups of its own columns, so only one level is loaded.
                     column.RangeLookup = GetRuleLookupTablesByType(pplusConn, useType,
                         column.RangeLookupID, 0, false).FirstOrDefault();
                  }
               }

               Tuple<string, ParametricParameterValueTypes> parametricParamBackedNameAndType;
               // A name and type are copied only for a positive parameter ID that the drawing
               // parameter query returned.
               if (column.ParametricParameterID > 0 && drawingIdToParametricValues.TryGetValue(column.ParametricParameterID, out parametricParamBackedNameAndType))
               {
                  column.ParametricParameterName = parametricParamBackedNameAndType.Item1;
                  column.ParametricParameterType = parametricParamBackedNameAndType.Item2;
               }
            }
         }

         return tables;
      }

      #endregion
      #region "Methods([sets])"
      /// <summary>
      /// Returns a dimension's ID and names, using the cache when the GUID is already in it. With a
      /// null cache, every call queries the database. A GUID that matches no row yields a
      /// RecordIdAndName whose fields were never assigned, and that result is cached like any
      /// other, so the GUID is not queried again.
      /// </summary>
      private static RecordIdAndName GetDimensionForLookup(SqlConnection oConn, Guid gDimID, Dictionary<Guid, RecordIdAndName> dimensionCache)
      {
         if (dimensionCache != null && dimensionCache.ContainsKey(gDimID))
         {
            return dimensionCache[gDimID];
         }

         RecordIdAndName oDimAndName = new RecordIdAndName();
         // Only this method opens the connection itself, and it leaves the connection open
         // afterwards for the caller's later queries.
         if (oConn.State != ConnectionState.Open) { oConn.Open(); }
         using (SqlCommand command = new SqlCommand("GetLookupWindowDimensionByID", oConn))
         {
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.AddWithValue("@DimensionID", gDimID);

            using (SqlDataReader reader = command.ExecuteReader())
            {
               // If the procedure returns several rows, each one overwrites the fields, so the
               // last row wins.
               while (reader.Read())
               {
                  // The ID is assigned only inside the loop, so when the procedure returns no rows
                  // the result keeps its default ID.
                  oDimAndName.ID = gDimID;
                  // A NULL name becomes an empty string, so callers never see null from a row that
                  // was read.
                  if (reader["BackendName"] != DBNull.Value)
                  {
                     oDimAndName.BackendName = ((string)reader["BackendName"]);
                  }
                  else
                  {
                     oDimAndName.BackendName = string.Empty;
                  }

                  if (reader["DisplayName"] != DBNull.Value)
                  {
                     oDimAndName.DisplayName = ((string)reader["DisplayName"]);
                  }
                  else
                  {
                     oDimAndName.DisplayName = string.Empty;
                  }
               }
            }
         }

         // The result is stored even when no row was read, so a missing dimension is looked up
         // only once per cache.
         if (dimensionCache != null)
         {
            dimensionCache[gDimID] = oDimAndName;
         }

         return oDimAndName;
      }

      /// <summary>
      /// Reads table rows for one use type into a dictionary keyed by ID. NULL placeholder columns
      /// give all four queries the same column names, so one loop maps them all. priceBookId
      /// filters only pricing tables, and only when no single table is requested. A duplicate ID in
      /// the result makes Dictionary.Add throw ArgumentException.
      /// </summary>
      private static Dictionary<int, RuleLookup> GetRuleLookupTables(SqlConnection pplusConn, RuleLookupUseTypes useType, int lookupTableId, int priceBookId)
      {
         Dictionary<int, RuleLookup> tableIdToTable = new Dictionary<int, RuleLookup>();

         using (SqlCommand command = pplusConn.CreateCommand())
         {
            if (useType == RuleLookupUseTypes.DrawingParameter)
            {
               // UseType and LookupType are written into the query as integer literals from the
               // enums, so every drawing parameter table comes back with the DatabaseLookup type.
               // The ID parameter is added only when one table is requested.
               command.CommandText = "SELECT ID, Name, GroupID, " + ((int)useType).ToString() + " as UseType, " + ((int)RuleLookupTypes.DatabaseLookup).ToString() + " as LookupType, NULL as StandardCalculation, NULL as LookupMethod, NULL as CustomCalculationID, NULL as CalcDimensionID, NULL as DimensionID, NULL as CompareDimensionID,  NULL AS PriceModID, NULL AS PriceBookID, NULL AS ValidateFullPartNumber FROM DrawingParameterLookupTables";
               if (lookupTableId != 0)
               {
                  command.CommandText += " WHERE ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }
            }
            else if (useType == RuleLookupUseTypes.Pricing)
            {
               // Pricing columns are renamed to the shared names: StandardPricingVariable becomes
               // StandardCalculation, PricingVariableID becomes CustomCalculationID, and Dimension
               // becomes CalcDimensionID.
               command.CommandText = "SELECT ID, Name, GroupID, " + ((int)useType).ToString() + " as UseType, LookupType, StandardPricingVariable as StandardCalculation, LookupMethod, PricingVariableID as CustomCalculationID, Dimension as CalcDimensionID, NULL as DimensionID, NULL as CompareDimensionID, PriceModID, PriceBookID, NULL AS ValidateFullPartNumber FROM PricingLookupsIdentityID ";
               if (lookupTableId != 0)
               {
                  command.CommandText += " WHERE ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }
               else if (priceBookId != 0)
               {
                  command.CommandText += " WHERE PriceBookID = @PriceBookID";
                  command.Parameters.AddWithValue("@PriceBookID", priceBookId);
               }
            }
            else if (useType == RuleLookupUseTypes.BillOfMaterials)
            {
               // The bill of materials store uses blt_-prefixed names, which are aliased here. Its
               // window dimension becomes the main dimension, and ValidateFullPartNumber is read
               // only from this store.
               command.CommandText = "SELECT blt_ID as ID, blt_Name as Name, blt_GroupID AS GroupID, " + ((int)useType).ToString() + " AS UseType, blt_Type AS LookupType, NULL AS StandardCalculation, NULL AS LookupMethod, NULL AS CustomCalculationID, NULL AS CalcDimensionID, blt_WindowDimensionID AS DimensionID,  NULL AS CompareDimensionID, NULL AS PriceModID, NULL AS PriceBookID, ValidateFullPartNumber FROM BOM_LookupTables ";
               if (lookupTableId != 0)
               {
                  command.CommandText += " WHERE blt_ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }
            }
            else
            {
               // The shared store holds several use types, so it is always filtered by @UseType.
               // The table filter is appended with AND.
               command.CommandText = "SELECT ID, Name, GroupID, UseType, LookupType, StandardCalculation, LookupMethod, CustomCalculationID, CalcDimensionID, DimensionID,  CompareDimensionID, NULL AS PriceModID, NULL AS PriceBookID, NULL AS ValidateFullPartNumber FROM RuleLookupTables WHERE UseType = @UseType";
               if (lookupTableId != 0)
               {
                  command.CommandText += " AND ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }

               // SqlClient binds parameters by name, so adding @UseType after the text is built
               // still matches it.
               command.Parameters.AddWithValue("@UseType", (int)useType);
            }

            using (SqlDataReader reader = command.ExecuteReader())
            {
               while (reader.Read())
               {
                  RuleLookup lookupTable = new RuleLookup();
                  // ID and Name are cast directly, so a NULL in either throws
                  // InvalidCastException.
                  lookupTable.ID = (int)reader["ID"];
                  lookupTable.Name = (string)reader["Name"];

                  if (reader["GroupID"] != DBNull.Value)
                  {
                     lookupTable.GroupID = (int)reader["GroupID"];
                  }

                  // A bill of materials type goes into BOMLookupType and leaves LookupType unset.
                  // Every other use type fills LookupType instead.
                  if (useType == RuleLookupUseTypes.BillOfMaterials)
                  {
                     // Convert.ToInt32 accepts any integer column width, while a direct (int) cast
                     // would throw for a tinyint or smallint value.
                     lookupTable.BOMLookupType = (BOMRuleLookupTypes)Convert.ToInt32(reader["LookupType"]);
                  }
                  else
                  {
                     lookupTable.LookupType = (RuleLookupTypes)Convert.ToInt32(reader["LookupType"]);
                  }

                  object dbVal = reader["StandardCalculation"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.StandardCalculation = (StandardCalculations)Convert.ToInt32(dbVal);
                  }

                  dbVal = reader["LookupMethod"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.LookupMethod = (RuleDimLookupRoundingOrders)Convert.ToInt32(dbVal);
                  }

                  dbVal = reader["CustomCalculationID"];
                  if (dbVal != DBNull.Value)
                  {
                     // This direct cast needs an int column, unlike the enum fields above, which
                     // go through Convert.
                     lookupTable.CustomCalculationID = (int)dbVal;
                  }

                  dbVal = reader["CalcDimensionID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.CalcDimension = (CustomCalculationDimensions)Convert.ToInt32(dbVal);
                  }

                  // For the three special stores, UseType is the literal from the query, so it
                  // always equals the requested useType.
                  dbVal = reader["UseType"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.UseType = (RuleLookupUseTypes)Convert.ToInt32(dbVal);
                  }

                  dbVal = reader["DimensionID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.MainDimensionID = (Guid)dbVal;
                  }

                  dbVal = reader["CompareDimensionID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.CompareDimensionID = (Guid)dbVal;
                  }

                  dbVal = reader["PriceBookID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.PriceBookID = (int)dbVal;
                  }

                  dbVal = reader["PriceModID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.PriceModID = (int)dbVal;
                  }

                  dbVal = reader["ValidateFullPartNumber"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTable.ValidateFullPartNumber = Convert.ToInt32(dbVal);
                  }

                  // Dictionary.Add throws on a repeated ID instead of overwriting the earlier row.
                  tableIdToTable.Add(lookupTable.ID, lookupTable);
               }
            }
         }

         return tableIdToTable;
      }

      /// <summary>
      /// Attaches each column to its owning table by LookupTableID. A column whose table is not in
      /// the dictionary is dropped. Tables with more than one column are then sorted with
      /// SortByColumnOrder, and tables with zero or one column are left as they are.
      /// </summary>
      private static void LoadRuleLookupTableColumns(SqlConnection pplusConn, RuleLookupUseTypes useType, int lookupTableId, int priceBookId, Dictionary<int, RuleLookup> tableIdToTable)
      {
         RuleLookupColumnList lookupTableColumns = GetRuleLookupColumns(pplusConn, useType, lookupTableId, priceBookId);
         
         foreach (RuleLookupColumn lookupTableColumn in lookupTableColumns)
         {
            RuleLookup lookupTable;
            if (tableIdToTable.TryGetValue(lookupTableColumn.LookupTableID, out lookupTable))
            {
               lookupTable.Columns.Add(lookupTableColumn);
            }
         }

         foreach (RuleLookup lookupTable in tableIdToTable.Values)
         {
            if (lookupTable.Columns.Count > 1)
            {
               lookupTable.Columns.SortByColumnOrder();
            }
         }
      }

      /// <summary>
      /// Reads columns with the same filters as the table query, joining each column store to its
      /// table store. The column set therefore lines up with the tables loaded for the same
      /// arguments, including the price book filter for pricing.
      /// </summary>
      private static RuleLookupColumnList GetRuleLookupColumns(SqlConnection pplusConn, RuleLookupUseTypes useType, int lookupTableId,
         int priceBookId)
      {
         RuleLookupColumnList columns = new RuleLookupColumnList();

         using (SqlCommand command = pplusConn.CreateCommand())
         {
            if (useType == RuleLookupUseTypes.DrawingParameter)
            {
               // Drawing parameter columns never have a range lookup, and their order comes from
               // OrderNumber. They are the only columns with a ParametricParameterID.
               command.CommandText = "SELECT rlc.ID, rlc.SimpleRuleQuestionID, rlc.ColumnType, rlc.TemplateType, NULL as RangeLookupID, rlc.LookupTableID, rlc.OrderNumber as ColumnOrder, rlc.ParametricParameterID FROM DrawingParameterLookupColumns rlc INNER JOIN DrawingParameterLookupTables rlt ON rlc.LookupTableID = rlt.ID";
               if (lookupTableId != 0)
               {
                  command.CommandText += " WHERE rlt.ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }
            }
            else if (useType == RuleLookupUseTypes.Pricing)
            {
               // In pricing, the sub pricing lookup takes the role of the range lookup, and
               // QuestionOrder gives the column order.
               command.CommandText = "SELECT rlc.ID, rlc.SimpleRuleQuestionID, rlc.QuestionType AS ColumnType, rlc.TemplateType, rlc.SubPricingLookupID as RangeLookupID, rlc.PricingLookupID AS LookupTableID, rlc.QuestionOrder as ColumnOrder, NULL AS ParametricParameterID FROM PricingLookupQuestionsIdentityID rlc INNER JOIN PricingLookupsIdentityID rlt ON rlc.PricingLookupID = rlt.ID";
               if (lookupTableId != 0)
               {
                  command.CommandText += " WHERE rlt.ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }
               else if (priceBookId != 0)
               {
                  command.CommandText += " WHERE rlt.PriceBookID = @PriceBookID";
                  command.Parameters.AddWithValue("@PriceBookID", priceBookId);
               }
            }
            else if (useType == RuleLookupUseTypes.BillOfMaterials)
            {
               // For bill of materials, the range table is the one whose group ID equals the
               // column's blc_LookupID and whose type is 3, 4 or 5. The LEFT JOIN keeps a column
               // with no such table and gives it a NULL RangeLookupID. If several tables in that
               // group match, the join returns one row for each match.
               command.CommandText = "SELECT rlc.blc_ID AS ID, rlc.blc_SimpleRuleQuestionID AS SimpleRuleQuestionID, rlc.blc_ColumnType AS ColumnType, rlc.blc_Order AS ColumnOrder, " +
                             " rlc.blc_TemplateType AS TemplateType, rlc.blc_LookupTableID AS LookupTableID, " +
                             "rangeTable.blt_ID AS RangeLookupID, NULL as ParametricParameterID " +
                             "FROM BOM_LookupColumns rlc INNER JOIN BOM_LookupTables rlt ON rlt.blt_ID = rlc.blc_LookupTableID " +
                             // LookupID has the ID for the subordinate lookup
                             "LEFT JOIN BOM_LookupTables rangeTable ON rangeTable.blt_GroupID = rlc.blc_LookupID AND rangeTable.blt_Type IN (3, 4, 5)";
               if (lookupTableId != 0)
               {
                  command.CommandText += " WHERE rlt.blt_ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }
            }
            else
            {
               // The shared store is filtered by use type through the joined table, so columns of
               // other use types are excluded even when a table ID is given.
               command.CommandText = "SELECT rlc.ID, rlc.SimpleRuleQuestionID, rlc.ColumnType, rlc.TemplateType, rlc.RangeLookupID, rlc.LookupTableID, rlc.ColumnOrder, NULL as ParametricParameterID FROM RuleLookupColumns rlc " +
                  "INNER JOIN RuleLookupTables rlt ON rlc.LookupTableID = rlt.ID WHERE rlt.UseType = @UseType";
               if (lookupTableId != 0)
               {
                  command.CommandText += " AND rlt.ID = @LookupTableID";
                  command.Parameters.AddWithValue("@LookupTableID", lookupTableId);
               }

               // This branch adds the use type as a typed Int parameter, while the table query
               // used AddWithValue. The server receives the same value either way.
               command.Parameters.Add("@UseType", SqlDbType.Int).Value = (int)useType;
            }

            using (SqlDataReader reader = command.ExecuteReader())
            {
               while (reader.Read())
               {
                  RuleLookupColumn lookupTableColumn = new RuleLookupColumn();
                  // The column ID is required, and a NULL here throws InvalidCastException.
                  lookupTableColumn.ID = (int)reader["ID"];
                  
                  object dbVal = reader["SimpleRuleQuestionID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTableColumn.SimpleRuleQuestionID = (int)dbVal;
                  }
                  
                  dbVal = reader["ColumnType"];
                  if (dbVal != DBNull.Value)
                  {
                     // Each store's own column type enum is converted into the shared
                     // RuleLookupColumnTypes. Only the shared store's value is cast directly.
                     if (useType == RuleLookupUseTypes.DrawingParameter)
                     {
                        lookupTableColumn.ColumnType = RuleLookupColumn.ConvertFromDrawingType((DrawingParameterLookupColumnTypes)Convert.ToInt32(dbVal));
                     }
                     else if (useType == RuleLookupUseTypes.Pricing)
                     {
                        lookupTableColumn.ColumnType = RuleLookupColumn.ConvertFromPricingType((PricingLookupQuestionTypes)Convert.ToInt32(dbVal));
                     }
                     else if (useType == RuleLookupUseTypes.BillOfMaterials)
                     {
                        lookupTableColumn.ColumnType = RuleLookupColumn.ConvertFromBOMType((BOMLookupColumnTypes)Convert.ToInt32(dbVal));
                     }
                     else
                     {
                        lookupTableColumn.ColumnType = (RuleLookupColumnTypes)Convert.ToInt32(dbVal);
                     }
                  }
                  
                  dbVal = reader["TemplateType"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTableColumn.TemplateType = (TemplateTypes)Convert.ToInt32(dbVal);
                  }
                  
                  // Drawing parameter rows always return NULL here, so their RangeLookupID stays
                  // at its default. That skips the range lookup step in the caller.
                  dbVal = reader["RangeLookupID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTableColumn.RangeLookupID = (int)dbVal;
                  }

                  dbVal = reader["LookupTableID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTableColumn.LookupTableID = (int)dbVal;
                  }

                  dbVal = reader["ColumnOrder"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTableColumn.ColumnOrder = (int)dbVal;
                  }

                  dbVal = reader["ParametricParameterID"];
                  if (dbVal != DBNull.Value)
                  {
                     lookupTableColumn.ParametricParameterID = (int)dbVal;
                  }

                  columns.Add(lookupTableColumn);
               }
            }
         }
      
         return columns;
      }

      /// <summary>
      /// Returns, keyed by parameter ID, the backend name and value type of each drawing parametric
      /// parameter that a lookup column references. That covers all such columns, or only those of
      /// one table when lookupTableId is nonzero. Any other use type gets an empty dictionary and
      /// no query is run.
      /// </summary>
      private static Dictionary<int, Tuple<string, ParametricParameterValueTypes>> GetDrawingParameters(SqlConnection pplusConn, RuleLookupUseTypes useType, int lookupTableId)
      {
         Dictionary<int, Tuple<string, ParametricParameterValueTypes>> paramValues = new Dictionary<int, Tuple<string, ParametricParameterValueTypes>>();
         
         if (useType == RuleLookupUseTypes.DrawingParameter)
         {
            using (SqlCommand command = pplusConn.CreateCommand())
            {
               if (lookupTableId == 0)
               {
                  command.CommandText = "SELECT dpp.ID, dpp.BackendName, dpp.ValueType FROM DrawingParametricParameters dpp " +
                     "WHERE dpp.ID IN (SELECT dplc.ParametricParameterID FROM DrawingParameterLookupColumns dplc)";
               }
               else
               {
                  command.CommandText = "SELECT dpp.ID, dpp.BackendName, dpp.ValueType FROM DrawingParametricParameters dpp " +
                     "WHERE dpp.ID IN (SELECT dplc.ParametricParameterID FROM DrawingParameterLookupColumns dplc WHERE dplc.LookupTableID = @LookupTableId)";
                  command.Parameters.AddWithValue("@LookupTableId", lookupTableId);
               }
            
               using (SqlDataReader reader = command.ExecuteReader())
               {
                  while (reader.Read())
                  {
                     // The ordinals 0, 1 and 2 follow the SELECT list order. GetString throws if
                     // BackendName is NULL, and Add throws on a repeated ID.
                     paramValues.Add(reader.GetInt32(0), new Tuple<string, ParametricParameterValueTypes>(reader.GetString(1), (ParametricParameterValueTypes)reader.GetInt32(2)));
                  }
               }
            }
         }

         return paramValues;
      }

      /// <summary>
      /// Returns, keyed by ID, the custom calculations referenced by the loaded tables. Drawing
      /// parameter and bill of materials types return an empty dictionary before any SQL is built,
      /// and the using block disposes the unused command. Both query branches leave the IN subquery
      /// open so that optional filters can be appended before it is closed.
      /// </summary>
      private static Dictionary<int, CustomCalculation> GetCustomCalculations(SqlConnection pplusConn, RuleLookupUseTypes useType, int lookupTableId, int priceBookId)
      {
         Dictionary<int, CustomCalculation> customCalculationIdToCustomCalculation = new Dictionary<int, CustomCalculation>();
         
         using (SqlCommand command = pplusConn.CreateCommand())
         {
            if (useType == RuleLookupUseTypes.DrawingParameter)
            {
               return customCalculationIdToCustomCalculation;
            }
            else if (useType == RuleLookupUseTypes.Pricing)
            {
               // WHERE 1=1 lets every optional condition below begin with AND, whether or not the
               // price book filter is added.
               command.CommandText = "SELECT rcc.ID, rcc.Name, rcc.Variable AS Calculation, rcc.UsedDimension, rcc.PreRoundingDirection, rcc.PreRoundingPrecision, rcc.PostRoundingDirection," +
                     "rcc.PostRoundingPrecision, rcc.BackendName FROM PricingVariablesIdentityID rcc WHERE rcc.ID IN (SELECT rlt.PricingVariableID FROM PricingLookupsIdentityID rlt WHERE 1=1 ";
               // Price book filtering matches the table query: it is used only when no table ID is
               // given.
               if (lookupTableId == 0 && priceBookId != 0)
               {
                  command.CommandText += " AND rlt.PriceBookID = @PriceBookID";
                  command.Parameters.AddWithValue("@PriceBookID", priceBookId);
               }
            }
            else if (useType == RuleLookupUseTypes.BillOfMaterials)
            {
               return customCalculationIdToCustomCalculation;
            }
            else
            {
               command.CommandText = "SELECT rcc.ID, rcc.Name, rcc.Calculation, rcc.UsedDimension, rcc.PreRoundingDirection, rcc.PreRoundingPrecision, rcc.PostRoundingDirection," +
                  "rcc.PostRoundingPrecision, rcc.BackendName FROM RuleCustomCalculations rcc WHERE rcc.ID IN (SELECT rlt.CustomCalculationID FROM RuleLookupTables rlt WHERE rlt.UseType = @UseType";
               command.Parameters.AddWithValue("@UseType", (int)useType);
            }

            // The table filter is appended inside the still-open subquery, so it narrows which
            // tables' calculation IDs are chosen, not the calculations themselves.
            if (lookupTableId > 0)
            {
               command.CommandText += " AND rlt.ID = @LookupTableId";
               command.Parameters.AddWithValue("@LookupTableId", lookupTableId);
            }

            // This closes the IN subquery that both query branches opened.
            command.CommandText += ")";

            using (SqlDataReader reader = command.ExecuteReader())
            {
               while (reader.Read())
               {
                  CustomCalculation cc = new CustomCalculation();
                  cc.ID = (int)reader["ID"];
                  cc.Name = (string)reader["Name"];
                  // Calculation and UsedDimension are treated as required, and Convert.ToInt32
                  // throws InvalidCastException when either is NULL.
                  cc.Variable = (CustomCalculationVariables)Convert.ToInt32(reader["Calculation"]);
                  cc.Dimension = (CustomCalculationDimensions)Convert.ToInt32(reader["UsedDimension"]);
                  
                  object dbVal = reader["PreRoundingPrecision"];
                  if (dbVal != DBNull.Value)
                  {
                     // A direct double cast requires a SQL float column. Any other numeric type
                     // throws here.
                     cc.PreRoundingPrecision = (double)dbVal;
                  }

                  dbVal = reader["PreRoundingDirection"];
                  if (dbVal != DBNull.Value)
                  {
                     cc.PreRoundingDirection = (RoundingDirectionsApplication)Convert.ToInt32(dbVal);
                  }

                  dbVal = reader["PostRoundingPrecision"];
                  if (dbVal != DBNull.Value)
                  {
                     cc.PostRoundingPrecision = (double)dbVal;
                  }

                  dbVal = reader["PostRoundingDirection"];
                  if (dbVal != DBNull.Value)
                  {
                     cc.PostRoundingDirection = (RoundingDirectionsApplication)Convert.ToInt32(dbVal);
                  }
                  
                  dbVal = reader["BackendName"];
                  if (dbVal != DBNull.Value)
                  {
                     // ToString accepts any non-NULL column type, so BackendName does not have to
                     // be a string column.
                     cc.BackendName = dbVal.ToString();
                  }

                  // Add throws if two rows share a calculation ID.
                  customCalculationIdToCustomCalculation.Add(cc.ID, cc);
               }
            }
         }

         return customCalculationIdToCustomCalculation;
      }
      #endregion
   }
}
