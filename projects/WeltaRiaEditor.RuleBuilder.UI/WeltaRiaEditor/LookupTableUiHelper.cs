using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.TemplatesLogicCore;
using Strings = WeltaRiaEditor.TemplatesLogicCore.Strings;


namespace WeltaRiaEditor
{
    /// <summary>
    /// Helper class to facilitate sharing code to edit and display non-dimensional 
    /// lookups. This is copied from AdditionalManagementFunctions.cs from PK-IQ.
    /// </summary>
    public static class LookupTableUiHelper
    {
        public readonly static Color ValidCellBackColor = Color.White;
        public readonly static Color InvalidCellBackColor = iGridHelper.InvalidCellBackColor;


        public const string ValueColumnName = "clmnNDValue";
        private const string WindowNodeName = "Window";
        private const string WrappingNodeName = "Wrapping";
        private const string WindowSetNodeName = "WindowSet";
        private const string MullNodeName ="Mull";
        private const string LookupNodeName = "LookUp";
        private const string WindowQANodeName = "WindowQA";
        private const string WindowDANodeName = "WindowDA";
        private const string GrilleAppQANodeName = "GrilleAppQA";
        private const string GrillePatternQANodeName = "GrillePatternQA";
        private const string GrilleAppNodeName = "GrilleApp";
        private const string GrillePatternNodeName = "GrillePattern";
        private const string WrappingQANodeName = "WrappingQA";
        private const string LayoutQANodeName = "LayoutQA"; 
        private const string MullValueNodeName = "MullValue"; 
        private const string MullValueQuestionNodeName = "MullValueQuestion";
        private const string MullOptionNodeName = "MullOption";
        private const string MullOrientationNodeName = "MullOrientation";
        private const string MullTypeNodeName = "MullType";
        private const string MullQANodeName = "ExtensibleMullQA";

        /// <summary>
        /// Figures out what the current LookupTable is based on the data grid
        /// passed into the method. This is useful for locating the lookup table
        /// that currently has focus in its UI.
        /// </summary>
        public static NameID GetCurrentTable(DataGridView grid)
        {
            if (grid.SelectedCells.Count > 0)
            {
                return (NameID)grid.SelectedCells[0].OwningRow.DataBoundItem;
            }
            else
            {
                return null;
            }
        }


        /// <summary>
        /// Reverses grid rows
        /// </summary>
        /// <remarks>
        /// This simply is enough to figure out whether the grid is ascending or
        /// descending and reverse the tables list because the grid won't have any
        /// hidden rows. Generally the case for both the regular and report
        /// lookup lists.
        /// </remarks>
        public static void ToggleSortOrder<T>(DataGridView grid)
        {
            ((List<T>)grid.DataSource).Reverse();
            grid.Columns[0].HeaderCell.SortGlyphDirection = (grid.Columns[0].HeaderCell.SortGlyphDirection == SortOrder.Descending) ? SortOrder.Ascending : SortOrder.Descending;
            grid.Refresh();
        }

        /// <summary>
        /// Sets up a DataGridView for editing a NonDimensional rule lookup table
        /// </summary>
        public static List<LookupValidationError> LoadNonDimLookupIntoGrid(IEditorDataAccess editorDataAccess, DataGridView grid, RuleLookupAttrRecordList lookupTable, HashSet<string> partNumbersForOutput)
        {
            grid.ClearSelection();
            grid.Columns.Clear();
            grid.Rows.Clear();

            //create columns for lookup definition
            foreach (RuleLookupColumn column in lookupTable.ParentLookup.Columns)
            {
                grid.Columns.Add(CreateGridColumn(editorDataAccess, column));
            }

            //output column requires special handling
            if (lookupTable.UsesBuiltInOutputColumn())
            {
                grid.Columns.Add(CreateBuiltInValueColumn(lookupTable.ParentLookup.UseType, null));
            }

            return LoadAttributeRecordsIntoGrid(grid, lookupTable, partNumbersForOutput);
        }

        /// <summary>
        /// Sets up the DataGridView to show a lookup table list with columns
        /// for ID, Name and Select.
        /// </summary>
        public static void LoadLookupTablesIntoGrid(List<NameID> tables, DataGridView grid, bool hasIdColumn, int? tableIdToSelect)
        {
            NameID selectedItem = GetCurrentTable(grid);
            int? selectedRow = (grid.CurrentRow != null) ? grid.CurrentRow.Index : (int?)null;

            //need columns reference to verify and retain sort
            DataGridViewColumn idColumn = hasIdColumn ? grid.Columns[0] : null;
            DataGridViewColumn nameColumn = hasIdColumn ? grid.Columns[1] : grid.Columns[0];

            //verify / retain sort for when the user has intentionally sorted before reloading
            SortOrder idPriorSortDir = (idColumn != null) ? idColumn.HeaderCell.SortGlyphDirection : SortOrder.None;
            SortOrder namePriorSortDir = nameColumn.HeaderCell.SortGlyphDirection;
            if (idPriorSortDir != SortOrder.None)
            {
                tables.Sort(delegate(NameID left, NameID right)
                {
                    if(idPriorSortDir == SortOrder.Ascending)
                        return left.ID.CompareTo(right.ID);
                    else
                        return right.ID.CompareTo(left.ID);
                });
            }
            else if (namePriorSortDir != SortOrder.None)
            {
                tables.Sort(delegate(NameID left, NameID right)
                {
                    return (namePriorSortDir == SortOrder.Ascending) ? 
                        left.Name.CompareTo(right.Name) : right.Name.CompareTo(left.Name);
                });
            }
            else
            {
                if (hasIdColumn)
                {
                    tables.Sort(delegate(NameID left, NameID right) { return left.ID.CompareTo(right.ID); });
                }
                else
                {
                    tables.Sort(delegate(NameID left, NameID right) { return left.Name.CompareTo(right.Name); });
                }
            }

            grid.AutoGenerateColumns = false;
            nameColumn.DataPropertyName = "Name";
            if (hasIdColumn)
                idColumn.DataPropertyName = "ID";
            grid.DataSource = tables;

            nameColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
            nameColumn.HeaderCell.SortGlyphDirection = namePriorSortDir;
            if (hasIdColumn)
            {
                idColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
                idColumn.HeaderCell.SortGlyphDirection = idPriorSortDir;
            }

            //restore focused item in the grid.
            bool focusIsSet = false;
            if (tableIdToSelect != null)
            {
                foreach (DataGridViewRow row in grid.Rows)
                {
                    if (((NameID)row.DataBoundItem).ID == tableIdToSelect.Value)
                    {
                        grid.CurrentCell = row.Cells[nameColumn.Index];
                        focusIsSet = true;
                    }
                }
            }
            if (selectedItem != null && !focusIsSet)
            {
                foreach (DataGridViewRow row in grid.Rows)
                {
                    if (((NameID)row.DataBoundItem).ID == selectedItem.ID)
                    {
                        grid.CurrentCell = row.Cells[nameColumn.Index];
                        focusIsSet = true;
                    }
                }
            }

            if (selectedRow != null && !focusIsSet)
            {
                //check if list is shorter than the last row number
                if (selectedRow.Value >= grid.RowCount)
                    selectedRow = grid.RowCount - 1;

                //check if list is not empty
                if (selectedRow.Value >= 0)
                    grid.CurrentCell = grid.Rows[selectedRow.Value].Cells[nameColumn.Index];
            }

            if (grid.CurrentCell == null && grid.Rows.Count > 0)
                grid.CurrentCell = grid.Rows[0].Cells[nameColumn.Index];
        }

