using System;
using System.Text;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlTypes;
using System.Xml.Serialization;
using ZALDETIA.Services.Data;
using ZALDETIA.Services.MessageFormats;
using ZALDETIA.Language;

namespace WeltaRiaEditor {
  /// <summary>
  /// Class to hold a row in TableRuleLookupAttrRecords; associated with a live rule lookup loaded in the rule editor
  /// </summary>
  public class RuleLookupAttrRecordList : System.ComponentModel.BindingList<RuleLookupAttrRecord> {

    // Constants

    // This is the delimiter used when saving and loading multiple attributes to the single Attr1, Attr2, or Attr3 database fields.
    // 'AttrValue' holds a single attribute; the other three fields can hold up to 4 attributes each and must be concatenated here.
    private const string FieldValueDelimiter = "||";

    // This is the maximum number of characters which can be stored in one of the attribute database fields (Attr1, Attr2, Attr3, and AttrValue)
    private const int AttributeFieldCharacterLimit = 254;

    #region Properties

    /// <summary>
    /// The RuleLookup object this data represents
    /// </summary>
    public RuleLookup ParentLookup { get; set; }
    /// <summary>
    /// The actual data being viewed in the RuleLookup editor interface
    /// </summary>
    public string[,] CellValues { get; set; }

    #endregion Properties

    // Empty constructor
    public RuleLookupAttrRecordList() {
      ParentLookup = new RuleLookup() { LookupType = RuleLookupTypes.Attribute };
    }

    #region Conversion functions (between CellValues and this object)

    /// <summary>
    /// Converts the currently loaded rows into a CellValues array for the editor quicklist.
    /// </summary>
    public void ConvertRowsToCellValues() {
      CellValues = new string[this.Count, GetTotalColumnCount()];
      Dictionary<AttributeFields, List<int>> ColumnsPerField = GetColumnsPerField(true);
      List<int> ValueAttr1Columns = ColumnsPerField[AttributeFields.Attr1];
      List<int> ValueAttr2Columns = ColumnsPerField[AttributeFields.Attr2];
      List<int> ValueAttr3Columns = ColumnsPerField[AttributeFields.Attr3];
      List<int> AttrValueColumns = ColumnsPerField[AttributeFields.AttrValue];

      for (int i = 0; i < this.Count; i++) {
        RuleLookupAttrRecord row = this[i];

        ConvertRowFieldToCellValues(i, row.Attr1, ValueAttr1Columns);
        ConvertRowFieldToCellValues(i, row.Attr2, ValueAttr2Columns);
        ConvertRowFieldToCellValues(i, row.Attr3, ValueAttr3Columns);
        ConvertRowFieldToCellValues(i, row.AttrValue, AttrValueColumns);
      }
    }

    /// <summary>
    /// Converts the contents of the CellValues cell array into rows and replaces the BindingList with these rows.
    /// </summary>
    public void ConvertCellValuesToRows() {
      this.Clear();
      Dictionary<AttributeFields, List<int>> ColumnsPerField = GetColumnsPerField(false);
      List<int> ValueAttr1Columns = ColumnsPerField[AttributeFields.Attr1];
      List<int> ValueAttr2Columns = ColumnsPerField[AttributeFields.Attr2];
      List<int> ValueAttr3Columns = ColumnsPerField[AttributeFields.Attr3];
      List<int> AttrValueColumns = ColumnsPerField[AttributeFields.AttrValue];

      for (int row = 0; row < CellValues.GetLength(0); row++) {
        RuleLookupAttrRecord record = new RuleLookupAttrRecord();
        record.Attr1 = BuildAttributeField(row, ValueAttr1Columns);
        record.Attr2 = BuildAttributeField(row, ValueAttr2Columns);
        record.Attr3 = BuildAttributeField(row, ValueAttr3Columns);
        record.AttrValue = BuildAttributeField(row, AttrValueColumns);
        record.GroupID = ParentLookup.GroupID;
        record.ID = Guid.NewGuid();
        this.Add(record);
      }
    }

    #endregion Conversion functions (between CellValues and this object)

    #region Validation

