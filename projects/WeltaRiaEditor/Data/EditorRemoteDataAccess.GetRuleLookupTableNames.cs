/*
 * Reads and writes the editor's rule lookup metadata and data through ADO.NET, opening a new
 * SqlConnection from m_sPPlusConnectionString in each method and disposing it before the method
 * returns. Most methods switch on RuleLookupUseTypes, because drawing parameter, part pricing, BOM
 * and general rule lookups keep the same kind of data in different tables with different column
 * names. Column inserts and updates build their SQL text first and then share
 * AddRuleLookupColumnParameters to bind values, and custom calculation writes share
 * AddCustomCalculationParameters the same way. Record lists are written one row per statement with
 * no transaction. No method keeps state between calls apart from the connection string field.
 */
using TormeVex;
using TormeVex.Data;
using TormeVex.Data.Comparators;
using TormeVex.NameValue;
using TormeVex.Rules;
using ZALDETIA.Parametrics;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Drawing.Imaging;
using System.Globalization;
using System.Linq;

namespace WeltaRiaEditor.Data
{
  /// <summary>
  /// Implementation of the IEditorDataAccess that uses direct connection to the ParadigmPlus database
  /// </summary>
  public partial class EditorRemoteDataAccess : IEditorDataAccess
  {
    #region IEditorDataAccess Members

    /// <summary>
    /// Gets a list of the rule lookup tables of a specified lookup type (either range, template or both)
    /// </summary>
    /// <param name="lookupType">Type of lookup tables to include in the list (i.e. Range, Template or Both)</param>
    /// <returns>A List of NameID structures of the rule lookup tables or blank list if there are no lookup tables in the database</returns>
    public List<NameID> GetRuleLookupTableNames(RuleLookupUseTypes useType, RuleLookupTypes lookupType, int priceBookId)
    {
      // The list is created before any query runs, so a table with no matching rows yields an
      // empty list rather than null.
      List<NameID> tables = new List<NameID>();
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (SqlCommand cmd = con.CreateCommand())
        {
          // Each branch sets the SQL for one group of tables; @LookupType is bound for every
          // branch after the switch, so a branch only binds the extra parameters its own query
          // needs.
          switch (useType)
          {
            case RuleLookupUseTypes.DrawingParameter:
              // Drawing parameter tables are listed under the lookup type their form and the
              // import/export manager pass (Dimensional); @LookupType is bound below but never
              // referenced by this query.
              if (lookupType == RuleLookupTypes.Dimensional)
                cmd.CommandText = "SELECT ID, Name FROM DrawingParameterLookupTables";
              else
                throw new ArgumentException(
                  "Drawing parameter value rules do not support this lookup type.");
              break;

            case RuleLookupUseTypes.PartPricing:
              // Pricing lookups are further filtered by price book, so the same lookup type can
              // list different tables for each price book.
              cmd.CommandText =
                "SELECT ID, Name FROM PricingLookupsIdentityID WHERE LookupType = @LookupType AND PriceBookID = @priceBookId";
              // priceBookId is used only on this branch; the other use types ignore it.
              cmd.Parameters.AddWithValue("@priceBookId", priceBookId);
              break;

            case RuleLookupUseTypes.BOMPart:
              // The WHERE keyword is left open here and completed by exactly one of the branches
              // below; the unsupported lookup types throw before any SQL is executed.
              cmd.CommandText = "SELECT blt_ID, blt_Name FROM BOM_LookupTables WHERE ";

              // Template binds the caller's lookup type, while Range matches a fixed set of
              // blt_Type values, so for Range the bound @LookupType is not referenced by the text.
              if (lookupType == RuleLookupTypes.Template)
                cmd.CommandText += " blt_Type = @LookupType";
              else if (lookupType == RuleLookupTypes.Range)
                cmd.CommandText += " blt_Type IN (3,4,5)";
              else
                throw new ArgumentException("BOM rules do not support this lookup type.");
              break;

            default:
              // All use types other than the three above share RuleLookupTables and are told apart
              // by the UseType column, which is compared with the enum's integer value.
              cmd.CommandText =
                "SELECT ID, Name FROM RuleLookupTables WHERE UseType = @UseType AND LookupType = @LookupType";
              cmd.Parameters.AddWithValue("@UseType", (int)useType);
              break;
          }

          // The enum is sent as its integer value, so the database values must match the
          // RuleLookupTypes numbering.
          cmd.Parameters.AddWithValue("@LookupType", (int)lookupType);

          using (SqlDataReader dr = cmd.ExecuteReader())
          {
            // GetInt32 and GetString require the first column to be an int and the second to be a
            // non-null string; a NULL name would make GetString throw and stop the listing.
            while (dr.Read())
              tables.Add(new NameID
                         {
                           ID = dr.GetInt32(0), 
                           Name = dr.GetString(1)
                         });
          }
        }
      }
      return tables;
    }