        /// <summary>
        /// Based on a RuleLookupColumn, this method will create a type of DataGridViewColumn
        /// </summary>
        public static DataGridViewColumn CreateGridColumn(IEditorDataAccess editorDataAccess, RuleLookupColumn lookupColumn)
        {
            switch (lookupColumn.ColumnType)
            {
                case RuleLookupColumnTypes.Template:
                    return CreateGridTemplateColumn(editorDataAccess, lookupColumn);

                case RuleLookupColumnTypes.Question:
                    return CreateGridQuestionColumn(editorDataAccess, lookupColumn);

                case RuleLookupColumnTypes.GrilleApp:
                    return CreateGridComboBoxColumn(
                        lookupColumn,
                        "Window\\GrilleApp",
                        Strings.FieldTextGrilleApp,
                        editorDataAccess.GetRuleLookupGrilleTypeColumn(),
                        "DisplayName",
                        "GAI");

                case RuleLookupColumnTypes.GrillePattern:
                    return CreateGridComboBoxColumn(
                        lookupColumn,
                        "Window\\GrillePattern",
                        Strings.FieldTextGrillePattern,
                        editorDataAccess.GetRuleLookupGrillePatternColumn(),
                        "DisplayName",
                        "GPI");

                case RuleLookupColumnTypes.RangeLookup:
                    return CreateGridComboBoxColumn(
                       lookupColumn,
                       "LookUp\\" + lookupColumn.RangeLookup.Name,
                       lookupColumn.RangeLookup.Name,
                       editorDataAccess.GetRuleLookupRangeLookupColumn(lookupColumn.RangeLookup),
                       "AttrValue",
                       "AttrValue");
                case RuleLookupColumnTypes.DrawingParam:
                    return CreateGridTextBoxColumn(
                        lookupColumn,
                        lookupColumn.ParametricParameterName,
                        lookupColumn.ParametricParameterName,
                        LookupTableHelper.GetDrawingParameterValueType(lookupColumn));

                case RuleLookupColumnTypes.MullOption:
                    return CreateGridComboBoxColumn(
                        lookupColumn,
                        "Mull\\MullOption",
                        Strings.FieldTextMullOption,
                        editorDataAccess.GetRuleLookupMullOptionColumn(),
                        "DisplayName",
                        "BackendName");
                case RuleLookupColumnTypes.MullOrientation:
                    return CreateGridComboBoxColumnFromEnum<MullOrientations>(
                        lookupColumn,
                        "Mull\\MullOrientation",
                        Strings.FieldTextMullOrientation,
                        PKToolsBusinessLogic.Strings.ResourceManager);
                case RuleLookupColumnTypes.MullType:
                    return CreateGridComboBoxColumnFromEnum<MullTypes>(
                        lookupColumn,
                        "Mull\\MullType",
                        Strings.FieldTextMullType,
                        PKToolsBusinessLogic.Strings.ResourceManager);
                case RuleLookupColumnTypes.MullValue:
                    return CreateGridComboBoxColumn(
                        lookupColumn,
                        "Mull\\MullValue",
                        Strings.FieldTextMullValue,
                        editorDataAccess.GetRuleLookupQuestionColumn(new SimpleRuleQuestion() {Type = SimpleRuleQuestionTypes.MullValue}),
                        "DisplayName",
                        "BackendName");

                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Creates a data grid column for editing the built-in output column
        /// of the Non Dimensional lookup table.
        /// </summary>
        /// <returns>
        /// The column that was created.
        /// </returns>
        public static DataGridViewColumn CreateBuiltInValueColumn(
            RuleLookupUseTypes useType,
            HashSet<string> partNumbersForOutput)
        {
            switch (useType)
            {
                case RuleLookupUseTypes.BOMValue:
                    {
                        DataGridViewComboBoxColumn cmb = new DataGridViewComboBoxColumn();
                        cmb.Name = ValueColumnName;
                        cmb.HeaderText = Strings.FieldTextOutputValue;
                        cmb.AutoComplete = true;
                        cmb.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                        cmb.FlatStyle = FlatStyle.Flat;

                        cmb.SortMode = DataGridViewColumnSortMode.Programmatic;

                        //set up work order parts for use
                        if (partNumbersForOutput != null
                            && partNumbersForOutput.Count > 0)
                        {
                            cmb.Items.AddRange(partNumbersForOutput.ToArray());
                        }
                        return cmb;
                    }

                case RuleLookupUseTypes.Quantity:
                    {
                        return CreateGridTextBoxColumn(null, ValueColumnName, Strings.FieldTextOutputValue, typeof(float));
                    }

                default:
                    {
                        return CreateGridTextBoxColumn(null, ValueColumnName, Strings.FieldTextOutputValue, typeof(string));
                    }
            }
        }

        /// <summary>
        /// This Method will handle Template lookup columns
        /// </summary>
        /// <param name="lookupColumn"></param>
        /// <returns></returns>
        private static DataGridViewComboBoxColumn CreateGridTemplateColumn(IEditorDataAccess editorDataAccess, RuleLookupColumn lookupColumn)
        {
            string treePath = "Window\\" + lookupColumn.TemplateType.ToString();
            string headerText = GetTemplateTypeTitleCase(lookupColumn.TemplateType);
            TemplateList listTemplates = editorDataAccess.GetTemplatesByType(lookupColumn.TemplateType, true);

            if (lookupColumn.TemplateType == TemplateTypes.ProductConfig)
            {
                //a special ProductConfig Standard template is added at runtime.
                if (listTemplates.GetByID(0) == null)
                {
                    listTemplates.Add(Template.ProductConfigStandard);

                    //need to resort since we are adding this entry after it has been sorted by the logic
                    listTemplates.Sort();
                }
            }

            return CreateGridComboBoxColumn(lookupColumn, treePath, headerText, listTemplates, "DisplayName", "ID");
        }

        /// <summary>
        /// Creates a DataGridView Column for the given lookup column based on the 
        /// question type. If the question is a dimension, we will treat it as 
        /// a question similar to a Text question because the logic that handles
        /// lookup tables is too complicated with respect to a dimension.
        /// </summary>
        private static DataGridViewColumn CreateGridQuestionColumn(IEditorDataAccess editorDataAccess, RuleLookupColumn lookupColumn)
        {
            string treePath;
            string headerText = lookupColumn.SRQ.QuestionName;

            switch (lookupColumn.SRQ.Type)
            {
                case SimpleRuleQuestionTypes.GrilleAppQuestion:
                    treePath = "Window\\GrilleAppQA\\" + lookupColumn.SRQ.QuestionName;
                    break;

                case SimpleRuleQuestionTypes.GrillePatternQuestion:
                    treePath = "Window\\GrillePatternQA\\" + lookupColumn.SRQ.QuestionName;
                    break;

                case SimpleRuleQuestionTypes.WindowQuestion:
                    treePath = "Window\\WindowQA\\" + lookupColumn.SRQ.GroupID.ToString() + "\\" + lookupColumn.SRQ.QuestionName;
                    break;

                case SimpleRuleQuestionTypes.WrappingQuestion:
                    treePath = "Wrapping\\WrappingQA\\" + lookupColumn.SRQ.GroupID.ToString() + "\\" + lookupColumn.SRQ.QuestionName;
                    break;

                case SimpleRuleQuestionTypes.LayoutQuestion:
                    treePath = "WindowSet\\LayoutQA\\" + lookupColumn.SRQ.QuestionName;
                    break;

                case SimpleRuleQuestionTypes.MullValue:
                    treePath = "Mull\\MullValueQuestion";
                    break;

                case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                    treePath = "Mull\\ExtensibleMullQA\\" + lookupColumn.SRQ.QuestionName;
                    break;


                case SimpleRuleQuestionTypes.DimensionAttribute:
                    treePath = "Window\\WindowDA\\" + lookupColumn.SRQ.DimensionName;
                    headerText = lookupColumn.SRQ.DimensionName;
                    break;

                default:
                    throw new NotImplementedException();
            }

            //these columns require special logic to make them work
            if (lookupColumn.SRQ.QuestionType == QuestionTypes.Text)
            {
                return CreateGridTextBoxColumn(lookupColumn, treePath, headerText, typeof(string));
            }
            else if (lookupColumn.SRQ.QuestionType == QuestionTypes.Number)
            {
                return CreateGridTextBoxColumn(lookupColumn, treePath, headerText, typeof(float));
            }
            else
            {
                object dataSource = editorDataAccess.GetRuleLookupQuestionColumn(lookupColumn.SRQ);

                return CreateGridComboBoxColumn(lookupColumn, treePath, headerText, dataSource, "DisplayName", "BackendName");
            }
        }

        private static DataGridViewComboBoxColumn CreateGridComboBoxColumn(RuleLookupColumn lookupColumn, string fieldTreePath, string headerText, object dataSource, string displayMember, string valueMember)
        {
            DataGridViewComboBoxColumn dataGridColumn = new DataGridViewComboBoxColumn();
            SetGridColumnProperties(dataGridColumn, lookupColumn, fieldTreePath, headerText);

            dataGridColumn.AutoComplete = true;
            dataGridColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
            dataGridColumn.FlatStyle = FlatStyle.Flat;

            dataGridColumn.DataSource = dataSource;
            dataGridColumn.ValueMember = valueMember;
            dataGridColumn.DisplayMember = displayMember;

            return dataGridColumn;
        }

        private static DataGridViewComboBoxColumn CreateGridComboBoxColumnFromEnum<TEnum>(RuleLookupColumn lookupColumn, 
            string fieldTreePath, string headerText, ResourceManager resourceManager)
        {
            if (!typeof(TEnum).IsEnum)
            {
                throw new ArgumentException("Type must be an enumeration");
            }

            List<EnumComboBox<TEnum>> dataSource = EnumComboBox<TEnum>.CreateDataSourceFor(null, false, false, resourceManager);
            DataGridViewComboBoxColumn dataGridColumn = CreateGridComboBoxColumn(lookupColumn, fieldTreePath, headerText, dataSource, "DisplayName", "EnumValue");
            dataGridColumn.ValueType = typeof(TEnum);
            return dataGridColumn;
        }

        private static DataGridViewTextBoxColumn CreateGridTextBoxColumn(RuleLookupColumn lookupColumn, string fieldTreePath, string headerText, Type valueType)
        {
            DataGridViewTextBoxColumn dataGridColumn = new DataGridViewTextBoxColumn();
            SetGridColumnProperties(dataGridColumn, lookupColumn, fieldTreePath, headerText);

            dataGridColumn.ValueType = valueType;

            return dataGridColumn;
        }

        private static void SetGridColumnProperties(DataGridViewColumn dataGridColumn, RuleLookupColumn lookupColumn, string fieldTreePath, string headerText)
        {
            if (string.IsNullOrEmpty(headerText) || string.IsNullOrEmpty(fieldTreePath))
            {
                dataGridColumn.Name = "COLID_" + lookupColumn.ID.ToString();
                dataGridColumn.HeaderText = Strings.FieldTextMissing;
            }
            else
            {
                dataGridColumn.Name = CreateGridColumnName(fieldTreePath);
                dataGridColumn.HeaderText = headerText;
            }

            dataGridColumn.Tag = lookupColumn;
            dataGridColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
        }

        private static string CreateGridColumnName(string treePath)
        {
            return treePath.Replace(" ", "");
        }

        private static string CreateGridColumnName(TreeNode fieldNode)
        {
            string treePath = fieldNode.Name;

            //TreePath is built dynamically based on where the input field is located
            //in the tree. this will follow the hierarchy of the tree until it hits root.

            TreeNode parentNode = fieldNode.Parent;
            while (parentNode != null)
            {
                treePath = parentNode.Name + "\\" + treePath;
                parentNode = parentNode.Parent;
            }

            return CreateGridColumnName(treePath);
        }

        /// <summary>
        /// This method will check the lookup table grid returning if the column for the node selected is 
        /// already present
        /// </summary>
        /// <param name="grid">the grid to check for columns</param>
        /// <param name="selectedNode">the node to check for in the grid</param>
        /// <returns>boolean</returns>
        public static bool GridHasColumn(DataGridView grid, TreeNode selectedNode)
        {
            return (grid.Columns[CreateGridColumnName(selectedNode)] != null);
        }

        /// <summary>
        /// Reads in attribute records one by one into the grid UI.
        /// </summary>
        /// <param name="grid">Data grid to populate</param>
        /// <param name="attributeRecords">Lookup attribute records to populate the grid with</param>
        /// <returns>A list of LookupValidationError logging any issues with data conversion.</returns>
        /// <remarks>
        /// This is only really used for populating of a grid from its initial back-end state for
        /// understanding each individual cell. Don't use this if you want performance.
        /// </remarks>
        internal static List<LookupValidationError> LoadAttributeRecordsIntoGrid(DataGridView grid, RuleLookupAttrRecordList attributeRecords, HashSet<string> partNumbersForOutput)
        {
            List<LookupValidationError> validationErrors = new List<LookupValidationError>();

            //no cells are null
            attributeRecords.ConvertRowsToCellValues();

            //setup combination generator data range for BOMValue lookup
            bool outputColumnIsBomValue = (attributeRecords.ParentLookup.UseType == RuleLookupUseTypes.BOMValue);
            if (outputColumnIsBomValue)
            {
                int outputIndex = grid.Columns.Count - 1;
                DataGridViewComboBoxColumn cmb = (DataGridViewComboBoxColumn)grid.Columns[outputIndex];

                HashSet<string> usedValues = new HashSet<string>(partNumbersForOutput);
                for (int irow = 0; irow < attributeRecords.CellValues.GetLength(0); ++irow)
                {
                    usedValues.Add(attributeRecords.CellValues[irow, outputIndex]);
                }
                cmb.Items.AddRange(usedValues.ToArray());
            }

            //iterate attribute records
            for (int iattrRec = 0; iattrRec < attributeRecords.CellValues.GetLength(0); ++iattrRec)
            {
                DataGridViewRow newRow = grid.Rows[grid.Rows.Add()];
                newRow.Tag = attributeRecords[iattrRec].ID;

                for (int icol = 0; icol < grid.Columns.Count; icol++)
                {
                    DataGridViewCell cell = newRow.Cells[icol];
                    string cellValueString = attributeRecords.CellValues[iattrRec, icol];

                    //write string into appropriate cell value type
                    //we cant just write into cell.Value because some cells
                    //contain properties that cells cannot 'parse' from a string
                    if ((cell.ValueType == null)
                        || (cell.ValueType == typeof(string)))
                    {
                        cell.Value = cellValueString;
                    }
                    else if (cell.ValueType == typeof(int) || cell.ValueType.IsEnum)
                    {
                        int valueAsInt;
                        if (int.TryParse(cellValueString, NumberStyles.Any, CultureInfo.InvariantCulture, out valueAsInt))
                        {
                            if (cell.ValueType.IsEnum)
                                cell.Value = Enum.ToObject(cell.ValueType, valueAsInt);
                            else
                                cell.Value = valueAsInt;
                        }
                    }
                    else if (cell.ValueType == typeof(float)) //float
                    {
                        float valueAsFloat;
                        if (float.TryParse(cellValueString, NumberStyles.Any, CultureInfo.InvariantCulture, out valueAsFloat))
                        {
                            cell.Value = valueAsFloat;
                        }
                    }
                    else if (cell.ValueType == typeof(double)) //double
                    {
                        double valueAsFloat;
                        if (double.TryParse(cellValueString, NumberStyles.Any, CultureInfo.InvariantCulture, out valueAsFloat))
                        {
                            cell.Value = valueAsFloat;
                        }
                    }
                    else //some other type
                    {
                        try
                        {
                            cell.Value = Convert.ChangeType(cellValueString, cell.ValueType, CultureInfo.InvariantCulture);
                        }
                        catch
                        {

                        }
                    }

                    if (!string.IsNullOrEmpty(cellValueString)
                        && (cell.FormattedValue == null || cell.FormattedValue.ToString() == ""))
                    {
                        cell.Style.BackColor = InvalidCellBackColor;
                        var attributeValue = cellValueString;
                        var columnName = grid.Columns[cell.ColumnIndex].HeaderCell.Value.ToString();
                        string message = string.Format(Strings.MessageInvalidValueDuringGridLoad,
                            attributeValue, columnName);
                        validationErrors.Add(new LookupValidationError(message, attributeValue, new LookupValidationErrorDataGridCellSource(grid, new Point(cell.ColumnIndex, cell.RowIndex))));
                    }
                }
            }

            return validationErrors;
        }

        /// <summary>
        /// Reads in attribute records one by one into the grid from a LookupAttrRecordList.
        /// </summary>
        /// <param name="grid">Grid to populate.</param>
        /// <param name="forEdit">True if the grid should track source IDs for the rows.</param>
        /// <param name="useType">Rule lookup use type.</param>
        /// <returns>The lookup definitions specified by the customer.</returns>
        /// <remarks>
        /// Since this puts values from the lookup directly into the grid, they cannot be translated to the standardized
        /// DB values used in the lookup tables, so any desired processing of them must occur after this operation.
        /// </remarks>
        private static RuleLookupAttrRecordList BuildNonDimLookupFromGrid(DataGridView grid, RuleLookupUseTypes useType, bool forEdit)
        {
            RuleLookupAttrRecordList lookupTable = new RuleLookupAttrRecordList();
            lookupTable.ParentLookup.LookupType = RuleLookupTypes.NoDimRules;
            lookupTable.ParentLookup.UseType = useType;
            if (useType == RuleLookupUseTypes.BOMValue)
            {
                lookupTable.ParentLookup.BOMLookupType = BOMRuleLookupTypes.NonDim;
            }
            bool includesOutputColumn = lookupTable.UsesBuiltInOutputColumn();

            int numColumnsToCopy = grid.Columns.Count;
            if (includesOutputColumn)
                numColumnsToCopy -= 1;

            //add columns in the lookup definition
            Dictionary<int, int> destinationColumnOrderForOriginalColumnOrderMap = new Dictionary<int, int>();
            for (int icol = 0; icol < numColumnsToCopy; ++icol)
            {
                RuleLookupColumn lookupColumn = (RuleLookupColumn)grid.Columns[icol].Tag;
                RuleLookupColumn newLookupColumn = new RuleLookupColumn(lookupColumn);

                //this dictionary is used later when we ue the columnrder value to pull data from the grid
                destinationColumnOrderForOriginalColumnOrderMap.Add(icol, grid.Columns[icol].DisplayIndex);

                newLookupColumn.ColumnOrder = grid.Columns[icol].DisplayIndex + 1;
                newLookupColumn.ID = 0;
                newLookupColumn.LookupTableID = 0;
                newLookupColumn.SimpleRuleQuestionID = 0;
                if (newLookupColumn.SRQ != null)
                    newLookupColumn.SRQ.ID = 0;
                lookupTable.ParentLookup.Columns.Add(newLookupColumn);
            }

            //add pre-specified hidden value column
            if (includesOutputColumn)
            {
                //for this column, we skip automatic reordering. 
                //order over all columns stays the same, just in a different relative position conceptually.
                destinationColumnOrderForOriginalColumnOrderMap.Add(grid.Columns.Count - 1, grid.Columns.Count - 1);
            }

            lookupTable.CellValues = new string[grid.Rows.Count, grid.Columns.Count];
            for (int irow = 0; irow < grid.Rows.Count; ++irow)
            {
                DataGridViewRow row = grid.Rows[irow];
                for (int icol = 0; icol < grid.Columns.Count; ++icol)
                {
                    //copy grid cell array sequence 1-1 rather than respecting column display order.
                    //otherwise rows would have to be reordered.
                    int destColumn = destinationColumnOrderForOriginalColumnOrderMap[icol];

                    object cellValue = row.Cells[icol].Value;
                    Type cellValueType = row.Cells[icol].ValueType;

                    //verify that each given cells type is accounted for in the following 'if' structure
                    //otherwise newly added types might end up getting covered by a catch-all and
                    //not serialized by the database even though this is primitive support.
#if DEBUG
                    System.Diagnostics.Debug.Assert(
                    cellValueType == typeof(int) ||
                    cellValueType == typeof(float) ||
                    cellValueType == typeof(double) ||
                    cellValueType == typeof(string) ||
                    cellValueType == typeof(Int_Float_Limits)
                    );
#endif

                    //verify / resolve null cell values so as not to cause errors
                    if (cellValue == null)
                    {
                        lookupTable.CellValues[irow, destColumn] = null;
                    }
                    else if (cellValueType == typeof(float))
                    {
                        lookupTable.CellValues[irow, destColumn] = ((float)cellValue).ToString("R", CultureInfo.InvariantCulture);
                    }
                    else if (cellValueType == typeof(double))
                    {
                        lookupTable.CellValues[irow, destColumn] = ((double)cellValue).ToString("R", CultureInfo.InvariantCulture);
                    }
                    else if (cellValueType.IsEnum) //covers int and others since this is for enum datasets and not generic datasets. because of the null value in enums needing int values -1 they are stored this way
                    {
                        lookupTable.CellValues[irow, destColumn] = ((int)cellValue).ToString(CultureInfo.InvariantCulture);
                    }
                    else //generic representation, eg. for strings
                    {
                        lookupTable.CellValues[irow, destColumn] = Convert.ToString(row.Cells[icol].Value, CultureInfo.InvariantCulture);
                    }
                }
            }

            //all columns should be in the same relative order in the database since the values are not being re-sequenced
            lookupTable.ParentLookup.Columns.Sort(delegate(RuleLookupColumn x, RuleLookupColumn y) { return x.ColumnOrder.CompareTo(y.ColumnOrder); });

            lookupTable.ConvertCellValuesToRows();

            //track IDs by row for edits
            if (forEdit)
            {
                for (int irow = 0; irow < grid.Rows.Count; ++irow)
                {
                    if (grid.Rows[irow].Tag != null)
                    {
                        lookupTable[irow].ID = (Guid)grid.Rows[irow].Tag;
                    }
                }
            }

            return lookupTable;
        }

        /// <summary>
        /// Ensures all cells in a grid contain valid content, and serializes the data to a lookup table definition.
        /// </summary>
        /// <param name="grid">Grid to serialize.</param>
        /// <param name="useType">Lookup use type.</param>
        /// <param name="forEdit">True if the lists should track IDs for update purposes.</param>
        /// <param name="lookupTable">Lookup table serialization of all rows in the UI.</param>
        /// <returns>Null if no errors occurred, otherwise the error message.</returns>
        public static string ValidateNonDimLookupGrid(DataGridView grid, RuleLookupUseTypes useType, bool forEdit, out RuleLookupAttrRecordList lookupTable)
        {
            lookupTable = null;

            if (grid.IsCurrentCellDirty && !grid.EndEdit())
                return Strings.MessageFinishEditingCellBeforeSaving;

            string errorMessage = null;

            //set validation colors
            ResetCellBackColor(grid);

            //make sure if none of the cells have empty values.
            if (string.IsNullOrEmpty(errorMessage)) errorMessage = ValidateEmptyCells(grid);

            //validate via RuleLookupAttrRecordList logic. this gives consistent results with production engine.
            if (string.IsNullOrEmpty(errorMessage))
            {
                lookupTable = BuildNonDimLookupFromGrid(grid, useType, forEdit);

                List<int> invalidRowIndices;
                List<Tuple<int, int>> invalidColumnAndRowIndices;

                //track and set validation results in the UI controls.
                errorMessage = lookupTable.Validate(out invalidRowIndices, out invalidColumnAndRowIndices);

                foreach (Tuple<int, int> invalidColumnAndRowIndex in invalidColumnAndRowIndices)
                {
                    foreach (DataGridViewColumn col in grid.Columns)
                    {
                        //find the control with this display index and throw an invalid flag on the cell.
                        if (col.DisplayIndex == invalidColumnAndRowIndex.Item2)
                        {
                            grid.Rows[invalidColumnAndRowIndex.Item1].Cells[col.Index].Style.BackColor
                                = InvalidCellBackColor;
                            break;
                        }
                    }
                }
                foreach (int index in invalidRowIndices)
                {
                    //color the whole row since we get the validation results in row form from the engine code.
                    foreach (DataGridViewCell cell in grid.Rows[index].Cells)
                    {
                        cell.Style.BackColor = InvalidCellBackColor;
                    }
                }
            }

            return errorMessage;
        }

        /// <summary>
        /// Sets all grid cell colors to default
        /// </summary>
        internal static void ResetCellBackColor(DataGridView grid)
        {
            foreach (DataGridViewRow row in grid.Rows)
            {
                foreach (DataGridViewCell cell in row.Cells)
                {
                    cell.Style.BackColor = ValidCellBackColor;
                }
            }
        }

        /// <summary>
        /// Verifies the grid contains no empty cells, and if so, colors the invalidated cells to indicate so.
        /// </summary>
        /// <returns>Null if no errors occurred, otherwise the error message.</returns>
        internal static string ValidateEmptyCells(DataGridView grid)
        {
            bool emptyCellFound = false;
            foreach (DataGridViewRow row in grid.Rows)
            {
                foreach (DataGridViewCell cell in row.Cells)
                {
                    if (cell.Value == null
                        || (cell.Value.ToString().Length == 0)
                        || (cell.FormattedValue.ToString().Length == 0))
                    {
                        emptyCellFound = true;
                        cell.Style.BackColor = InvalidCellBackColor;
                    }
                }
            }
            return (emptyCellFound) ? Strings.MessageCannotSaveWithEmptyGridCells : null;
        }

        /// <summary>
        /// Performs a sort based on dimension value rather than input field type.
        /// This ensures correct sorting even with a left-aligned input type.
        /// </summary>
        public static void SortByDisplayValues(DataGridView grid, DataGridViewSortCompareEventArgs e)
        {
            //based on http://msdn.microsoft.com/en-us/library/vstudio/ms171605(v=vs.100).aspx

            //try numeric types, falling back on string coericion if they can't do value comparison
            if (e.CellValue1 != null && e.CellValue2 != null)
            {           
                if (e.Column.ValueType == typeof(float))
                {
                    e.SortResult = ((float)e.CellValue1).CompareTo((float)e.CellValue2);
                    e.Handled = true;
                }
                else if (e.Column.ValueType == typeof(double))
                {
                    e.SortResult = ((double)e.CellValue1).CompareTo((double)e.CellValue2);
                    e.Handled = true;
                }
                else if (e.Column.ValueType == typeof(decimal))
                {
                    e.SortResult = ((decimal)e.CellValue1).CompareTo((decimal)e.CellValue2);
                    e.Handled = true;
                }
            }

            if (!e.Handled)
            {
                string left = grid.Rows[e.RowIndex1].Cells[e.Column.Index].FormattedValue.ToString();
                string right = grid.Rows[e.RowIndex2].Cells[e.Column.Index].FormattedValue.ToString();

                e.SortResult = String.Compare(left, right);
                e.Handled = true;
            }
        }

        /// <summary>
        /// Sorts the grid based on the value columns, and updates the sort glyph state for visual feedback.
        /// </summary>
        /// <param name="newColumn">If the column to sort by has been programmatically determined outside the column header click event, specify it.</param>
        /// <param name="oldColumn">If the prior glyph column has been programmatically determined outside the column header click event, specify it.</param>
        public static void SortOnGridColumnHeaderClick(DataGridView grid, DataGridViewColumn newColumn = null, DataGridViewColumn oldColumn = null)
        {
            if (newColumn == null)
            {
                newColumn = (grid.Columns.GetColumnCount(DataGridViewElementStates.Selected)) == 1 ?
                    grid.SelectedColumns[0] : null;
            }

            if (oldColumn == null)
            {
                oldColumn = grid.SortedColumn;
            }

            ListSortDirection sortDirection;

            // If oldColumn is null, then the DataGridView is not sorted.
            if (oldColumn != null) {
                // Sort the same column again, reversing the SortOrder.
                if (oldColumn == newColumn && grid.SortOrder == SortOrder.Ascending) {
                     sortDirection = ListSortDirection.Descending;
                } else {
                    // Sort a new column and remove the old SortGlyph.
                    sortDirection = ListSortDirection.Ascending;
                    oldColumn.HeaderCell.SortGlyphDirection = SortOrder.None;
                }
            } else {
                sortDirection = ListSortDirection.Ascending;
            }

            // Sort the selected column.
            if (newColumn != null) {
                newColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
                grid.Sort(newColumn, sortDirection);
                newColumn.HeaderCell.SortGlyphDirection = sortDirection == ListSortDirection.Ascending ? 
                    SortOrder.Ascending : SortOrder.Descending;
            }
        }

        /// <summary>
        /// Sorts the list of NameIDs dependent on column clicked
        /// </summary>
        public static void SortOnNameIDPairsGridColumnHeaderClick(DataGridView grid, int selectedColumnIndex)
        {
            //handle ascending / descending
            SortOrder sortDirection = grid.Columns[selectedColumnIndex].HeaderCell.SortGlyphDirection;

            // Manually sort the data to include hidden rows in the sort.
            // Reversing of the sort order is prohibitively complex with the built-in sort methods.
            List<NameID> tablesList = grid.DataSource as List<NameID>;
            if (tablesList != null)
            {
                if (selectedColumnIndex == 0)
                {
                    tablesList.Sort(delegate(NameID left, NameID right) { return left.ID.CompareTo(right.ID); });
                }
                else //(selectedColumnIndex == 1)
                {
                    tablesList.Sort(delegate(NameID left, NameID right) { return left.Name.CompareTo(right.Name); });
                }

                if (sortDirection == SortOrder.Ascending)
                {
                    tablesList.Reverse();
                }
                grid.Columns[selectedColumnIndex].HeaderCell.SortGlyphDirection = sortDirection == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
                grid.Columns[1 - selectedColumnIndex].HeaderCell.SortGlyphDirection = SortOrder.None;

                grid.Refresh();
            }
        }

        /// <summary>
        /// Combinatorically generates new rows from possible values of all dropdown columns with some exceptions.
        /// </summary>
        /// <param name="grid">Grid in which to generate the rows.</param>
        /// <param name="columnsToSkip">List of column indices on which to skip combinatorial generation (typically the value column).</param>
        /// <returns>Null if no error occurs, otherwise the message of the encountered error.</returns>
        /// <remarks>
        /// This algorithm uses pre-populated grid cells to avoid redundancies, which allows for successive executions
        /// to iteratively bulk-generate groups of source combinations.
        /// </remarks>
        public static string GenerateCombinations(DataGridView grid, List<int> columnsToSkip)
        {
            //set up scalar counting
            List<int> columnIndices = new List<int>();
            List<List<object>> columnValueList = new List<List<object>>();
            foreach (DataGridViewColumn column in grid.Columns)
            {
                if (columnsToSkip == null || !columnsToSkip.Contains(column.Index))
                {
                    List<object> possibleValues = GetCellPossibleValues(column);
                    if (possibleValues.Count > 0)
                    {
                        columnIndices.Add(column.Index);
                        columnValueList.Add(possibleValues);
                    }
                }
            }
            if (columnIndices.Count == 0)
            {
                return Strings.MessageGenerateRowsRequiresDropdownColumn;
            }

            long numTotalCombinations = 1;
            foreach (List<object> columnValues in columnValueList)
            {
                if (numTotalCombinations > int.MaxValue)
                    break;
                numTotalCombinations *= columnValues.Count;
            }

            //set up existing rows for lookup
            int MAX_ALLOWED_COMBINATIONS = 50000;
            if (numTotalCombinations > MAX_ALLOWED_COMBINATIONS)
            {
                return string.Format(Strings.MessageGeneratorRowsTooManyCombinations, MAX_ALLOWED_COMBINATIONS);
            }
            List<object[]> existingValuesPerRow = new List<object[]>();
            foreach (DataGridViewRow row in grid.Rows)
            {
                object[] rowValues = new object[columnIndices.Count];
                for (int icol = 0; icol < rowValues.Length; ++icol)
                {
                    int columnIndex = columnIndices[icol];
                    rowValues[icol] = row.Cells[columnIndex].Value;
                }
                existingValuesPerRow.Add(rowValues);
            }

            //enumerate predefined combinations of possible values to insert as rows in the grid
            int[] valueIndexes = new int[columnIndices.Count];
            int[] valueCounts = new int[columnIndices.Count];
            for (int icol = 0; icol < columnIndices.Count; ++icol)
            {
                valueCounts[icol] = columnValueList[icol].Count;
            }

            do
            {
                //check new combination to verify it's not already in the grid, and add if needed
                object[] newRowValues = new object[valueIndexes.Length];
                for (int icol = 0; icol < valueIndexes.Length; ++icol)
                {
                    List<object> valueList = columnValueList[icol];
                    newRowValues[icol] = valueList[valueIndexes[icol]];
                }

                if (!CombinationExists(newRowValues, existingValuesPerRow))
                {
                    int newIndex = grid.Rows.Add();
                    
                    //add each individual cell to the row since the column values might vary randomly, 
                    //and it can't be determined which belongs to which column until a commit is performed.
                    for (int icol = 0; icol < valueIndexes.Length; ++icol)
                    {
                        int columnIndex = columnIndices[icol];
                        object value = newRowValues[icol];
                        grid.Rows[newIndex].Cells[columnIndex].Value = value;
                    }
                }
            }
            while (NextCombination(valueIndexes, valueCounts));

            return null;
        }

        private static List<object> GetCellPossibleValues(DataGridViewColumn column)
        {
            List<object> possibleValues = new List<object>();

            //only allow combination generation from drop down columns
            DataGridViewComboBoxColumn combo = column as DataGridViewComboBoxColumn;
            if (combo != null && combo.Items != null)
            {
                foreach (object option in combo.Items)
                {
                    object value = GetCellValueFromDropDownItem(option, combo.ValueMember);
                    if (value != null && !possibleValues.Contains(value))
                    {
                        possibleValues.Add(value);
                    }
                }
            }

            return possibleValues;
        }

        private static object GetCellValueFromDropDownItem(object item, string valueMember)
        {
            object value = null;

            if (item == null)
            {
                value = null;
            }
            else if (string.IsNullOrEmpty(valueMember))
            {
                value = item;
            }
            else
            {
                DataRowView row = item as DataRowView;
                if (row != null)
                {
                    value = row.Row[valueMember];
                }
                else
                {
                    PropertyInfo prop = item.GetType().GetProperty(valueMember);
                    if (prop != null)
                    {
                        value = prop.GetValue(item);
                    }
                    else
                    {
                        FieldInfo fieldInfo = item.GetType().GetField(valueMember);
                        if (fieldInfo != null)
                        {
                            value = fieldInfo.GetValue(item);
                        }
                    }
                }
            }

            return value;
        }

        private static bool NextCombination(int[] valueIndexes, int[] valueCounts)
        {
            if (valueIndexes == null || valueIndexes.Length == 0)
            {
                throw new ArgumentException("valueIndexes must be a non-empty array.");
            }

            if (valueCounts == null || valueCounts.Length != valueIndexes.Length)
            {
                throw new ArgumentException("valueCounts must be a non-empty array of the same size as valueIndexes.");
            }

            for (int ivalue = valueIndexes.Length - 1; ivalue >= 0; --ivalue)
            {
                if (valueIndexes[ivalue] >= valueCounts[ivalue] - 1)
                {
                    //end of the 'sequence' for this number
                    if (ivalue == 0)
                    {
                        //end of the super-sequence
                        return false;
                    }
                    else
                    {
                        //end of the number wraps around to 0, and then the next number will be incremented.
                        valueIndexes[ivalue] = 0;
                    }
                }
                else //normal increment
                {
                    valueIndexes[ivalue] += 1;
                    return true;
                }
            }

            //code never progress past loop without terminating normally
            throw new ApplicationException();
        }

        private static bool CombinationExists(object[] newValues, List<object[]> existingValuesPerRow)
        {
            foreach (object[] existingValues in existingValuesPerRow)
            {
                if (existingValues == null || existingValues.Length != newValues.Length)
                {
                    throw new ArgumentException("Invalid length for one of the existing row value arrays.");
                }

                bool foundMismatch = false;
                for (int itype = 0; itype < newValues.Length; ++itype)
                {
                    if (!object.Equals(existingValues[itype], newValues[itype]))
                    {
                        foundMismatch = true;
                        break;
                    }
                }

                if (!foundMismatch)
                {
                    return true;
                }
            }
            return false;
        }

        public static TreeNode CreateQuestionInputFieldNode(QuestionGroup questionGroup, Question question, SimpleRuleQuestionTypes ruleQuestionType)
        {   
            //encapsulate important data about the question into a lookup column request
            SimpleRuleQuestion newSimpleRuleQuestion = new SimpleRuleQuestion();
            newSimpleRuleQuestion.Type = ruleQuestionType;

            if (ruleQuestionType == SimpleRuleQuestionTypes.DimensionAttribute 
                || ruleQuestionType == SimpleRuleQuestionTypes.ApplianceAttribute
                || ruleQuestionType == SimpleRuleQuestionTypes.VentilationAttribute)
            {
                newSimpleRuleQuestion.DimensionID = question.QuestionID;
                newSimpleRuleQuestion.DimensionName = question.BackendName;
            }
            else
            {
                newSimpleRuleQuestion.QuestionID = question.QuestionID;
                newSimpleRuleQuestion.QuestionName = question.BackendName;
            }

            if ((ruleQuestionType == SimpleRuleQuestionTypes.WindowQuestion)
                || (ruleQuestionType == SimpleRuleQuestionTypes.WrappingQuestion))
            {
                newSimpleRuleQuestion.GroupName = questionGroup.GroupName;
                newSimpleRuleQuestion.GroupID = questionGroup.GroupID;
            }

            newSimpleRuleQuestion.QuestionType = question.QuestionType;
            newSimpleRuleQuestion.SetQuestionConditionTypeFromQuestionType();
            RuleLookupColumn newRuleLookupColumn = new RuleLookupColumn(
                -1, RuleLookupColumnTypes.Question, TemplateTypes.NoTemplate, newSimpleRuleQuestion);

            //create node for question
            TreeNode newNode = new TreeNode();
            newNode.Tag = newRuleLookupColumn;
            newNode.Name = question.BackendName;
            newNode.Text = question.BackendName;

            return newNode;
        }

        public static void LoadAttributeInputTree(TreeView treeViewToPopulate, RuleLookupUseTypes currentUseType, InputFieldCache treeCache, IEditorDataAccess dataAccess, int priceBookId)
        {

            bool onlyListKnownValuesAllowed = !RuleLookupAttrRecordList.AllowsFreeTextQuestions(currentUseType);
            List<RuleLookupColumnTypes> allowedColumnTypes = RuleLookupAttrRecordList.GetAllowedColumnTypes(currentUseType);
            List<TemplateTypes> allowedTemplateTypes = RuleLookupAttrRecordList.GetAllowedColumnTemplateTypes(currentUseType);
            List<SimpleRuleQuestionTypes> allowedQuestionTypes = RuleLookupAttrRecordList.GetAllowedColumnQuestionTypes(currentUseType);
            treeViewToPopulate.Nodes.Clear();

            //create tree nodes and add question groups
            TreeNode windowNode = new TreeNode() { Name = WindowNodeName, Text = Strings.FieldGroupTextWindow };
            TreeNode wrappingNode = new TreeNode() { Name = WrappingNodeName, Text = Strings.FieldGroupTextWrapping };
            TreeNode windowSetNode = new TreeNode() { Name = WindowSetNodeName, Text = Strings.FieldGroupTextWindowSet };
            TreeNode mullNode = new TreeNode() { Name = MullNodeName, Text = Strings.FieldGroupTextMull };
            TreeNode lookupsNode = new TreeNode() { Name = LookupNodeName, Text = Strings.FieldGroupTextLookupTables };

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Template))
            {
                //dimensions are not available to non-dimensional rules
                TemplateTypes[] exposedTemplateTypes = 
                {
                    TemplateTypes.PriceGrid, 
                    TemplateTypes.PriceUpgrade, 
                    TemplateTypes.ProductLayout,
                    TemplateTypes.GrilleDefinition,
                    TemplateTypes.ProductConfig,
                    TemplateTypes.GrilleIntercept
                };
                foreach (TemplateTypes templateType in exposedTemplateTypes)
                {
                    if (allowedTemplateTypes.Contains(templateType))
                    {
                        TreeNode childNode = new TreeNode();
                        childNode.Name = templateType.ToString();
                        childNode.Text = GetTemplateTypeTitleCase(templateType);

                        var newRuleLookupColumn = new RuleLookupColumn(-1, RuleLookupColumnTypes.Template, templateType);
                        childNode.Tag = newRuleLookupColumn;

                        windowNode.Nodes.Add(childNode);
                    }
                }
            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.DimensionAttribute))
            {
                TreeNode windowDATreeNode = treeCache.WindowDimensionInputFields;
                if (windowDATreeNode == null)
                {
                    windowDATreeNode = new TreeNode() { Name = WindowDANodeName, Text = Strings.FieldGroupTextWindowDimensions };
                    treeCache.WindowDimensionInputFields = windowDATreeNode;

                    foreach (Question question in dataAccess.GetWindowDimensions())
                    {
                        TreeNode newNode = CreateQuestionInputFieldNode(default(QuestionGroup), question, SimpleRuleQuestionTypes.DimensionAttribute);
                        windowDATreeNode.Nodes.Add(newNode);
                    }
                }
                if (windowDATreeNode.Nodes.Count != 0)
                {
                    windowNode.Nodes.Add(windowDATreeNode);
                }
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.WindowQuestion))
            {
                TreeNode windowQATreeNode = treeCache.WindowQAInputFields;
                if (windowQATreeNode == null)
                {
                    windowQATreeNode = new TreeNode() { Name = WindowQANodeName, Text = Strings.FieldGroupTextWindowQuestions };
                    treeCache.WindowQAInputFields = windowQATreeNode;

                    //add question groups
                    List<QuestionGroup> windowQuestionGroups = dataAccess.GetWindowQuestionGroups();
                    

                    //add questions
                    Dictionary<Guid, List<Question>> tempMap = dataAccess.GetWindowQuestionsByGroupId(onlyListKnownValuesAllowed);
                    foreach (QuestionGroup questionGroup in windowQuestionGroups)
                    {
                        if (tempMap.ContainsKey(questionGroup.GroupID) && tempMap[questionGroup.GroupID] != null && tempMap[questionGroup.GroupID].Count > 0)
                        {
                            windowQATreeNode.Nodes.Add(questionGroup.GroupID.ToString(), questionGroup.GroupName);

                            foreach (Question question in tempMap[questionGroup.GroupID])
                            {
                                TreeNode questionNode = CreateQuestionInputFieldNode(questionGroup, question, SimpleRuleQuestionTypes.WindowQuestion);
                                
                                //add question to group
                                windowQATreeNode.Nodes[questionGroup.GroupID.ToString()].Nodes.Add(questionNode);
                            }
                        }
                    }
                }
                if (windowQATreeNode.Nodes.Count != 0)
                {
                    windowNode.Nodes.Add(windowQATreeNode);
                }
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.GrilleAppQuestion))
            {
                TreeNode grilleAppQATreeNode = treeCache.GrilleAppQAInputFields;
                if (grilleAppQATreeNode == null)
                {
                    grilleAppQATreeNode = new TreeNode() { Name = GrilleAppQANodeName, Text = Strings.FieldGroupTextGrilleAppQuestions };
                    treeCache.GrilleAppQAInputFields = grilleAppQATreeNode;

                    foreach (Question question in dataAccess.GetGrilleAppQuestions(onlyListKnownValuesAllowed))
                    {
                        TreeNode newNode = CreateQuestionInputFieldNode(default(QuestionGroup), question, SimpleRuleQuestionTypes.GrilleAppQuestion);
                        grilleAppQATreeNode.Nodes.Add(newNode);
                    }
                }
                if (grilleAppQATreeNode.Nodes.Count != 0)
                {
                    windowNode.Nodes.Add(grilleAppQATreeNode);
                }
            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.GrilleApp))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = GrilleAppNodeName;
                childNode.Text = Strings.FieldTextGrilleApp;

                SimpleRuleQuestion newSimpleRuleQuestion = new SimpleRuleQuestion();
                newSimpleRuleQuestion.Type = SimpleRuleQuestionTypes.GrilleApp;
                RuleLookupColumn newRuleLookupColumn = new RuleLookupColumn(
                    -1, RuleLookupColumnTypes.GrilleApp, TemplateTypes.NoTemplate, newSimpleRuleQuestion);

                childNode.Tag = newRuleLookupColumn;

                windowNode.Nodes.Add(childNode);
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.GrillePattern))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = GrillePatternNodeName;
                childNode.Text = Strings.FieldTextGrillePattern;

                SimpleRuleQuestion newSimpleRuleQuestion = new SimpleRuleQuestion();
                newSimpleRuleQuestion.Type = SimpleRuleQuestionTypes.GrillePattern;
                RuleLookupColumn newRuleLookupColumn = new RuleLookupColumn(
                    -1, RuleLookupColumnTypes.GrillePattern, TemplateTypes.NoTemplate, newSimpleRuleQuestion);

                childNode.Tag = newRuleLookupColumn;

                windowNode.Nodes.Add(childNode);
            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) 
                && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.GrillePatternQuestion))
            {
                TreeNode groupPatternQATreeNode = treeCache.GrillePatternQAInputFields;
                if (groupPatternQATreeNode == null)
                {
                    groupPatternQATreeNode = new TreeNode() { Name = GrillePatternQANodeName, Text = Strings.FieldGroupTextGrillePatternQuestions };
                    treeCache.GrillePatternQAInputFields = groupPatternQATreeNode;

                    foreach (Question question in dataAccess.GetGrillePatternQuestions(onlyListKnownValuesAllowed))
                    {
                        TreeNode newNode = CreateQuestionInputFieldNode(default(QuestionGroup), question, SimpleRuleQuestionTypes.GrillePatternQuestion);
                        groupPatternQATreeNode.Nodes.Add(newNode);
                    }
                }
                if (groupPatternQATreeNode.Nodes.Count != 0)
                {
                    windowNode.Nodes.Add(groupPatternQATreeNode);
                }
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.WrappingQuestion))
            {
                TreeNode wrappingQATreeNode = treeCache.WrappingQAInputFields;
                if (wrappingQATreeNode == null)
                {
                    wrappingQATreeNode = new TreeNode() { Name = WrappingQANodeName, Text = Strings.FieldGroupTextWrappingQuestions };
                    treeCache.WrappingQAInputFields = wrappingQATreeNode;

                    //add question groups
                    List<QuestionGroup> wrappingQuestionGroups = dataAccess.GetWrappingQuestionGroups();
                    Dictionary<Guid, List<Question>> tempMap = dataAccess.GetWrappingQuestionsByGroupId(onlyListKnownValuesAllowed);
                    foreach (QuestionGroup questionGroup in wrappingQuestionGroups)
                    {
                        if (tempMap.ContainsKey(questionGroup.GroupID) && tempMap[questionGroup.GroupID] != null && tempMap[questionGroup.GroupID].Count > 0)
                        {
                            wrappingQATreeNode.Nodes.Add(questionGroup.GroupID.ToString(), questionGroup.GroupName);

                            foreach (Question question in tempMap[questionGroup.GroupID])
                            {
                                TreeNode questionNode = CreateQuestionInputFieldNode(questionGroup, question, SimpleRuleQuestionTypes.WrappingQuestion);
                                wrappingQATreeNode.Nodes[questionGroup.GroupID.ToString()].Nodes.Add(questionNode);
                            }
                        }
                    }
                }
                if (wrappingQATreeNode.Nodes.Count != 0)
                {
                    wrappingNode.Nodes.Add(wrappingQATreeNode);
                }
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.RangeLookup))
            {
                List<RuleLookupColumn> rangeLookups = dataAccess.GetRangeAndDimRuleLookupsByUseType(currentUseType, priceBookId);

                if (rangeLookups != null && rangeLookups.Count > 0)
                {
                    foreach (var item in rangeLookups)
                    {
                        TreeNode childNode = new TreeNode();
                        childNode.Tag = item;
                        childNode.Name = item.RangeLookup.Name;
                        childNode.Text = item.RangeLookup.Name;
                        lookupsNode.Nodes.Add(childNode);
                    }
                }

            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.LayoutQuestion))
            {
                TreeNode layoutQATreeNode = treeCache.LayoutQAInputFields;
                if (layoutQATreeNode == null)
                {
                    layoutQATreeNode = new TreeNode() { Name = LayoutQANodeName, Text = Strings.FieldGroupTextLayoutQuestions };
                    treeCache.LayoutQAInputFields = layoutQATreeNode;

                    foreach (Question question in dataAccess.GetLayoutQuestions(onlyListKnownValuesAllowed))
                    {
                        TreeNode newNode = CreateQuestionInputFieldNode(default(QuestionGroup), question, SimpleRuleQuestionTypes.LayoutQuestion);
                        layoutQATreeNode.Nodes.Add(newNode);
                    }
                }
                if (layoutQATreeNode.Nodes.Count != 0)
                {
                    windowSetNode.Nodes.Add(layoutQATreeNode);
                }
            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.MullValue))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = MullValueNodeName;
                childNode.Text = Strings.FieldTextMullValue;

                SimpleRuleQuestion newSimpleRuleQuestion = new SimpleRuleQuestion();
                newSimpleRuleQuestion.Type = SimpleRuleQuestionTypes.MullValue;
                RuleLookupColumn newRuleLookupColumn = new RuleLookupColumn(
                    -1, RuleLookupColumnTypes.MullValue, TemplateTypes.NoTemplate, newSimpleRuleQuestion);

                childNode.Tag = newRuleLookupColumn;

                mullNode.Nodes.Add(childNode);
            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) 
                && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.MullValue))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = MullValueQuestionNodeName;
                childNode.Text = Strings.FieldTextMullValue;

                SimpleRuleQuestion newSimpleRuleQuestion = new SimpleRuleQuestion();
                newSimpleRuleQuestion.Type = SimpleRuleQuestionTypes.MullValue;
                newSimpleRuleQuestion.QuestionType = QuestionTypes.List;
                newSimpleRuleQuestion.SetQuestionConditionTypeFromQuestionType();
                newSimpleRuleQuestion.QuestionName = Strings.FieldTextMullValue;
                RuleLookupColumn newRuleLookupColumn = new RuleLookupColumn(
                    -1, RuleLookupColumnTypes.Question, TemplateTypes.NoTemplate, newSimpleRuleQuestion);

                childNode.Tag = newRuleLookupColumn;

                mullNode.Nodes.Add(childNode);
            }
            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.MullOption))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = MullOptionNodeName;
                childNode.Text = Strings.FieldTextMullOption;


                var newRuleLookupColumn = new RuleLookupColumn(-1, RuleLookupColumnTypes.MullOption, TemplateTypes.NoTemplate);

                childNode.Tag = newRuleLookupColumn;

                mullNode.Nodes.Add(childNode);
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.MullOrientation))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = MullOrientationNodeName;
                childNode.Text = Strings.FieldTextMullOrientation;


                var newRuleLookupColumn = new RuleLookupColumn(-1, RuleLookupColumnTypes.MullOrientation, TemplateTypes.NoTemplate);

                childNode.Tag = newRuleLookupColumn;

                mullNode.Nodes.Add(childNode);
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.MullType))
            {
                TreeNode childNode = new TreeNode();
                childNode.Name = MullTypeNodeName;
                childNode.Text = Strings.FieldTextMullType;


                var newRuleLookupColumn = new RuleLookupColumn(-1, RuleLookupColumnTypes.MullType, TemplateTypes.NoTemplate);

                childNode.Tag = newRuleLookupColumn;

                mullNode.Nodes.Add(childNode);
            }

            if (allowedColumnTypes.Contains(RuleLookupColumnTypes.Question) && allowedQuestionTypes.Contains(SimpleRuleQuestionTypes.ExtensibleMullQuestion))
            {
                TreeNode mullQATreeNode = treeCache.ExtensibleMullQAInputFields;
                if (mullQATreeNode == null)
                {
                    mullQATreeNode = new TreeNode() { Name = MullQANodeName, Text = Strings.FieldGroupTextExtensibleMullQuestions };
                    treeCache.ExtensibleMullQAInputFields = mullQATreeNode;

                    //this grabs ALL mull questions from the database, whether they are active or not.
                    foreach (Question question in dataAccess.GetExtensibleMullQuestions())
                    {
                        var newRuleLookupColumn = new RuleLookupColumn(-1, RuleLookupColumnTypes.Question, TemplateTypes.NoTemplate);
                        SimpleRuleQuestion newSimpleRuleQuestion = new SimpleRuleQuestion();
                        newSimpleRuleQuestion.Type = SimpleRuleQuestionTypes.ExtensibleMullQuestion;
                        newSimpleRuleQuestion.ExtensibleMullQuestionID = question.QuestionIDInt;
                        newSimpleRuleQuestion.QuestionName = question.BackendName;
                        newSimpleRuleQuestion.QuestionType = question.QuestionType;
                        newSimpleRuleQuestion.SetQuestionConditionTypeFromQuestionType();
                        newRuleLookupColumn.SRQ = newSimpleRuleQuestion;

                        //create node for question
                        TreeNode newNode = new TreeNode();
                        newNode.Tag = newRuleLookupColumn;
                        newNode.Name = question.BackendName;
                        newNode.Text = question.BackendName;

                        mullQATreeNode.Nodes.Add(newNode);
                    }
                }
                if (mullQATreeNode.Nodes.Count != 0)
                {
                    mullNode.Nodes.Add(mullQATreeNode);
                }
            }
            
            if (windowNode.Nodes.Count > 0) 
                treeViewToPopulate.Nodes.Add(windowNode);
            if (wrappingNode.Nodes.Count > 0) 
                treeViewToPopulate.Nodes.Add(wrappingNode);
            if (windowSetNode.Nodes.Count > 0) 
                treeViewToPopulate.Nodes.Add(windowSetNode);
            if (mullNode.Nodes.Count > 0)
                treeViewToPopulate.Nodes.Add(mullNode);
            if (lookupsNode.Nodes.Count > 0) 
                treeViewToPopulate.Nodes.Add(lookupsNode);
        }

        private static string GetTemplateTypeTitleCase(TemplateTypes templateType)
        {   
            return CommonLibrary.EnumUIStaticLibrary.GetLocalizedName(templateType, PKToolsBusinessLogic.Strings.ResourceManager);
        }

        /// <summary>
        /// Returns true if the node selected contains a Tag and has no child nodes.
        /// The Tag is a logic object that can be cast as RuleLookupColumn for filling
        /// the grid out.
        /// </summary>
        /// <returns></returns>
        public static bool SelectedNodeIsField(TreeView treeOfFields)
        {
            return treeOfFields.SelectedNode != null
                && treeOfFields.SelectedNode.Tag != null
                && treeOfFields.SelectedNode.Nodes.Count == 0;
        }

        /// <summary>
        /// Returns the index of the first-most selected column that is eligible for removal
        ///  from the lookup grid.
        /// </summary>
        /// <param name="grid">Grid to examine.</param>
        /// <returns>The first selected column except for the cannot-remove value column, or -1 if no columns could be found.</returns>
        public static int GetColumnToRemove(DataGridView grid)
        {
            int colIndex;

            if ((grid.SelectionMode == DataGridViewSelectionMode.FullRowSelect)
                || (grid.SelectionMode == DataGridViewSelectionMode.RowHeaderSelect))
            {
                //no reliable way to determine a column in these modes
                colIndex = -1;
            }
            else if (grid.SelectedColumns.Count > 0)
            {
                //send first selected column
                colIndex = grid.SelectedColumns[0].Index;
            }
            else if (grid.CurrentCell != null)
            {
                colIndex = grid.CurrentCell.ColumnIndex;
            }
            else if (grid.SortedColumn != null)
            {
                colIndex = grid.SortedColumn.Index;
            }
            else
            {
                colIndex = -1;
            }

            //verify that we did not pick the value column or found an erroneous index.
            if (colIndex >= grid.ColumnCount
                || colIndex < -1)
            {
                colIndex = -1;
            }

            return colIndex;
        }

        /// <summary>
        /// Tries to semantically remove a column from the lookup grid if possible.
        /// </summary>
        /// <returns>Null if no error occurs, otherwise the message of the error encountered.</returns>
        public static string TryRemoveSelectedColumn(DataGridView grid)
        {
            int colIndex = GetColumnToRemove(grid);

            if (colIndex != -1)
            {
                if (!grid.Columns[colIndex].Name.Equals(ValueColumnName))
                {
                    grid.Columns.RemoveAt(colIndex);
                    return null;
                }
                else
                {
                    return Strings.MessageCannotRemoveValueColumn;
                }
            }
            else
            {
                return Strings.MessageSelectColumnToRemove;
            }
        }

        public static bool CheckGridEditState(DataGridView grid, bool cancelEdit)
        {
            if (grid.IsCurrentCellInEditMode)
            {
                if (cancelEdit && grid.IsCurrentCellDirty)
                {
                    grid.CancelEdit();
                }

                //returns true if commit succeeds
                return grid.EndEdit();
            }

            //grid will handle forced commit
            return true;
        }

        /// <summary>
        /// Enables or disables commands for interacting with the lookup table rows / columns based on the following conditions:
        /// has a value column which cannot be removed, at least one row exists or not, selection is one or more cells, or if grid is editable.
        /// </summary>
        public static void EnableDisableAttributeGridActions(
            DataGridView grid,
            Button removeColumn,
            ToolStripItem removeRow, ToolStripItem addRow, ToolStripItem insertRow, ToolStripItem generateRows,
            ToolStripItem copy, ToolStripItem paste, ToolStripItem insertCopiedRows,
            ToolStripItem removeColumnToolStrip = null)
        {
            bool gridIsEditable = (!grid.ReadOnly);
            bool hasValueColumn = (grid.Columns.Count > 1 ||
                (grid.Columns.Count == 1 && grid.Columns[0].Name != ValueColumnName));

            removeColumn.Enabled = (gridIsEditable && hasValueColumn);
            if (removeColumnToolStrip != null)
            {
                removeColumnToolStrip.Enabled = (gridIsEditable && hasValueColumn);
            }
            removeRow.Enabled = (gridIsEditable && grid.Rows.Count > 0 && (grid.SelectedRows.Count > 0 || grid.SelectedCells.Count > 0));

            //must eliminate the case where the table is bound by a single value, and no rows can be added apart from the value column.
            bool canBindRowsToGridColumns = gridIsEditable && grid.Columns.Count > 0;
            addRow.Enabled = canBindRowsToGridColumns;

            if (insertRow != null)
            {
                //check for existing grid configuration and disable if necessary.
                insertRow.Enabled = canBindRowsToGridColumns;
            }

            insertCopiedRows.Enabled = canBindRowsToGridColumns;

            //don't allow using the generator when only the value column exists.
            bool generatorPossible = canBindRowsToGridColumns;
            if (generatorPossible && grid.Columns.Count == 1 && grid.Columns[0].Name == ValueColumnName)
            {
                generatorPossible = false;
            }
            generateRows.Enabled = generatorPossible;

            copy.Enabled = (grid.Rows.Count > 0);
            paste.Enabled = (gridIsEditable && grid.Rows.Count > 0);
        }

        public static void AddCopyPasteContextMenuItems(ContextMenu menu, EventHandler copyClickHandler, EventHandler pasteClickHandler, bool pasteEnabled)
        {
            MenuItem copyItem = menu.MenuItems.Add(Strings.Copy, copyClickHandler);
            copyItem.Name = "Copy";
            copyItem.Shortcut = Shortcut.CtrlC;
            copyItem.ShowShortcut = true;

            MenuItem pasteItem = menu.MenuItems.Add(Strings.Paste, pasteClickHandler);
            pasteItem.Name = "Paste";
            pasteItem.Shortcut = Shortcut.CtrlV;
            pasteItem.ShowShortcut = true;
            pasteItem.Enabled = pasteEnabled;
        }

        public static void SetClipboardText(string text)
        {
            try
            {
                System.Windows.Clipboard.SetText(text);
            }
            catch(System.Runtime.InteropServices.ExternalException)
            {
                //WPF clipboard copy can fail on first try due to race condition on the system clipboard.
                //See: http://social.msdn.microsoft.com/Forums/vstudio/en-US/d587f7c5-2eff-4193-938a-bc00dec2fbb8/clipboardsettext-fails-and-invalidoperationexception-is-thrown-when-call-clipboardgettext?forum=wpf
                System.Windows.Clipboard.SetText(text);
            }

            //NOTE: no good equivalent validation logic is available for copying tabular text data
            //from the clipboard to validate that '\t' was not contained in the copied data.
            //Paste perceiving a newline will prematurely terminate the cell it intended to paste into.
            //Unicode unit separator characters which Excel won't use will probably be required to mitigate this scenario,
            //doubling the protection against such a newline character injection might add undesirable burden to customer's
            //modifications of the data externally.
        }

        /// <summary>
        /// Returns the text currently copied to the clipboard. Use <seealso cref="SetClipboardText"/> to set text instead.
        /// </summary>
        /// <returns></returns>
        public static string GetClipboardText()
        {
            try
            {
                return System.Windows.Clipboard.GetText();
            }
            catch (System.Runtime.InteropServices.ExternalException)
            {
                //WPF clipboard copy can fail on first try due to race condition on the system clipboard.
                //See: http://social.msdn.microsoft.com/Forums/vstudio/en-US/d587f7c5-2eff-4193-938a-bc00dec2fbb8/clipboardsettext-fails-and-invalidoperationexception-is-thrown-when-call-clipboardgettext?forum=wpf
                return System.Windows.Clipboard.GetText();
            }
        }

        /// <summary>
        /// Validation error that can be focused on a grid control.
        /// </summary>
        public class LookupValidationError : INotifyPropertyChanged
        {
            public event PropertyChangedEventHandler PropertyChanged;
            public event EventHandler SourceChanged;

            #region Fields
            string m_sMessage = string.Empty;
            string m_sValue = string.Empty;
            LookupValidationErrorDataGridCellSource m_oSource;

            #endregion
            #region Public Properties
            public string Message
            {
                get { return m_sMessage; }
                set
                {
                    if (m_sMessage != value)
                    {
                        m_sMessage = value;
                        OnPropertyChanged("Message");
                    }
                }
            }
            public string Value
            {
                get { return m_sValue; }
                set
                {
                    if (m_sValue != value)
                    {
                        m_sValue = value;
                        OnPropertyChanged("Value");
                    }
                }
            }
            public LookupValidationErrorDataGridCellSource Source
            {
                get { return m_oSource; }
                set
                {
                    if (m_oSource != value)
                    {
                        m_oSource = value;
                        OnPropertyChanged("Source");
                        OnSourceChanged();
                    }
                }
            }
            #endregion
            #region Constructors
            public LookupValidationError() : base() { }
            public LookupValidationError(string NewMessage)
            {
                Message = NewMessage;
            }

            public LookupValidationError(string NewMessage,
                string NewValue)
            {
                Message = NewMessage;
                Value = NewValue;
            }

            public LookupValidationError(string NewMessage,
                string NewValue,
                LookupValidationErrorDataGridCellSource NewSource)
            {
                Message = NewMessage;
                Value = NewValue;
                Source = NewSource;
            }


            #endregion
            #region Public Methods

            /// <summary>
            /// Checks if the source for where the issue came from was set and found to be valid.
            /// </summary>
            /// <returns></returns>
            public bool IsSourceSet()
            {
                if (Source != null)
                {
                    return true;
                }

                return false;
            }

            /// <summary>
            /// If the source is set and found to be valid it will focus on said source.
            /// </summary>
            /// <returns>True if source could be set, False if not.</returns>
            public bool FocusOnSource()
            {
                if (IsSourceSet())
                {
                    return Source.Focus();
                }
                return false;
            }

            #endregion

            #region Event Raisers

            protected void OnPropertyChanged(string PropertyName)
            {

                PropertyChangedEventHandler handler = PropertyChanged;

                if (handler != null)
                {
                    PropertyChanged.Invoke(this, new PropertyChangedEventArgs(PropertyName));
                }

            }
            protected void OnSourceChanged()
            {

                EventHandler handler = SourceChanged;

                if (handler != null)
                {
                    SourceChanged.Invoke(this, new EventArgs());
                }

            }

            #endregion

        }
        /// <summary>
        /// Values that exist to distinguish the different kinds of sources for validation errors. To be used in conjunction with an Object for containing the unique
        /// details for that that source type.
        /// </summary>
        public enum LookupValidationErrorSourceTypes
        {
            NotSpecified,
            DataGridCell,
        }

        /// <summary>
        /// Smart class built to give information what an error was specific to a cell in a DataGridView(iGrid extends DataGridView).
        /// </summary>
        public class LookupValidationErrorDataGridCellSource : INotifyPropertyChanged
        {

            public event PropertyChangedEventHandler PropertyChanged;

            #region Fields

            private DataGridView m_oSourceDataGrid;
            private Point m_oSourceCellPosition = Point.Empty;

            #endregion

            #region Constructors

            public LookupValidationErrorDataGridCellSource()
            { }

            public LookupValidationErrorDataGridCellSource(DataGridView NewSourceDataGrid, Point NewSourceCellPosition)
            {
                SourceDataGrid = NewSourceDataGrid;
                SourceCellPosition = NewSourceCellPosition;
            }

            #endregion

            #region Public Properties


            public LookupValidationErrorSourceTypes SourceType
            {
                get
                {
                    return LookupValidationErrorSourceTypes.DataGridCell;
                }
            }
            public DataGridView SourceDataGrid
            {
                get { return m_oSourceDataGrid; }
                set
                {
                    if (m_oSourceDataGrid != value)
                    {
                        m_oSourceDataGrid = value;
                        OnPropertyChanged("SourceDataGrid");
                    }
                }
            }
            public Point SourceCellPosition
            {
                get { return m_oSourceCellPosition; }
                set
                {
                    if (m_oSourceCellPosition != value)
                    {
                        m_oSourceCellPosition = value;
                        OnPropertyChanged("SourceCellPosition");
                    }
                }
            }
            #endregion
            #region Public Methods


            /// <summary>
            /// Focuses the specified grid cell in the data grid.
            /// </summary>
            /// <returns>True if a cell was found and focused otherwise false.</returns>
            public bool Focus()
            {
                //Time to verify the references exist, probably be a very efficent method if they don't.
                if (SourceDataGrid != null)
                {
                    if (SourceDataGrid.Rows.Count > SourceCellPosition.Y)
                    {
                        if (SourceDataGrid.Columns.Count > SourceCellPosition.X)
                        {
                            SourceDataGrid.Focus();
                            SourceDataGrid.CurrentCell = SourceDataGrid.Rows[SourceCellPosition.Y].Cells[SourceCellPosition.X];
                            return true;
                        }
                    }
                }
                //a reference did not exist return false.
                return false;
            }

            #endregion



            protected virtual void OnPropertyChanged(string PropertyName)
            {

                PropertyChangedEventHandler handler = PropertyChanged;

                if (handler != null)
                {
                    PropertyChanged.Invoke(this, new PropertyChangedEventArgs(PropertyName));
                }

            }
        }
    }

}