    /// <summary>
    /// Attempts to indicate why the lookup table couldn't be saved.
    /// </summary>
    /// <param name="badRows">If the data is rows-based, this indicates the bad rows (if any).</param>
    /// <param name="badCells">If the data is cell-based, this indicates the bad cells (if any).</param>
    /// <returns>Error message shown to the user.</returns>
    public string Validate(out List<int> badRows, out List<Tuple<int, int>> badCells) {
      // This lookup can/should only be used directly from the data editor, not from a rule.
      if (CellValues == null || CellValues.GetLength(0) != this.Count) {
        // Somehow a lookup table was trying to be saved that has not been through the rule lookup data editor.
        // Only editor-loaded lookup tables (which have a CellValues object to represent the data separate from the Database's rows)
        // can be saved here.
        throw new InvalidOperationException();
      }

      //
      // Store and run through error checks
      //
      badRows = new List<int>();
      badCells = new List<Tuple<int, int>>();
      
      // Check lookup table has columns (and output column if used)
      if (ParentLookup.Columns.Count == 0 && !UsesBuiltInOutputColumn()) {
        return PKToolsBusinessLogic.Strings.MessageLookupTableMustHaveColumns;
      }
      
      // Check for null or empty attrvalue, attr1, attr2, attr3
      List<Tuple<int, int>> badlyIndexedCells = FindEmptyCells();
      if (badlyIndexedCells.Count != 0) {
        badCells = badlyIndexedCells;
        return PKToolsBusinessLogic.Strings.MessageLookupTableEveryCellMustHaveValue;
      }

      // Check for the field value delimiter in cell data
      badlyIndexedCells = FindCellsWithDelimiter();
      if (badlyIndexedCells.Count != 0) {
        badCells = badlyIndexedCells;
        return string.Format(PKToolsBusinessLogic.Strings.MessageLookupTableCellHasDelimiter, FieldValueDelimiter);
      }

      // Check for cell data types that don't match their columns
      // - broken links
      List<int> badColumnIndexes = FindColumnsWithBrokenLinks();
      if (badColumnIndexes.Count != 0) {
        badCells = GetCellsFromColumns(badColumnIndexes);
        return PKToolsBusinessLogic.Strings.MessageLookupTableHasInvalidColumn;
      }
      // - unsupported types
      badColumnIndexes = FindUnsupportedColumns();
      if (badColumnIndexes.Count != 0) {
        badCells = GetCellsFromColumns(badColumnIndexes);
        return PKToolsBusinessLogic.Strings.MessageLookupTableHasUnsupportedColumn;
      }
      
      // Check for duplicate rows
      badRows = FindDuplicateRows();
      if (badRows.Count != 0) { 
        return PKToolsBusinessLogic.Strings.MessageLookupTableDuplicateRows;
      }

      // Check for values too long
      badlyIndexedCells = FindCellsWithTooManyCharacters();
      if (badlyIndexedCells.Count != 0) {
        badCells = badlyIndexedCells;
        return string.Format(PKToolsBusinessLogic.Strings.MessageLookupTableCellTooLong, AttributeFieldCharacterLimit);
      }
      // Runs over the record list, not CellValues. It therefore measures whatever rows were last
      // converted.
      badRows = FindRowsWithTooManyCharacters();
      if (badRows.Count != 0) {
        return PKToolsBusinessLogic.Strings.MessageLookupTableRowTooLong;
      }

      return null;
    }

    #endregion Validation

    #region Field-specific values and logic

    private enum AttributeFields { Attr1 = 0, Attr2 = 1, Attr3 = 2, AttrValue = 3 }

    // Static functions to centralize code that probably needs to be duplicated elsewhere.

    /// <summary>
    /// Mirrors RuleLookup.AllowedColumnTypes, which is not exposed to the editor.
    /// </summary>
    public static List<RuleLookupColumnTypes> GetAllowedColumnTypes(RuleLookupUseTypes useType) {
      List<RuleLookupColumnTypes> AllowedColumnTypes = new List<RuleLookupColumnTypes>();
      AllowedColumnTypes.Add(RuleLookupColumnTypes.SimpleRuleQuestion);
      if (useType != RuleLookupUseTypes.QuestionFiltering) {
        AllowedColumnTypes.Add(RuleLookupColumnTypes.Template);
        AllowedColumnTypes.Add(RuleLookupColumnTypes.GrilleApp);
        AllowedColumnTypes.Add(RuleLookupColumnTypes.GrillePattern);
      }
      if (useType == RuleLookupUseTypes.Limitations || useType == RuleLookupUseTypes.QuestionAnswerSetting ||
        useType == RuleLookupUseTypes.QuestionDefaultAnswerSetting || useType == RuleLookupUseTypes.Pricing ||
        useType == RuleLookupUseTypes.BillOfMaterials) {
        AllowedColumnTypes.Add(RuleLookupColumnTypes.RuleLookup);
      }
      if (useType == RuleLookupUseTypes.DrawingParameterValues) {
        AllowedColumnTypes.Add(RuleLookupColumnTypes.DrawingParameter);
      }
      if (useType == RuleLookupUseTypes.Pricing) {
        AllowedColumnTypes.Add(RuleLookupColumnTypes.MullValue);
      }
      if (useType == RuleLookupUseTypes.BillOfMaterials) {
        AllowedColumnTypes.Add(RuleLookupColumnTypes.MullOption);
        AllowedColumnTypes.Add(RuleLookupColumnTypes.MullOrientation);
        AllowedColumnTypes.Add(RuleLookupColumnTypes.MullType);
      }
      return AllowedColumnTypes;
    }