    /// <summary>
    /// Adds a new rule lookup column
    /// </summary>
    /// <param name="column">The column to add to the database</param>
    /// <returns>True if the column was added</returns>
    public bool AddRuleLookupColumn(RuleLookupColumn column, RuleLookupUseTypes useType, int priceBookId)
    {
      // Stays false unless the insert reports at least one affected row.
      bool addOK = false;
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (SqlCommand cmd = con.CreateCommand())
        {
          // The branches differ in table and column names, but every branch uses the same
          // parameter names so AddRuleLookupColumnParameters can bind them in one place.
          if (useType == RuleLookupUseTypes.DrawingParameter)
          {
            cmd.CommandText =
              "INSERT INTO DrawingParameterLookUpColumns (LookupTableID, OrderNumber, ColumnType, SimpleRuleQuestionID, TemplateType, ParametricParameterID) "
              + "VALUES (@LookupTableID, @ColumnOrder, @ColumnType, @SimpleRuleQuestionID, @TemplateType, @ParametricParameterID)";
            cmd.CommandType = CommandType.Text;
          }
          else if (useType == RuleLookupUseTypes.PartPricing)
          {
            // The pricing question table maps @RangeLookupID to SubPricingLookupID and also needs
            // the price book.
            cmd.CommandText =
              "INSERT INTO [dbo].[PricingLookupQuestionsIdentityID]([PricingLookupID],[QuestionOrder],[QuestionType],[SimpleRuleQuestionID],[TemplateType],[PricebookID],[SubPricingLookupID]) VALUES (@LookupTableID, @ColumnOrder, @ColumnType, @SimpleRuleQuestionID, @TemplateType, @PriceBookID, @RangeLookupID)";
            cmd.CommandType = CommandType.Text;
            // @PriceBookID is bound only here; the other inserts do not reference it.
            cmd.Parameters.AddWithValue("@PriceBookID", priceBookId);
          }
          else if (useType == RuleLookupUseTypes.BOMPart)
          {
            // BOM column IDs are not generated by this insert, so the next ID is computed from the
            // current maximum before the insert text replaces this query on the same command.
            cmd.CommandText = "SELECT MAX(blc_ID) AS MaxID FROM BOM_LookUpColumns";
            cmd.CommandType = CommandType.Text;

            object tblMaxObject = cmd.ExecuteScalar();

            // If the table is empty, MAX returns NULL, tblMaxID stays 1 and the new row gets ID 2;
            // if the maximum is 40, the new row gets ID 41.
            int tblMaxID = 1;
            if (tblMaxObject != null && tblMaxObject != DBNull.Value)
            {
              tblMaxID = Convert.ToInt32(tblMaxObject.ToString());
            }

            cmd.CommandText =
              "INSERT INTO [dbo].[BOM_LookupColumns] ([blc_ID],[blc_LookupTableID],[blc_Order],[blc_ColumnType],[blc_SimpleRuleQuestionID],[blc_TemplateType],[blc_LookupID]) "
              + "VALUES (@ID, @LookupTableID, @ColumnOrder, @ColumnType, @SimpleRuleQuestionID, @TemplateType, @RangeLookupID)";

            cmd.CommandType = CommandType.Text;
            // @ID is added after ExecuteScalar, so the MAX query ran with no parameters and this
            // value belongs only to the insert.
            cmd.Parameters.AddWithValue("@ID", (tblMaxID + 1));
          }
          else
          {
            cmd.CommandText =
              "INSERT INTO RuleLookupColumns (LookupTableID, ColumnOrder, ColumnType, SimpleRuleQuestionID, TemplateType, RangeLookupID) "
              + "VALUES (@LookupTableID, @ColumnOrder, @ColumnType, @SimpleRuleQuestionID, @TemplateType, @RangeLookupID)";
            cmd.CommandType = CommandType.Text;
          }

          // The shared helper binds the remaining values, including @ColumnType converted for this
          // use type.
          AddRuleLookupColumnParameters(cmd, column, useType);

          // ExecuteReader is used for a statement that returns no rows; RecordsAffected still
          // reports the inserted row count.
          using (SqlDataReader dr = cmd.ExecuteReader())
          {
            addOK = (dr.RecordsAffected > 0);
          }
        }
      }
      return addOK;
    }

    /// <summary>
    /// Updates an existing rule lookup column
    /// </summary>
    /// <param name="column">The column to update in the database</param>
    /// <returns>True if the column was updated successfully</returns>
    public bool UpdateRuleLookupColumn(RuleLookupColumn column, RuleLookupUseTypes useType)
    {
      // Stays false when no row matched the column ID, so updating a column that was already
      // deleted returns false instead of throwing.
      bool updateOK = false;
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (SqlCommand cmd = con.CreateCommand())
        {
          if (useType == RuleLookupUseTypes.DrawingParameter)
          {
            // The drawing parameter table stores the column order in OrderNumber, while the
            // general rule table calls the same value ColumnOrder.
            cmd.CommandText =
              "UPDATE DrawingParameterLookUpColumns SET LookupTableID = @LookupTableID, OrderNumber = @ColumnOrder, ColumnType = @ColumnType, "
              + "SimpleRuleQuestionID = @SimpleRuleQuestionID, TemplateType = @TemplateType, ParametricParameterID = @ParametricParameterID "
              + "WHERE ID = @ID";
            cmd.CommandType = CommandType.Text;
          }
          else if (useType == RuleLookupUseTypes.PartPricing)
          {
            // The pricing update does not change the price book, so a question keeps the price
            // book it was created with.
            cmd.CommandText =
              "UPDATE [dbo].[PricingLookupQuestionsIdentityID] SET [SimpleRuleQuestionID] = @SimpleRuleQuestionID, [QuestionType] = @ColumnType,[TemplateType] = @TemplateType " +
              ", [PricingLookupID] = @LookupTableID, [QuestionOrder] = @ColumnOrder, [SubPricingLookupID] = @RangeLookupID WHERE ID = @ID";
            cmd.CommandType = CommandType.Text;
          }
          else if (useType == RuleLookupUseTypes.BOMPart)
          {
            cmd.CommandText =
              "UPDATE[dbo].[BOM_LookupColumns] "
              + "SET [blc_LookupTableID] = @LookupTableID,[blc_Order] = @ColumnOrder,[blc_ColumnType] = @ColumnType, "
              + "[blc_SimpleRuleQuestionID] = @SimpleRuleQuestionID,[blc_TemplateType] = @TemplateType,[blc_LookupID] = @RangeLookupID "
              + "WHERE blc_ID = @ID";
            cmd.CommandType = CommandType.Text;
          }
          else
          {
            cmd.CommandText =
              "UPDATE RuleLookupColumns SET LookupTableID = @LookupTableID, ColumnOrder = @ColumnOrder, "
              + "ColumnType = @ColumnType, SimpleRuleQuestionID = @SimpleRuleQuestionID, TemplateType = @TemplateType, RangeLookupID = @RangeLookupID "
              + "WHERE ID = @ID";
            cmd.CommandType = CommandType.Text;
          }

          // column.ID must already hold the database key; every branch matches on @ID, although
          // the BOM table's key column is blc_ID.
          cmd.Parameters.AddWithValue("@ID", column.ID);

          // Parameters are matched by name, so binding @ID before the shared parameters does not
          // affect the statement.
          AddRuleLookupColumnParameters(cmd, column, useType);

          using (SqlDataReader dr = cmd.ExecuteReader())
          {
            updateOK = (dr.RecordsAffected > 0);
          }
        }
      }
      return updateOK;
    }

    /// <summary>
    /// Helper method to add the parameters to a RuleLookupColum insert or update command
    /// </summary>
    /// <param name="cmd">SqlCommand object to add the parameters to</param>
    /// <param name="column">RuleLookupColumn that contains the parameters to add</param>
    private void AddRuleLookupColumnParameters(SqlCommand cmd, RuleLookupColumn column, RuleLookupUseTypes useType)
    {
      // The table ID and order are bound unchanged for every use type; only the column type and
      // the optional reference values depend on the use type.
      cmd.Parameters.AddWithValue("@LookupTableID", column.LookupTableID);
      cmd.Parameters.AddWithValue("@ColumnOrder", column.ColumnOrder);

      object objValue;

      // column.ColumnType uses the general rule enum, and each non-default use type converts it to
      // its own numbering before storing it, so the same logical type can be stored as different
      // integers in different tables.
      switch (useType)
      {
        case RuleLookupUseTypes.DrawingParameter:
          DrawingParameterLookupColumnTypes type = RuleLookupColumn.ConvertToDrawingType(column.ColumnType);
          cmd.Parameters.AddWithValue("@ColumnType", (int)type);
          break;
        case RuleLookupUseTypes.PartPricing:
          PricingLookupQuestionTypes typePricing = RuleLookupColumn.ConvertToPricingType(column.ColumnType);
          cmd.Parameters.AddWithValue("@ColumnType", (int)typePricing);
          break;
        case RuleLookupUseTypes.BOMPart:
          BOMLookupColumnTypes typeBOM = RuleLookupColumn.ConvertToBOMType(column.ColumnType);
          cmd.Parameters.AddWithValue("@ColumnType", (int)typeBOM);
          break;
        default:
          cmd.Parameters.AddWithValue("@ColumnType", (int)column.ColumnType);
          break;
      }

      // The checks below test the unconverted rule enum, so which reference field is stored
      // depends only on the logical column type, not on the use type.
      if (column.ColumnType == RuleLookupColumnTypes.SimpleRuleQuestion)
      {
        objValue = column.SimpleRuleQuestionID;
      }
      else
      {
        objValue = DBNull.Value;
      }
      // An explicit SqlDbType keeps the parameter typed as int when its value is DBNull; only one
      // of the question, template and sub-rule references is non-null for a given column type.
      cmd.Parameters.Add("@SimpleRuleQuestionID", SqlDbType.Int).Value = objValue;

      if (column.ColumnType == RuleLookupColumnTypes.TemplateRule)
      {
        objValue = column.TemplateType;
      }
      else
      {
        objValue = DBNull.Value;
      }
      // TemplateType is stored as a TinyInt, so its value has to fit in the 0 to 255 range.
      cmd.Parameters.Add("@TemplateType", SqlDbType.TinyInt).Value = objValue;

      // A sub-rule column points at another lookup; BOM columns store the referenced lookup's
      // group ID, while every other use type stores the lookup ID itself.
      if (column.ColumnType == RuleLookupColumnTypes.SubRule)
      {
        if (useType == RuleLookupUseTypes.BOMPart)
        {
          // This reads through column.RangeLookup, so for BOM sub-rule columns the RangeLookup
          // object must be set, not just RangeLookupID.
          objValue = column.RangeLookup.GroupID;
        }
        else
        {
          objValue = column.RangeLookupID;
        }
      }
      else
      {
        objValue = DBNull.Value;
      }
      cmd.Parameters.Add("@RangeLookupID", SqlDbType.Int).Value = objValue;

      // @ParametricParameterID is bound only for drawing parameter commands, because only their
      // SQL text references it.
      if (useType == RuleLookupUseTypes.DrawingParameter)
      {
        if (column.ColumnType == RuleLookupColumnTypes.ParametricParameterValue)
        {
          objValue = column.ParametricParameterID;
        }
        else
        {
          objValue = DBNull.Value;
        }
        cmd.Parameters.Add("@ParametricParameterID", SqlDbType.Int).Value = objValue;
      }
    }

    /// <summary>
    /// Deletes an existing rule lookup column
    /// </summary>
    /// <param name="columnId">ID of the the column to delete in the database</param>
    /// <returns>True if the column was deleted successfully</returns>
    public bool DeleteRuleLookupColumn(int columnId, RuleLookupUseTypes useType)
    {
      // Becomes true only when a row with the given ID existed and was removed.
      bool retVal = false;
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (SqlCommand cmd = con.CreateCommand())
        {
          // Each branch deletes from one table by its key column, so the same ID can refer to
          // different rows depending on useType.
          if (useType == RuleLookupUseTypes.DrawingParameter)
          {
            cmd.CommandText = "DELETE FROM DrawingParameterLookUpColumns WHERE ID = @ColumnID";
            cmd.CommandType = CommandType.Text;
          }
          else if (useType == RuleLookupUseTypes.PartPricing)
          {
            cmd.CommandText = "DELETE FROM PricingLookupQuestionsIdentityID WHERE ID = @ColumnID";
            cmd.CommandType = CommandType.Text;
          }
          else if (useType == RuleLookupUseTypes.BOMPart)
          {
            cmd.CommandText = "DELETE FROM BOM_LookupColumns WHERE blc_ID = @ColumnID";
            cmd.CommandType = CommandType.Text;
          }
          else
          {
            cmd.CommandText = "DELETE FROM RuleLookupColumns WHERE ID = @ColumnID";
            cmd.CommandType = CommandType.Text;
          }

          // The same parameter name is used by all four delete statements.
          cmd.Parameters.AddWithValue("@ColumnID", columnId);

          using (SqlDataReader dr = cmd.ExecuteReader())
          {
            // Zero affected rows, for example for an ID that is not in the table, returns false
            // rather than throwing.
            retVal = (dr.RecordsAffected > 0);
          }
        }
      }
      return retVal;
    }

    /// <summary>
    /// Adds a custom calculation
    /// </summary>
    /// <param name="calc">The custom calculation to save back to the server</param>
    public void AddCustomCalculation(CustomCalculation calc)
    {
      // The insert returns the new identity through OUTPUT INSERTED.ID, so no second query is
      // needed to find it.
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (
          SqlCommand cmd =
            new SqlCommand(
              "INSERT INTO RuleCustomCalculations (Name, Calculation, UsedDimension, PreRoundingDirection, PreRoundingPrecision, PostRoundingDirection, PostRoundingPrecision, BackendName) "
              + "OUTPUT INSERTED.ID "
              + "VALUES (@Name, @Calculation, @UsedDimension, @PreRoundingDirection, @PreRoundingPrecision, @PostRoundingDirection, @PostRoundingPrecision, @BackendName)",
              con))
        {
          AddCustomCalculationParameters(cmd, calc);
          // The new ID is written back into the object the caller passed in, so a later
          // UpdateCustomCalculation on the same object targets the inserted row.
          calc.ID = Convert.ToInt32(cmd.ExecuteScalar()); // read the identity from the insert
        }
      }
    }

    /// <summary>
    /// Updates a custom calculation
    /// </summary>
    /// <param name="calc">The calculation to update</param>
    public void UpdateCustomCalculation(CustomCalculation calc)
    {
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (
          SqlCommand cmd =
            new SqlCommand(
              "UPDATE RuleCustomCalculations SET Name = @Name, Calculation = @Calculation, UsedDimension = @UsedDimension, "
              + "PreRoundingDirection = @PreRoundingDirection, PreRoundingPrecision = @PreRoundingPrecision, PostRoundingDirection = @PostRoundingDirection, "
              + "PostRoundingPrecision = @PostRoundingPrecision, BackendName = @BackendName WHERE ID = @ID", con))
        {
          AddCustomCalculationParameters(cmd, calc);
          // calc.ID must be the value set by AddCustomCalculation or loaded from the database; an
          // ID that matches no row updates nothing and reports no error.
          cmd.Parameters.AddWithValue("@ID", calc.ID);
          // The affected row count is discarded, unlike the rule lookup column methods.
          cmd.ExecuteNonQuery();
        }
      }
    }

    /// <summary>
    /// Helper method for the custom calculation executors, adds the properties of the calculation to the command
    /// </summary>
    /// <param name="command">The command to add the parameters to</param>
    /// <param name="calc">The calculation to extract the properties from</param>
    private static void AddCustomCalculationParameters(SqlCommand command, CustomCalculation calc)
    {
      // Both the insert and the update refer to these same eight parameter names, so a new column
      // has to be added to both SQL strings and here.
      command.Parameters.AddWithValue("@Name", calc.Name);
      // The Calculation column is filled from the Variable property, and UsedDimension from
      // Dimension.
      command.Parameters.AddWithValue("@Calculation", calc.Variable);
      command.Parameters.AddWithValue("@UsedDimension", calc.Dimension);
      command.Parameters.AddWithValue("@PreRoundingDirection", calc.PreRoundingDirection);
      command.Parameters.AddWithValue("@PreRoundingPrecision", calc.PreRoundingPrecision);
      command.Parameters.AddWithValue("@PostRoundingDirection", calc.PostRoundingDirection);
      command.Parameters.AddWithValue("@PostRoundingPrecision", calc.PostRoundingPrecision);
      command.Parameters.AddWithValue("@BackendName", calc.BackendName);
    }

    /// <summary>
    /// Deletes a custom calculation from the PPlus database
    /// </summary>
    /// <param name="calculationID">ID of the calculation to delete</param>
    public void DeleteCustomCalculation(int calculationID)
    {
      // Only the calculation row itself is deleted; nothing else is removed by this statement.
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (SqlCommand cmd = new SqlCommand("DELETE FROM RuleCustomCalculations WHERE ID = @CalculationID", con))
        {
          cmd.Parameters.AddWithValue("@CalculationID", calculationID);
          // Deleting an ID that does not exist completes without error.
          cmd.ExecuteNonQuery();
        }
      }
    }

    /// <summary>
    /// Saves the records from a RuleLookupDimRecordList back to the server
    /// </summary>
    /// <param name="dimRecordList">The list of dimensional table records to save back to the server</param>
    public void AddRuleLookupDimRecordList(RuleLookupDimRecordList dimRecordList)
    {
      // A single connection and command are used for the whole list; each record is written by its
      // own insert statement.
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (SqlCommand cmd = con.CreateCommand())
        {
          // Pricing lookups go to dimpricing, and all other use types go to DimAttrPricing; both
          // inserts use the same parameter names, so the binding loop below serves either table.
          if (dimRecordList.ParentLookup.UseType == RuleLookupUseTypes.PartPricing)
          {
            cmd.CommandText =
              "INSERT INTO dimpricing (ID, PRICECODE, WIDTH, HEIGHT, PRICE, fldDesc, GroupID, TotalWidthAndHeight, PriceBook) " +
              "VALUES (@ID, @Code, @Width, @Height, @AttrValue, @fldDesc, @GroupID, @TotalWidthAndHeight, @PriceBook)";
          }
          else
          {
            cmd.CommandText =
              "INSERT INTO DimAttrPricing (ID, Code, Width, Height, AttrValue, fldDesc, GroupID, TotalWidthAndHeight, PriceBook) " +
              "VALUES (@ID, @Code, @Width, @Height, @AttrValue, @fldDesc, @GroupID, @TotalWidthAndHeight, @PriceBook)";
          }

          // Records are inserted in list order; an empty list opens the connection and inserts
          // nothing.
          foreach (RuleLookupDimRecord dimRecord in dimRecordList)
          {
            // Parameters are cleared on each pass because the same command object is reused and
            // the names would otherwise be added twice.
            cmd.Parameters.Clear();
            // The record's GUID is used as the row ID, so the caller supplies the key instead of
            // the database generating it.
            cmd.Parameters.AddWithValue("@ID", dimRecord.GUID);
            // A null price code is stored as an empty string.
            cmd.Parameters.AddWithValue("@Code", dimRecord.PriceCode ?? string.Empty);
            cmd.Parameters.AddWithValue("@Width", dimRecord.Width);
            cmd.Parameters.AddWithValue("@Height", dimRecord.Height);

            // The choice between pricing and non-pricing binding must match the table chosen
            // above, and both checks read the same ParentLookup.UseType.
            if (dimRecordList.ParentLookup.UseType == RuleLookupUseTypes.PartPricing)
            {
              cmd.Parameters.Add("@fldDesc", SqlDbType.NVarChar).Value = DBNull.Value;
              // Pricing stores a numeric price. AttrValue is parsed with the invariant culture, so
              // "12.50" is read as 12.5 on any locale. Text that is not a number makes double.Parse
              // throw partway through the list, and the rows already inserted stay because no
              // transaction is used. The value is parsed directly as a double, so 12.1 is not
              // widened from single precision.
              cmd.Parameters.AddWithValue("@AttrValue", double.Parse(dimRecord.AttrValue, CultureInfo.InvariantCulture));
            }
            else
            {
              // Non-pricing rows keep the value as text and store a null description as an empty
              // string.
              cmd.Parameters.AddWithValue("@fldDesc", dimRecord.Description ?? string.Empty);
              cmd.Parameters.AddWithValue("@AttrValue", dimRecord.AttrValue);
            }

            cmd.Parameters.AddWithValue("@GroupID", dimRecord.GroupID);
            cmd.Parameters.AddWithValue("@TotalWidthAndHeight", dimRecord.TotalWidthAndHeight);
            cmd.Parameters.AddWithValue("@PriceBook", dimRecord.PriceBookID);

            // Each row is committed on its own, so a failure on one record leaves the earlier
            // records in the table.
            cmd.ExecuteNonQuery();
          }
        }
      }
    }

    /// <summary>
    /// Deletes all records in the database for the lookup identified
    /// </summary>
    /// <param name="groupID">The lookup table group to delete the records for</param>
    public void DeleteRuleLookupDimRecords(int groupID)
    {
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        // Only DimAttrPricing rows of the group are removed; rows inserted into dimpricing for
        // pricing lookups are not touched by this statement.
        using (SqlCommand cmd = new SqlCommand("DELETE FROM DimAttrPricing WHERE GroupID = @GroupID", con))
        {
          cmd.Parameters.AddWithValue("@GroupID", groupID);
          cmd.ExecuteNonQuery();
        }
      }
    }

    /// <summary>
    /// Saves the records from a RuleLookupAttrRecordList back to the server
    /// </summary>
    /// <param name="attrRecordList">The list of non-dimensional records stored in the list</param>
    public void AddRuleLookupAttrRecordList(RuleLookupAttrRecordList attrRecordList)
    {
      // The insert text is chosen once, and a new command is created for each record on the shared
      // connection.
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        // Row numbers start at 1 for every call and follow the list's enumeration order; three
        // records are numbered 1, 2 and 3.
        int rowNumber = 0;

        string sqlInsert = string.Empty;

        // Pricing lookups go to AttrPricingN, which stores the third attribute as Pricecode and a
        // numeric Price; other use types go to AttributesN with three attributes and a text value.
        if (attrRecordList.ParentLookup.UseType == RuleLookupUseTypes.PartPricing)
        {
          sqlInsert = "INSERT INTO [dbo].[AttrPricingN] ([GroupID],[RowNumber],[Attr1],[Attr2],[Pricecode],[Price]) VALUES " +
            "(@groupId, @rowNumber, @attr1, @attr2, @pricecode, @price)";
        }
        else
        {
          sqlInsert = "INSERT INTO [dbo].[AttributesN] ([GroupID],[RowNumber],[Attr1],[Attr2],[Attr3],[AttrValue]) VALUES " +
                "(@groupId, @rowNumber, @attr1, @attr2, @attr3, @attrValue)";
        }

        foreach (RuleLookupAttrRecord attrRecord in attrRecordList)
        {
          // Incremented before the insert, so the first row is numbered 1, not 0.
          rowNumber++;

          // Creating the command inside the loop gives each record a fresh parameter collection.
          using (SqlCommand cmd = new SqlCommand(sqlInsert, con))
          {
            cmd.Parameters.AddWithValue("@groupId", attrRecord.GroupID);
            cmd.Parameters.AddWithValue("@rowNumber", rowNumber);
            cmd.Parameters.AddWithValue("@attr1", attrRecord.Attr1);
            cmd.Parameters.AddWithValue("@attr2", attrRecord.Attr2);

            if (attrRecordList.ParentLookup.UseType == RuleLookupUseTypes.PartPricing)
            {
              // For pricing the record's Attr3 carries the price code, and AttrValue is parsed
              // with the invariant culture, so "7.25" becomes 7.25 on any locale and non-numeric
              // text throws.
              cmd.Parameters.AddWithValue("@pricecode", attrRecord.Attr3);
              cmd.Parameters.AddWithValue("@price", double.Parse(attrRecord.AttrValue, CultureInfo.InvariantCulture));
            }
            else
            {
              cmd.Parameters.AddWithValue("@attr3", attrRecord.Attr3);
              cmd.Parameters.AddWithValue("@attrValue", attrRecord.AttrValue);
            }

            // Rows are inserted one at a time without a transaction, so an exception leaves the
            // rows inserted before it.
            cmd.ExecuteNonQuery();
          }
        }
      }
    }

    /// <summary>
    /// Deletes all records in the database for the lookup identified
    /// </summary>
    /// <param name="groupId">The lookup table to delete the records for</param>
    public void DeleteRuleLookupAttrRecords(int groupId)
    {
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();
        using (
          SqlCommand cmd =
            new SqlCommand(
              "DELETE FROM Attributes WHERE GroupId = @groupId; DELETE FROM AttributesN WHERE GroupId = @groupId", con))
        {
          cmd.CommandType = CommandType.Text;
          cmd.Parameters.AddWithValue("@groupId", groupId);
          cmd.ExecuteNonQuery();
        }
      }
    }

    /// <summary>
    /// Deletes all records in the database, and optionally the AttrPricingN table,
    /// for a specific table in a price book.
    /// </summary>
    /// <param name="tableName">Name of the lookup table to remove records for</param>
    /// <param name="priceBookId">Price book of the lookup table</param>
    /// <param name="groupId">The model id of the the lookup table</param>
    public void DeleteRuleLookupPricingAttrRecords(string tableName, int priceBookId, int groupId)
    {
      using (SqlConnection con = new SqlConnection(m_sPPlusConnectionString))
      {
        con.Open();

        // This first statement removes AttrPricing rows matched by name and price book that have
        // GroupID 0; it runs for every call.
        string sql = "DELETE FROM AttrPricing WHERE Pricecode = @Name and PriceBook = @PriceBookID and GroupID = 0";

        // With groupId 0 only the name-based delete runs; with groupId 7 the batch also deletes
        // group 7 from AttrPricingN and AttrPricing.
        if (groupId > 0)
        {
          sql += "; DELETE FROM AttrPricingN WHERE GroupID = @groupId; DELETE FROM AttrPricing WHERE GroupID = @groupId";
        }

        using (SqlCommand cmd = new SqlCommand(sql, con))
        {
          cmd.CommandType = CommandType.Text;
          cmd.Parameters.AddWithValue("@Name", tableName);
          cmd.Parameters.AddWithValue("@PriceBookID", priceBookId);
          // @groupId is bound even when the text does not reference it, so the same binding code
          // serves both forms of the batch.
          cmd.Parameters.AddWithValue("@groupId", groupId);
          cmd.ExecuteNonQuery();
        }
      }
    }

    #endregion

    #region IRulesDataAccess Members

    /// <summary>
    /// Adds a new DimAttrPricing group
    /// </summary>
    /// <param name="name">The name of the new group</param>
    /// <param name="groupID">The ID of the group (output)</param>
    public void AddDimAttrPricingGroup(string name, out int groupID)
    {
      using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
      {
        conn.Open();
        using (SqlCommand cmd = conn.CreateCommand())
        {
          // OUTPUT INSERTED.GroupID returns the generated group key from the same statement.
          cmd.CommandText = "INSERT INTO DimAttrPricingGroup (Name) OUTPUT INSERTED.GroupID VALUES (@Name)";
          cmd.Parameters.AddWithValue("@Name", name);
          // The cast requires GroupID to come back as an int; any other numeric type would throw
          // an InvalidCastException.
          groupID = (int)cmd.ExecuteScalar();
        }
      }
    }

    /// <summary>
    /// Updates a DimAttrPricing group in the PPlus database
    /// </summary>
    /// <param name="name">New name of the group</param>
    /// <param name="groupID">ID of the group to update</param>
    public void UpdateDimAttrPricingGroup(string name, int groupID)
    {
      using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
      {
        conn.Open();
        using (SqlCommand cmd = conn.CreateCommand())
        {
          cmd.CommandText = "UPDATE DimAttrPricingGroup SET Name = @Name WHERE GroupID = @GroupID";
          cmd.Parameters.AddWithValue("@GroupID", groupID);
          cmd.Parameters.AddWithValue("@Name", name);
          cmd.ExecuteNonQuery();
        }
      }
    }

    /// <summary>
    /// Deletes a Rule Dim Lookup Table Group from the PPLus database
    /// </summary>
    /// <param name="groupID">ID of the group to delete</param>
    public void DeleteDimAttrPricingGroup(int groupID)
    {
      using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
      {
        conn.Open();
        using (SqlCommand cmd = conn.CreateCommand())
        {
          cmd.CommandText = "DELETE FROM dbo.DimAttrPricingGroup WHERE GroupID = @GroupID";
          cmd.Parameters.AddWithValue("@GroupID", groupID);
          cmd.ExecuteNonQuery();
        }
      }
    }

    public void AddRuleLookupAttributesGroup(string name, out int groupID, RuleLookupUseTypes useType)
    {
      // The out value is set to 0 first so it is assigned even if the reader returns no row.
      groupID = 0;

      using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
      {
        conn.Open();

        string sqlInsert = string.Empty;

        // Pricing groups are created in AttrPricingGroup and all other use types in
        // AttributesGroup; both tables take the same columns.
        if (useType == RuleLookupUseTypes.PartPricing)
        {
          sqlInsert = "INSERT INTO AttrPricingGroup (Name, AttributesFormat) OUTPUT INSERTED.GroupID VALUES (@name, @attributesFormat) ";
        }
        else
        {
          sqlInsert = "INSERT INTO AttributesGroup (Name, AttributesFormat) OUTPUT INSERTED.GroupID VALUES (@name, @attributesFormat) ";
        }

        using (SqlCommand cmd = new SqlCommand(sqlInsert, conn))
        {
          cmd.Parameters.AddWithValue("@name", name);
          // New groups are always created with the N-dimensional attributes format.
          cmd.Parameters.AddWithValue("@attributesFormat", Convert.ToInt32(AttributesTableFormat.NDimensional));

          using (SqlDataReader dr = cmd.ExecuteReader())
          {
            // A single-row insert with OUTPUT yields one row, so the loop assigns groupID once; if
            // several rows came back, the last one would win.
            while (dr.Read())
            {
              groupID = (int)dr["GroupID"];
            }
          }
        }
      }
    }

    /// <summary>
    /// Updates a Rule lookup table attributes group
    /// </summary>
    /// <param name="name">New name of the table</param>
    /// <param name="groupID">ID of the table to update</param>
    /// <param name="useType">Specifies whether a Price Code or Rule table</param>
    public void UpdateRuleLookupAttributesGroup(string name, int groupID, RuleLookupUseTypes useType)
    {
      using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
      {
        conn.Open();

        string sqlUpdate = string.Empty;

        if (useType == RuleLookupUseTypes.PartPricing)
        {
          // Besides renaming, the update also sets the format to N-dimensional, so a group stored
          // with another format is converted by this call.
          sqlUpdate = "UPDATE AttrPricingGroup SET Name=@name, AttributesFormat=@attributesFormat WHERE GroupID=@groupID";
        }
        else
        {
          sqlUpdate = "UPDATE AttributesGroup SET Name=@name, AttributesFormat=@attributesFormat WHERE GroupID=@groupID";
        }

        using (SqlCommand cmd = new SqlCommand(sqlUpdate, conn))
        {
          cmd.Parameters.AddWithValue("@name", name);
          // The format is fixed here rather than taken from the caller, which matches the value
          // AddRuleLookupAttributesGroup stores.
          cmd.Parameters.AddWithValue("@attributesFormat", Convert.ToInt32(AttributesTableFormat.NDimensional));
          cmd.Parameters.AddWithValue("@groupID", groupID);
          cmd.ExecuteNonQuery();
        }
      }
    }

    /// <summary>
    /// Provides a list of all of the attribute groups ids and names
    /// </summary>
    /// <returns>List of AttributesGroup entries for each group of the requested table type</returns>
    public List<AttributesGroup> GetAllAttributeGroups(PricingType tableType)
    {
      List<AttributesGroup> groups = new List<AttributesGroup>();

      // Stays empty for a PricingType not handled below; executing a command with empty
      // CommandText makes ExecuteReader throw an InvalidOperationException.
      string sqlCommandText = string.Empty;

      // Every query returns the same five column names, and tables without a format or a lookup
      // link select NULL for them, so one reading loop handles every type.
      switch (tableType)
      {
        case PricingType.DimAttr:
          // HasLookup is non-null when a pricing lookup with the listed LookupType refers to the
          // group through the left join.
          sqlCommandText =
            "SELECT AttrPricingGroup.GroupID, AttrPricingGroup.Name, AttrPricingGroup.TableType, AttrPricingGroup.AttributesFormat, PricingLookupsIdentityID.ID AS HasLookup "
            + "FROM AttrPricingGroup "
            + "LEFT OUTER JOIN PricingLookupsIdentityID ON PricingLookupsIdentityID.GroupID = AttrPricingGroup.GroupID AND PricingLookupsIdentityID.LookupType = 2 ";
          break;

        case PricingType.Dimensional:
          sqlCommandText =
            "SELECT DimPricingGroup.GroupID, DimPricingGroup.Name, DimPricingGroup.TableType, NULL as AttributesFormat, PricingLookupsIdentityID.ID AS HasLookup "
            + "FROM DimPricingGroup "
            + "LEFT OUTER JOIN PricingLookupsIdentityID ON PricingLookupsIdentityID.GroupID = DimPricingGroup.GroupID AND PricingLookupsIdentityID.LookupType IN (1,3) ";
          break;

        case PricingType.NonDim:
          // Non-dimensional groups select NULL for HasLookup, so their entries always have
          // HasLookup false.
          sqlCommandText =
            "SELECT NonDimPricingGroup.GroupID, NonDimPricingGroup.Name, NonDimPricingGroup.TableType, NULL as AttributesFormat, NULL AS HasLookup "
            + "FROM NonDimPricingGroup ";
          break;

        case PricingType.Attribute:
          // A group counts as having a lookup if a drawing parameter table, a rule table or a BOM
          // table of the matching type refers to it; the CASE turns any of those matches into 1.
          sqlCommandText =
            @"SELECT AttributesGroup.GroupID, AttributesGroup.Name, AttributesGroup.TableType, AttributesGroup.AttributesFormat, "
            +
            "CASE WHEN DrawingParameterLookupTables.ID IS NOT NULL THEN 1 WHEN RuleLookupTables.ID IS NOT NULL THEN 1 WHEN BOM_LookupTables.blt_ID IS NOT NULL THEN 1 ELSE NULL END AS HasLookup "
            + "FROM AttributesGroup LEFT OUTER JOIN DrawingParameterLookupTables ON DrawingParameterLookupTables.GroupID = AttributesGroup.GroupID " +
            "LEFT OUTER JOIN RuleLookupTables ON RuleLookupTables.GroupID = AttributesGroup.GroupID AND RuleLookupTables.LookupType = 2 " +
            "LEFT OUTER JOIN BOM_LookupTables ON BOM_LookupTables.blt_GroupID = AttributesGroup.GroupID AND BOM_LookupTables.blt_Type = 2 ";
          break;

        case PricingType.DimAttribute:
          // The dimensional attribute groups check rule lookups with the listed lookup types and
          // BOM tables whose blt_Type is anything other than 2.
          sqlCommandText =
            "SELECT DimAttrPricingGroup.GroupID, DimAttrPricingGroup.Name, DimAttrPricingGroup.TableType, NULL as AttributesFormat, "
            + "CASE WHEN RuleLookupTables.ID IS NOT NULL THEN 1 WHEN BOM_LookupTables.blt_ID IS NOT NULL THEN 1 ELSE NULL END AS HasLookup "
            + "FROM DimAttrPricingGroup "
            + "LEFT OUTER JOIN RuleLookupTables ON RuleLookupTables.GroupID = DimAttrPricingGroup.GroupID AND RuleLookupTables.LookupType IN (1,3) "
            + "LEFT OUTER JOIN BOM_LookupTables ON BOM_LookupTables.blt_GroupID = DimAttrPricingGroup.GroupID AND BOM_LookupTables.blt_Type <> 2 ";
          break;
      }

      // The connection is opened only after the SQL text is chosen, so each call runs exactly one
      // query.
      using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
      {
        conn.Open();
        using (SqlCommand cmd = new SqlCommand(sqlCommandText, conn))
        {
          using (SqlDataReader dr = cmd.ExecuteReader())
          {
            while (dr.Read())
            {
              AttributesGroup newLookup = new AttributesGroup();
              // The requested type is stamped on every entry, since the query results do not carry
              // it.
              newLookup.GroupType = tableType;
              newLookup.GroupId = (int)dr["GroupID"];
              newLookup.Name = dr["Name"].ToString();
              // A NULL TableType leaves the entry's TableType at its default value.
              if (dr["TableType"] != DBNull.Value)
              {
                newLookup.TableType = dr["TableType"].ToString();
              }

              // The format is stored as an integer, read through ToString and Convert.ToInt32 so
              // any numeric column type is accepted.
              if (dr["AttributesFormat"] != DBNull.Value)
              {
                newLookup.AttributeFormat = (AttributesTableFormat)Convert.ToInt32(dr["AttributesFormat"].ToString());
              }
              else
              {
                // The queries that select NULL as AttributesFormat always produce the Dimensional
                // format here.
                newLookup.AttributeFormat = AttributesTableFormat.Dimensional;
              }

              // Any non-null HasLookup value, whether a lookup ID or the CASE result 1, marks the
              // group as in use.
              newLookup.HasLookup = (dr["HasLookup"] != DBNull.Value);

              groups.Add(newLookup);
            }
          }
        }
      }

      // Entries are sorted by group ID after reading; OrderBy is stable, so entries with the same
      // ID keep the order the reader returned them in.
      return groups.OrderBy(x => x.GroupId).ToList();
    }
    #endregion IRulesDataAccess Members
  }
}