    /// <summary>
    /// Mirrors QuestionsForRule.AllowedColumnQuestionTypes, which is not exposed to the editor.
    /// </summary>
    public static List<SimpleRuleQuestionTypes> GetAllowedColumnQuestionTypes(RuleLookupUseTypes useType) {
      List<SimpleRuleQuestionTypes> AllowedColumnQuestionTypes = new List<SimpleRuleQuestionTypes>();
      AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.WindowQuestion);
      AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.WrappingQuestion);
      AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.GrilleAppQuestion);
      AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.GrillePatternQuestion);

      // LayoutQuestions are not allowed in lookup results for drawing parameter values, pricing, or bill of materials
      if (useType != RuleLookupUseTypes.DrawingParameterValues && useType != RuleLookupUseTypes.Pricing &&
        useType != RuleLookupUseTypes.BillOfMaterials)
        AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.LayoutQuestion);

      // MullValueQuestions are only allowed in BillOfMaterials lookups
      if (useType == RuleLookupUseTypes.BillOfMaterials)
        AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.MullValue);
      
      // ExtensibleMullQuestions are only allowed in bill of materials lookups
      if (useType == RuleLookupUseTypes.BillOfMaterials)
        AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.ExtensibleMullQuestion);

      // WindowDimension are not allowed in lookup results for question filtering
      if (useType != RuleLookupUseTypes.QuestionFiltering)
        AllowedColumnQuestionTypes.Add(SimpleRuleQuestionTypes.WindowDimension);

      return AllowedColumnQuestionTypes;
    }

    /// <summary>
    /// Mirrors QuestionsForRule.AllowsFreeTextQuestions, which is not exposed to the editor.
    /// </summary>
    public static bool AllowsFreeTextQuestions(RuleLookupUseTypes useType) {
      return useType != RuleLookupUseTypes.QuestionFiltering;
    }

    /// <summary>
    /// Mirrors QuestionsForRule.AllowedColumnTemplateTypes, which is not exposed to the editor.
    /// </summary>
    public static List<TemplateTypes> GetAllowedColumnTemplateTypes(RuleLookupUseTypes useType) {
      List<TemplateTypes> AllowedColumnQuestionTypes = new List<TemplateTypes>();
      AllowedColumnQuestionTypes.Add(TemplateTypes.Series);
      AllowedColumnQuestionTypes.Add(TemplateTypes.ProductType);
      AllowedColumnQuestionTypes.Add(TemplateTypes.Shape);
      AllowedColumnQuestionTypes.Add(TemplateTypes.BaseProductType);
      AllowedColumnQuestionTypes.Add(TemplateTypes.ProductConfiguration);
      if (useType == RuleLookupUseTypes.BillOfMaterials || useType == RuleLookupUseTypes.Pricing)
        AllowedColumnQuestionTypes.Add(TemplateTypes.SubUnitType);
      return AllowedColumnQuestionTypes;
    }

    // Calculate Column Indexes for fields, and the total column count

    /// <summary>
    /// Calculates a mapping between each lookup data column index and each of the attribute fields that column will save its data to.
    /// </summary>
    /// <param name="loading">True if mapping for loading rows from the database into cell values, false if mapping
    /// for saving rows from cell values back to the database</param>
    /// <returns>Dictionary from each attribute field to a list of all the lookup data column indexes whose data should be stored or loaded to/from that field</returns>
    private Dictionary<AttributeFields, List<int>> GetColumnsPerField(bool loading) {
      Dictionary<AttributeFields, List<int>> output = new Dictionary<AttributeFields, List<int>>();
      output.Add(AttributeFields.Attr1, new List<int>());
      output.Add(AttributeFields.Attr2, new List<int>());
      output.Add(AttributeFields.Attr3, new List<int>());
      output.Add(AttributeFields.AttrValue, new List<int>());
      AttributeFields[] perColumn = GetFieldPerColumn(loading);
      for (int i = 0; i < perColumn.Length; i++) {
        output[perColumn[i]].Add(i);
      }
      return output;
    }

    /// <summary>
    /// Calculates the attribute field used by each lookup data column
    /// </summary>
    /// <param name="loading">True if mapping for loading rows from the database into cell values, false if mapping
    /// for saving rows from cell values back to the database</param>
    /// <returns>List of the index-matched attribute fields each lookup data column's data should be saved to</returns>
    /// <remarks>
    /// This function represents the mapping from columns-to-fields. The reciprocal mapping, from fields-to-columns,
    /// is created in GetColumnsPerField, which uses the mapping calculated here to create lists of indexes.
    /// </remarks>
    private AttributeFields[] GetFieldPerColumn(bool loading) {
      bool hasOutputColumn = UsesBuiltInOutputColumn();
      AttributeFields[] output = new AttributeFields[GetTotalColumnCount()];
      // shouldn't occur, error already caught by validation rule; however,
      // just in case no columns exist we have effectively already computed
      // the index-to-attribute mapping, so return early
      if (output.Length == 0) return output;
      // If there is a dedicated output column, always put the data there
      if (hasOutputColumn) output[output.Length - 1] = AttributeFields.AttrValue;
      AttributeFields nextAttribute = AttributeFields.Attr1;
      for (int i = 0; i < ParentLookup.Columns.Count; i++) {
        if (ParentLookup.UseType == RuleLookupUseTypes.DrawingParameterValues &&
            ParentLookup.Columns[i].ColumnType == RuleLookupColumnTypes.DrawingParameter) {
          // If it's a Drawing Parameter Values lookup using a DrawingParameter column, its data is saved to the AttrValue field.
          output[i] = AttributeFields.AttrValue;
        } else if (ParentLookup.UseType == RuleLookupUseTypes.QuestionFiltering && i == ParentLookup.Columns.Count - 1) {
          // The last column of a question filter lookup must be used to save the "page name" to display text associated with the paged question
          output[i] = AttributeFields.AttrValue;
        } else {
          // If it's not an output column with special data, Normal data is assigned a field and passes the nextAttribute marker forward
          output[i] = nextAttribute;
          // The loading flag can change the cycle, so load and save mappings may differ for
          // Pricing lookups without a GroupID.
          nextAttribute = AdvanceField(nextAttribute, loading);
        }
      }
      return output;
    }

    /// <summary>
    /// Helper function for GetFieldPerColumn, not intended for use elsewhere; advances the attribute field assigned
    /// to each just-loaded column data.
    /// </summary>
    /// <param name="previous">Previously assigned attribute field</param>
    /// <param name="loading">True if mapping for loading rows from the database into cell values, false if mapping
    /// for saving rows from cell values back to the database</param>
    /// <returns>Next attribute field to use</returns>
    private AttributeFields AdvanceField(AttributeFields previous, bool loading) {
      switch (previous) {
        case AttributeFields.Attr1:
          return AttributeFields.Attr2;
        case AttributeFields.Attr2:
          if (SupportsAttr3(loading)) return AttributeFields.Attr3;
          else return AttributeFields.Attr1; // wrap around from Attr2 to Attr1 to Attr2...
        case AttributeFields.Attr3:
          return AttributeFields.Attr1; // then wraparound from Attr3 to Attr1 to Attr2...
        default:
          throw new ArgumentException();
      }
    }

    /// <summary>
    /// Determines whether the Attr3 field is allowed to be used by the data being loaded or saved.
    /// </summary>
    /// <param name="loading">True if the Attr3 field would be loading data from the database into cell values, and
    /// false if the data would be saved from cell values back to the database.</param>
    private bool SupportsAttr3(bool loading) {
      // For all lookups except Pricing lookups, the Attr3 loads and saves the same.
      if (ParentLookup.UseType != RuleLookupUseTypes.Pricing) {
        return true;
      } else {
        // For Pricing lookups:
        // If the lookup is a pricing-grid-specific lookup, then it supports attr3 both when loading and saving 
        if (ParentLookup.GroupID > 0) {
          return true;
        }
        // If the lookup is not grid specific, then it supports attr3 for saving but not loading
        else if (!loading) {
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// Determines if the current ParentLookup uses a "built in" (not user-set) column in which to store the result of
    /// the rule lookup's evaluation.
    /// </summary>
    public bool UsesBuiltInOutputColumn() {
      return UsesBuiltInOutputColumn(ParentLookup.UseType);
    }

    /// <summary>
    /// Determines if the specified lookup use type uses a "built in" (not user-set) column in which to store the result of
    /// the rule lookup's evaluation.
    /// </summary>
    /// <param name="useType">Lookup use type.</param>
    public static bool UsesBuiltInOutputColumn(RuleLookupUseTypes useType) {
      // QuestionFiltering lookups and DrawingParameterValue lookups don't use the "built in" 5th column to store results.
      if (useType == RuleLookupUseTypes.QuestionFiltering || useType == RuleLookupUseTypes.DrawingParameterValues) {
        return false;
      }
      return true;
    }
    #endregion Field-specific values and logic

    #region Length Calculation Helpers

    /// <summary>
    /// The total count includes the built-in output column when the use type has one. For example,
    /// three user columns give four grid columns.
    /// </summary>
    public int GetTotalColumnCount() {
      if (!UsesBuiltInOutputColumn()) return ParentLookup.Columns.Count;
      // built-in output column is stored in the final column
      return this.ParentLookup.Columns.Count + 1;
    }

    #endregion Length Calculation Helpers

    /// <summary>
    /// Determines if any empty (null or string.empty) cells exist in the CellValues
    /// array.
    /// </summary>
    private List<Tuple<int, int>> FindEmptyCells() {
      List<Tuple<int, int>> badCells = new List<Tuple<int, int>>();
      for (int row = 0; row < CellValues.GetLength(0); row++) {
        for (int col = 0; col < CellValues.GetLength(1); col++) {
          if (String.IsNullOrEmpty(CellValues[row, col])) {
            badCells.Add(new Tuple<int, int>(row, col));
          }
        }
      }
      return badCells;
    }

    private List<Tuple<int, int>> FindCellsWithTooManyCharacters() {
      List<Tuple<int, int>> badCells = new List<Tuple<int, int>>();
      for (int row = 0; row < CellValues.GetLength(0); row++) {
        for (int col = 0; col < CellValues.GetLength(1); col++) {
          if (CellValues[row, col] != null && CellValues[row, col].Length > AttributeFieldCharacterLimit) {
            badCells.Add(new Tuple<int, int>(row, col));
          }
        }
      }
      return badCells;
    }
    
    private List<Tuple<int, int>> FindCellsWithDelimiter() {
      List<Tuple<int, int>> badCells = new List<Tuple<int, int>>();
      for (int row = 0; row < CellValues.GetLength(0); row++) {
        for (int col = 0; col < CellValues.GetLength(1); col++) {
          if (CellValues[row, col] != null && CellValues[row, col].Contains(FieldValueDelimiter)) {
            badCells.Add(new Tuple<int, int>(row, col));
          }
        }
      }
      return badCells;
    }

    private List<int> FindRowsWithTooManyCharacters() {
      List<int> badRows = new List<int>();
      for (int i = 0; i < this.Count; i++) {
        RuleLookupAttrRecord record = this[i];
        if (record.Attr1.Length > AttributeFieldCharacterLimit || record.Attr2.Length > AttributeFieldCharacterLimit ||
          record.Attr3.Length > AttributeFieldCharacterLimit || record.AttrValue.Length > AttributeFieldCharacterLimit) {
          badRows.Add(i);
        }
      }
      return badRows;
    }

    /// <summary>
    /// Duplicate detection ignores case, because the dictionary uses an ordinal ignore-case
    /// comparer. The output column is never part of the key, since only user column indexes are
    /// used.
    /// </summary>
    private List<int> FindDuplicateRows() {
      // Determine indexes of the columns to consider
      List<int> pertinentColumns;
      // For DrawingParameterValues lookups, DrawingParameter columns hold outputs, so they are
      // left out of the compared key.
      if (ParentLookup.UseType == RuleLookupUseTypes.DrawingParameterValues) {
        // Don't consider DrawingParameter columns for this lookup type when finding duplicated input rows.
        // Must have at least one DrawingParameter column, and multiple parameters for same type of drawing, to
        // possibly have duplicate inputs, because the inputs would have to be the same across multiple rows.
        pertinentColumns = new List<int>();
        for (int i = 0; i < ParentLookup.Columns.Count; i++) {
          if (ParentLookup.Columns[i].ColumnType != RuleLookupColumnTypes.DrawingParameter) {
            pertinentColumns.Add(i);
          }
        }
      } else {
        // Otherwise assume all columns are pertinent.
        pertinentColumns = new List<int>();
        for (int i = 0; i < ParentLookup.Columns.Count; i++) pertinentColumns.Add(i);
      }

      List<int> badRowsMatched = new List<int>(); // contains indexes to both of a pair of rows that match each other, for each found matching pair
      Dictionary<string, int> rowIndexesByCriteria = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase); // contains rows of the pertinent cells
      for (int i = 0; i < CellValues.GetLength(0); i++) {
        StringBuilder stringbuilder = new StringBuilder();
        foreach (int j in pertinentColumns) {
          // Each cell is followed by the delimiter so that cell boundaries stay distinct. For
          // example, "a","bc" becomes "a||bc||" and "ab","c" becomes "ab||c||".
          stringbuilder.Append(CellValues[i, j]).Append(FieldValueDelimiter);
        }
        string criteria = stringbuilder.ToString();
        if (rowIndexesByCriteria.ContainsKey(criteria)) {
          // Add the previous matching row and the current row, if they're not already represented in the badRowsMatched collection.
          int previousMatch = rowIndexesByCriteria[criteria];
          // The first row of a duplicate group is added only once, even when three or more rows
          // match. For example, rows 0, 2 and 5 give [0, 2, 5].
          if (!badRowsMatched.Contains(previousMatch)) {
            badRowsMatched.Add(previousMatch);
          }
          badRowsMatched.Add(i);
        } else {
          rowIndexesByCriteria.Add(criteria, i); // This row's set of pertinent data hasen't been recorded yet
        }
      }
      return badRowsMatched;
    }

    /// <summary>
    /// Consider columns which are links to other object (rather than ordinary columns, like rules questions), and determine
    /// if they are using ids that are valid (e.g. if a question in column X is deleted, causing this lookup to error if
    /// it's ever evaluated).
    /// </summary>
    private List<int> FindColumnsWithBrokenLinks() {
      List<int> badColumnIndexes = new List<int>();
      for (int i = 0; i < ParentLookup.Columns.Count; i++) {
        RuleLookupColumn column = ParentLookup.Columns[i];
        switch (column.ColumnType) {
          case RuleLookupColumnTypes.Template: // Templates use the type, no link to be broken
          case RuleLookupColumnTypes.GrilleApp:
          case RuleLookupColumnTypes.GrillePattern:
          case RuleLookupColumnTypes.MullValue: // Cell contains an explicit value, no link to be broken
          case RuleLookupColumnTypes.MullOption: // Cell contains an explicit value, no link to be broken
          case RuleLookupColumnTypes.MullOrientation: // Cell contains an explicit value, no link to be broken
          case RuleLookupColumnTypes.MullType: // Cell contains an explicit value, no link to be broken
            break; // do nothing for these columns, passes validation of broken links by definition
          case RuleLookupColumnTypes.SimpleRuleQuestion:
            // A little extra missing-data checking here to make sure we can load a non-null simple rule question anyway.
            // The column type is defined by the Type, but both Type and ErrorOnLookup must be specified to pass this check.
            if (column.SRQ != null && column.SRQ.Type != SimpleRuleQuestionTypes.InvalidSimpleRuleQuestion &&
              !column.SRQ.ErrorOnLookup) continue; // passes validation of broken links
            badColumnIndexes.Add(i);
            break;
          case RuleLookupColumnTypes.RuleLookup:
            if (column.RangeLookup != null && column.RangeLookup.ID > 0 && !String.IsNullOrEmpty(column.RangeLookup.Name)) continue; // passes validation of broken links
            badColumnIndexes.Add(i);
            break;
          case RuleLookupColumnTypes.DrawingParameter:
            if (!String.IsNullOrEmpty(column.ParametricParameterName)) continue; // passes validation of broken links
            badColumnIndexes.Add(i);
            break;
          case RuleLookupColumnTypes.NotSet:
          default: // will be saved as a null value, fail as broken link
            badColumnIndexes.Add(i);
            break;
        }
      }
      return badColumnIndexes;
    }

    /// <summary>
    /// Consider columns which are not supported (e.g. templates of an unsupported type).
    /// </summary>
    private List<int> FindUnsupportedColumns() {
      List<int> unsupportedColumns = new List<int>();
      List<RuleLookupColumnTypes> allowedColumnTypes = GetAllowedColumnTypes(ParentLookup.UseType);
      List<SimpleRuleQuestionTypes> allowedQuestionTypes = GetAllowedColumnQuestionTypes(ParentLookup.UseType);
      List<TemplateTypes> allowedTemplateTypes = GetAllowedColumnTemplateTypes(ParentLookup.UseType);
      for (int i = 0; i < ParentLookup.Columns.Count; i++) {
        RuleLookupColumn column = ParentLookup.Columns[i];
        // Is column type supported by rule lookup type?
        if (!allowedColumnTypes.Contains(column.ColumnType)) {
          unsupportedColumns.Add(i);
        } else if (RuleLookupColumnTypes.SimpleRuleQuestion == column.ColumnType) {
          // If it's a question column, check that the specific question type is also supported
          if (column.SRQ == null || !allowedQuestionTypes.Contains(column.SRQ.Type)) {
            unsupportedColumns.Add(i);
          } else {
            // Also check the QuestionConditionType for FreeText questions
            switch (column.SRQ.QuestionConditionType) {
              case QuestionConditionTypes.AnswerQuestion:
              case QuestionConditionTypes.ValueQuestion:
                break;
              case QuestionConditionTypes.FreeTextValueQuestion:
              case QuestionConditionTypes.FreeTextAnswerQuestion:
                if (!AllowsFreeTextQuestions(ParentLookup.UseType))
                  unsupportedColumns.Add(i);
                break;
              default:
                unsupportedColumns.Add(i);
                break;
            }
          }
        } else if (RuleLookupColumnTypes.Template == column.ColumnType) {
          // If it's a Template column, check that the specific template type is also supported
          if (!allowedTemplateTypes.Contains(column.TemplateType))
            unsupportedColumns.Add(i);
        }
      }
      return unsupportedColumns;
    }

    /// <summary>
    /// Marks every row of each listed column so the whole column shows as bad.
    /// </summary>
    private List<Tuple<int, int>> GetCellsFromColumns(List<int> columnIndexes) {
      List<Tuple<int, int>> cellIndexes = new List<Tuple<int, int>>(this.Count);
      for (int row = 0; row < this.Count; row++) {
        foreach (int columnIndex in columnIndexes) {
          cellIndexes.Add(new Tuple<int, int>(row, columnIndex));
        }
      }
      return cellIndexes;
    }

    /// <summary>
    /// Splits a stored field on the delimiter and puts each piece into its column in order. If the
    /// field has fewer pieces than columns, the rest of the cells are left untouched (null in a new
    /// array). Extra pieces beyond the column count are dropped.
    /// </summary>
    private void ConvertRowFieldToCellValues(int rowIndex, string fieldValue, List<int> columnIndexes) {
      // StringSplitOptions.None keeps empty pieces, so positions stay aligned with the column
      // list.
      string[] splitFieldText = fieldValue.Split(new string[] { FieldValueDelimiter }, StringSplitOptions.None);
      for (int i = 0; i < columnIndexes.Count; i++) {
        if (i < splitFieldText.Length) {
          CellValues[rowIndex, columnIndexes[i]] = splitFieldText[i];
        } else {
          return;
        }
      }
    }

    /// <summary>
    /// Joins the cells mapped to one field with "||". With columns [2,4] holding "A" and "B" the
    /// result is "A||B". Validation already rejects cells containing the delimiter, so the split on
    /// load gives back the same cells.
    /// </summary>
    private string BuildAttributeField(int rowIndex, List<int> columnIndexes) {
      // A field with no mapped column still gets a value, because records must not hold null
      // attributes. Which placeholder is written depends on the lookup use type.
      if (columnIndexes.Count == 0) {
        if (ParentLookup.UseType == RuleLookupUseTypes.BillOfMaterials || ParentLookup.UseType == RuleLookupUseTypes.Pricing ||
          ParentLookup.UseType == RuleLookupUseTypes.QuestionAnswerSetting) {
          return string.Empty; // RuleLookupAttrRecords should not have null string attributes, so use empty string in place of null.
        } else {
          return "-";
        }
      }
      if (columnIndexes.Count == 1) {
        // A single mapped column is stored as is, with no delimiter. Empty cells are rejected by
        // validation before saving.
        return CellValues[rowIndex, columnIndexes[0]];
      } else {
        StringBuilder stringbuilder = new StringBuilder();
        foreach (int j in columnIndexes) {
          stringbuilder.Append(CellValues[rowIndex, j]).Append(FieldValueDelimiter);
        }
        // Trims the delimiter appended after the last cell, so "A||B||" becomes "A||B". This
        // branch only runs for two or more columns, so the builder always holds at least one
        // delimiter to remove.
        stringbuilder.Remove(stringbuilder.Length - FieldValueDelimiter.Length, FieldValueDelimiter.Length);
        return stringbuilder.ToString();
      }
    }
  }

  /// <summary>
  /// This class exists as part of the background process on each FormEditor Rules tab. 
  /// The data belonging to this class is loaded from the TableRuleLookupAttrRecords table 
  /// in the Database. TableRuleOtherSettings properties LookupDimensions and LookupErrorsExist 
  /// are updated by the data loaded in this class. 
  /// </summary>
  public class RuleLookupAttrRecord {

    private string m_sAttrValue;
    private string m_sAttr1;
    private string m_sAttr2;
    private string m_sAttr3;
    private Guid m_gID;
    private int m_iGroupID;

    #region Properties
    public string Attr1 {
      get { return m_sAttr1; }
      set { m_sAttr1 = value; }
    }

    public string Attr2 {
      get { return m_sAttr2; }
      set { m_sAttr2 = value; }
    }

    public string Attr3 {
      get { return m_sAttr3; }
      set { m_sAttr3 = value; }
    }

    public string AttrValue {
      get { return m_sAttrValue; }
      set { m_sAttrValue = value; }
    }

    public Guid ID {
      get { return m_gID; }
      set { m_gID = value; }
    }

    public int GroupID {
      get { return m_iGroupID; }
      set { m_iGroupID = value; }
    }
    #endregion

    // Empty constructor
    public RuleLookupAttrRecord() {
      m_iGroupID = 0;
      m_sAttr1 = string.Empty;
      m_sAttr2 = string.Empty;
      m_sAttr3 = string.Empty;
      m_sAttrValue = string.Empty;
    }
  }

  /// <summary>
  /// This class may be used to save space by displaying a list of 
  /// Systems in a combobox that actually refer to either Clients 
  /// or Workspaces or Geo Workspaces.
  /// </summary>
  public class ClientInfoForRule : IComparable {

    public string Name;
    public string IntegrationID;
    public string IntegrationID2;
    public string ClientGroupingType;
    public int IntID;
    public Guid ID = Guid.Empty;

    #region Compare

    /// <summary>
    /// Override the ToString() function to get the correct name for the display.
    /// Should match what is shown in PKTools Admin
    /// </summary>
    public override string ToString() {
      string retVal = string.Empty;

      // An empty name still counts here because only null is tested, so the result can start with
      // " - ". An empty IntegrationID falls through to the name alone.
      if (Name != null && !String.IsNullOrEmpty(IntegrationID)) {
        retVal = Name + " - " + IntegrationID;
      } else if (Name != null) {
        retVal = this.Name;
      } else if (IntegrationID != null) {
        retVal = IntegrationID;
      }

      return retVal;
    }

    /// <summary>
    /// Use this function to compare to another ClientInfoForRule object.
    /// </summary>
    public bool IsClientInfoForRule(Guid ID, string IntegrationID, string IntegrationID2) {
      bool result = false;

      if (this.ID == ID) {
        result = true;
      } else if (!String.IsNullOrEmpty(IntegrationID) && !String.IsNullOrEmpty(IntegrationID2)) {
        result = this.IntegrationID == IntegrationID && this.IntegrationID2 == IntegrationID2;
      } else if (!String.IsNullOrEmpty(IntegrationID) && String.IsNullOrEmpty(IntegrationID2) &&
                  String.IsNullOrEmpty(this.IntegrationID2)) { //Only the IntegrationID is given in query compare to only the IntegrationID with no IntegrationID2
        result = this.IntegrationID == IntegrationID;
      }

      return result;
    }

    /// <summary>
    /// Used to compare this object to another ClientInfoForRule,
    /// strictly used for sorting
    /// </summary>
    public int CompareTo(object obj) {
      if (null != obj && obj is ClientInfoForRule) {
        ClientInfoForRule tempClientInfo = (ClientInfoForRule)obj;
        if (IntID == tempClientInfo.IntID) {
          if (ID == tempClientInfo.ID) {
            if (IntegrationID == tempClientInfo.IntegrationID) {
              if (IntegrationID2 == tempClientInfo.IntegrationID2) {
                return 0;
              } else if (IntegrationID2 == null) {
                return -1;
              } else {
                return IntegrationID2.CompareTo(tempClientInfo.IntegrationID2);
              }
            } else if (IntegrationID == null) {
              return -1;
            } else {
              return IntegrationID.CompareTo(tempClientInfo.IntegrationID);
            }
          } else {
            return ID.CompareTo(tempClientInfo.ID);
          }
        } else {
          return IntID.CompareTo(tempClientInfo.IntID);
        }
      }
      return 1;
    }

    #endregion

    /// <summary>
    /// Returns a copy of the ID, integration IDs and grouping type of this ClientInfoForRule
    /// </summary>
    public ClientInfoForRule Copy() {
      ClientInfoForRule copy = new ClientInfoForRule();
      copy.ID = this.ID;
      copy.IntegrationID = this.IntegrationID;
      copy.IntegrationID2 = this.IntegrationID2;
      copy.ClientGroupingType = this.ClientGroupingType;
      return copy;
    }
  }

  /// <summary>
  /// Class to define a limited set of Simple Rule properties for passing to the RuleManualOrderSettingForm
  /// </summary>
  public class SimpleRuleLimitedInfo {
    /// <summary>
    /// Constructor
    /// </summary>
    public SimpleRuleLimitedInfo(int ID, SimpleRuleTypes Type, string Action, string PrimaryTarget) {
      this.ID = ID;
      this.Type = Type;
      this.Action = Action;
      this.PrimaryTarget = PrimaryTarget;
    }
    /// <summary>
    /// Gets or sets a value specifying the ID of the rule.
    /// </summary>
    public int ID { get; set; }

    /// <summary>
    /// Gets or sets a value specifying the SimpleRuleTypes of the rule.
    /// </summary>
    public SimpleRuleTypes Type { get; set; }

    /// <summary>
    /// Gets or sets a value specifying the Action of the rule.
    /// </summary>
    public string Action { get; set; }

    /// <summary>
    /// Gets or sets a value specifying the PrimaryTarget of the rule.
    /// </summary>
    public string PrimaryTarget { get; set; }
  }
} // WeltaRiaEditor
