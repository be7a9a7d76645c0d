/*
 * Lets a user edit the translated text of one translation table for one culture in a grid, and
 * write the edits to the database. Initialize fills the culture and table pickers from the
 * configuration and from Translator, and LoadData builds a SELECT that left-joins the base table
 * to its translation table for the chosen culture, then hands the result to LoadDataGridView. The
 * cell edit handlers mark changed cells and flag their row in a Dirty column. SaveData then writes
 * every flagged row in one transaction and reloads. The current table and culture fields set by
 * LoadData are shared by every later query, so LoadData must run before SaveData or
 * GetOpenConnection, and every change of selection is routed through it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

using TormeVex;
using TormeVex.ConfiguratorAndEditor;
using WeltaRia;
using WeltaRiaEditor.EditorClassLibrary;

namespace WeltaRiaEditor
{
    public partial class FormEditTranslations : Form
    {
        /// <summary>
        /// Name of the culture key column in every translation table; SaveToDatabase sets it on
        /// newly inserted rows.
        /// </summary>
        private const string LCID_COLUMN = "LCID";
        /// <summary>
        /// Name given to the DataTable that LoadData fills and then reads back for the grid.
        /// </summary>
        private const string TRANSLATION_TABLE = "TranslationEdit";
        /// <summary>
        /// Appended to a table name to get its translation table, and also used as the alias prefix
        /// for translated columns of the Attribute table.
        /// </summary>
        private const string TRANSLATION_SUFFIX = "Translations";
        /// <summary>
        /// Alias prefix for the untranslated text taken from the base table, so "Name" comes back
        /// as "DefaultName" beside the translated "Name".
        /// </summary>
        private const string DEFAULT_PREFIX = "Default";

        /// <summary>
        /// Set by SaveToDatabase when a saved row has no text left in any translation column;
        /// SaveData then runs DeleteEmptyRows after committing.
        /// </summary>
        private bool m_bDeleteEmptyRows;
        /// <summary>
        /// True while Initialize sets the combo data sources, so the SelectedIndexChanged handlers
        /// those assignments raise do not load or prompt.
        /// </summary>
        private bool m_bLoading;
        private List<string> m_lKeyColumn;
        /// <summary>
        /// Cell text captured when editing starts, compared in CellEndEdit to decide whether the
        /// cell changed.
        /// </summary>
        private string m_sOriginalCellValue;
        private string m_sTranslatorDefaultCulture;
        private List<string> m_lTranslatorCultures;
        private List<string> m_lTranslationColumns;
        /// <summary>
        /// Highlight style put on edited cells; restoring a cell to its original text puts the
        /// row's default style back.
        /// </summary>
        private DataGridViewCellStyle m_oStyleEdit;
        /// <summary>
        /// Read-only checkbox column added last to the grid; its per-row value is what
        /// DirtyDataExists and SaveData check.
        /// </summary>
        private DataGridViewColumn m_colDirty;
        /// <summary>
        /// Transaction of the save in progress, shared with SaveToDatabase so every row update
        /// joins it, and rolled back by SaveData on failure.
        /// </summary>
        private SqlTransaction m_oSaveTransaction;
        /// <summary>
        /// Culture whose data is in the grid; it is used to filter LCID when loading and saving,
        /// and is compared with the combo to detect a real change.
        /// </summary>
        private CultureInfo m_eCultureInfo;
        /// <summary>
        /// Table whose data is in the grid; it chooses the SQL shape, the key and translation
        /// columns, and the connection string.
        /// </summary>
        private TranslationTables m_eCurrentTable;
        private PKToolsConfig m_oPKToolsConfig;

        #region Contructors
        /// <summary>
        /// The edit style is built before InitializeComponent so it is ready before any grid event
        /// can fire.
        /// </summary>
        public FormEditTranslations(PKToolsConfig pkToolsConfig)
        {
            m_oPKToolsConfig = pkToolsConfig;
            m_lTranslatorCultures = pkToolsConfig.TranslatorCultures;
            m_sTranslatorDefaultCulture = pkToolsConfig.TranslatorDefaultCulture;
            m_oStyleEdit = new DataGridViewCellStyle();
            m_oStyleEdit.BackColor = Color.LightSalmon;

            InitializeComponent();
        }
        #endregion

        #region Events
        /// <summary>
        /// Both combos must have a selection before LoadData can run; with no usable culture the
        /// form stays open but saving is disabled.
        /// </summary>
        private void FormEditTranslations_Load(object sender, EventArgs e)
        {
            m_bLoading = true;
            Initialize();
            m_bLoading = false;

            if (cboCulture.SelectedItem == null || cboTable.SelectedItem == null)
            {
                ZALDETIABox.Show("The are currently no locales available for translation.", "Invalid criteria");
                btnSave.Enabled = false;
                return;
            }

            LoadData();
        }

        /// <summary>
        /// Reverting SelectedItem in the Yes-failed and Cancel cases fires this handler again, but
        /// the comparison with m_eCurrentTable then finds no change, so nothing reloads or prompts
        /// twice.
        /// </summary>
        private void cboTable_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The handler skips reloading while Initialize runs, when no culture is selected, or
            // when the selected table is already loaded.
            if (!m_bLoading && cboCulture.SelectedItem != null && m_eCurrentTable != (TranslationTables)cboTable.SelectedItem)
            {
                if (DirtyDataExists())
                {
                    switch (ZALDETIABox.Show("Do you want to save your current changes?", "Dirty data", MessageBoxButtons.YesNoCancel))
                    {
                        case DialogResult.Yes:
                            // A failed save keeps the old table selected so the unsaved edits stay
                            // in the grid; a successful one loads the newly chosen table.
                            if (!SaveData())
                                cboTable.SelectedItem = m_eCurrentTable;
                            else
                                LoadData();
                            break;
                        case DialogResult.No:
                            LoadData();
                            break;
                        case DialogResult.Cancel:
                            cboTable.SelectedItem = m_eCurrentTable;
                            break;
                    }
                }
                else
                {
                    LoadData(); 
                }
            }
        }

        /// <summary>
        /// The culture comparison is by reference, which works because the selected item and
        /// m_eCultureInfo both come from the same data source list built in Initialize.
        /// </summary>
        private void cboCulture_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_bLoading && m_eCultureInfo != (CultureInfo)cboCulture.SelectedItem)
            {
                if (DirtyDataExists())
                {
                    switch (ZALDETIABox.Show("Do you want to save your current changes?", "Dirty data", MessageBoxButtons.YesNoCancel))
                    {
                        case DialogResult.Yes:
                            if (!SaveData())
                                cboCulture.SelectedItem = m_eCultureInfo;
                            else
                                LoadData();
                            break;
                        case DialogResult.No:
                            LoadData();
                            break;
                        case DialogResult.Cancel:
                            cboCulture.SelectedItem = m_eCultureInfo;
                            break;
                    }
                }
                else
                {
                    LoadData(); 
                }
            }
        }

        /// <summary>
        /// btnClose carries DialogResult.Cancel, so the form closes after this handler unless
        /// DialogResult is set back to None, which is how a failed save or a Cancel keeps it open.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            if (DirtyDataExists())
            {
                switch (ZALDETIABox.Show("Do you want to save your current changes before exiting?", "Dirty data", MessageBoxButtons.YesNoCancel))
                {
                    case DialogResult.Yes:
                        if (!SaveData())
                            DialogResult = DialogResult.None;
                        break;
                    case DialogResult.No:
                        break;
                    case DialogResult.Cancel:
                        DialogResult = DialogResult.None;
                        break;
                }
            }
        }

        /// <summary>
        /// LoadData rebuilds every grid column, which loses the sort, so the sorted column's name
        /// and direction are captured first and reapplied after the reload.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            string sortedColumn = string.Empty;
            System.Windows.Forms.SortOrder sortOrder = dgvTranslation.SortOrder;
            if (dgvTranslation.SortedColumn != null)
            {
                sortedColumn = dgvTranslation.SortedColumn.Name;
            }

            // If the save fails the grid is not reloaded, so the user's edits and dirty flags
            // remain for another attempt.
            if (!SaveData())
                return;
            LoadData();

            switch (sortOrder)
            {
                case System.Windows.Forms.SortOrder.Ascending:
                    //Checking to see if a column exists since the table can be different and the column may change
                    if (dgvTranslation.Columns.Contains(sortedColumn))
                    {
                        dgvTranslation.Sort(dgvTranslation.Columns[sortedColumn], ListSortDirection.Ascending);
                    }
                    break;
                case System.Windows.Forms.SortOrder.Descending:
                    if (dgvTranslation.Columns.Contains(sortedColumn))
                    {
                        dgvTranslation.Sort(dgvTranslation.Columns[sortedColumn], ListSortDirection.Descending);
                    }
                    break;
            }
        }

        /// <summary>
        /// DBNull values were loaded as empty strings, so a null Value here only occurs for cells
        /// never filled; both cases compare as empty text.
        /// </summary>
        private void dgvTranslation_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            m_sOriginalCellValue = dgvTranslation[e.ColumnIndex, e.RowIndex].Value != null ? dgvTranslation[e.ColumnIndex, e.RowIndex].Value.ToString() : string.Empty;
        }

        /// <summary>
        /// The Tag of an edited cell keeps its text from before the first edit, so a cell edited
        /// from "A" to "B" and then to "C" stays marked with Tag "A", while editing it back to "A"
        /// clears the mark.
        /// </summary>
        private void dgvTranslation_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            string value = dgvTranslation[e.ColumnIndex, e.RowIndex].Value != null ? dgvTranslation[e.ColumnIndex, e.RowIndex].Value.ToString() : string.Empty;

            if (m_sOriginalCellValue != value)
            {
                // A cell that already has a Tag was changed earlier; it only changes state when
                // the new text equals the original again.
                if (dgvTranslation[e.ColumnIndex, e.RowIndex].Tag != null)
                {
                    //change back to default style
                    if (value == dgvTranslation[e.ColumnIndex, e.RowIndex].Tag.ToString())
                    {
                        // The row's Dirty flag is cleared and then set again if any other
                        // translation cell in the row still holds a Tag, so the row stays flagged
                        // while any of its cells differs.
                        dgvTranslation[e.ColumnIndex, e.RowIndex].Tag = null;
                        dgvTranslation[e.ColumnIndex, e.RowIndex].Style = dgvTranslation.Rows[e.RowIndex].DefaultCellStyle;
                        dgvTranslation[m_colDirty.Name, e.RowIndex].Value = false;

                        foreach (string columnName in m_lTranslationColumns)
                        {
                            if (dgvTranslation[columnName, e.RowIndex].Tag != null)
                            {
                                dgvTranslation[m_colDirty.Name, e.RowIndex].Value = true;
                                break;
                            }
                        }
                    }
                }
                else
                {
                    // First change to this cell: keep the prior text in Tag, highlight the cell
                    // and flag the row for SaveData.
                    dgvTranslation[e.ColumnIndex, e.RowIndex].Tag = m_sOriginalCellValue;
                    dgvTranslation[e.ColumnIndex, e.RowIndex].Style = m_oStyleEdit;
                    dgvTranslation[m_colDirty.Name, e.RowIndex].Value = true;
                }
            }
        }

        /// <summary>
        /// The import dialog gets the same table and culture lists as the combos and both
        /// connection strings; the true argument is the flag that differs from the export call.
        /// </summary>
        private void btnImport_Click(object sender, EventArgs e)
        {
            using (FormTranslationsImportExport formImport = new FormTranslationsImportExport(
                (List<TranslationTables>)cboTable.DataSource, (List<CultureInfo>)cboCulture.DataSource,
                true, m_oPKToolsConfig.PPlusConnectionString, m_oPKToolsConfig.BraberenConnectionString))
            {
                formImport.ShowDialog();
            }
            // The grid is reloaded after the import dialog closes, so it shows what is now in the
            // database and any unsaved grid edits are replaced.
            LoadData();
        }

        /// <summary>
        /// Same dialog as import but with the flag false; no reload follows.
        /// </summary>
        private void btnExport_Click(object sender, EventArgs e)
        {
            using (FormTranslationsImportExport formExport = new FormTranslationsImportExport(
                (List<TranslationTables>)cboTable.DataSource, (List<CultureInfo>)cboCulture.DataSource,
                false, m_oPKToolsConfig.PPlusConnectionString, m_oPKToolsConfig.BraberenConnectionString))
            {
                formExport.ShowDialog();
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Each configured culture is taken as an LCID when it parses as an integer and otherwise
        /// as a culture name; entries that fail to construct are skipped and duplicates are
        /// dropped.
        /// </summary>
        private void Initialize()
        {
            List<CultureInfo> lCultureInfo = new List<CultureInfo>();

            foreach(string sCulture in m_lTranslatorCultures)
            {
                int iCulture;
                
                //Specified by LCID
                if(int.TryParse(sCulture, out iCulture))
                {
                    // An integer entry never falls through to the name lookup: both a valid and an
                    // invalid LCID continue to the next entry.
                    try
                    {
                        CultureInfo newCultureInfo = new CultureInfo(iCulture);
                        if (!lCultureInfo.Contains(newCultureInfo))
                            lCultureInfo.Add(new CultureInfo(iCulture));

                        continue;
                    }
                    catch
                    {
                        continue;
                    }
                }

                //Specified by full name
                try
                {
                    CultureInfo newCultureInfo = new CultureInfo(sCulture);
                    if (!lCultureInfo.Contains(newCultureInfo))
                        lCultureInfo.Add(new CultureInfo(sCulture));

                    continue;
                }
                catch { }
            }

            // The list is sorted with CultureComparer before becoming the data source, which fixes
            // the combo order.
            lCultureInfo.Sort(new CultureComparer());
            cboCulture.DataSource = lCultureInfo;

            //Default culture info
            CultureInfo defaultCulture = CultureInfo.CurrentCulture;

            // The configured default is read the same two ways as the list; if it cannot be built,
            // CultureInfo.CurrentCulture stays the default.
            int iDefaultCulture;
            if (int.TryParse(m_sTranslatorDefaultCulture, out iDefaultCulture))
            {
                try
                {
                    defaultCulture = new CultureInfo(iDefaultCulture);
                }
                catch { }
            }
            else
            {
                try
                {
                    defaultCulture = new CultureInfo(m_sTranslatorDefaultCulture);
                }
                catch { }
            }

            //Check to see if it is part of the li
            if (cboCulture.Items.Contains(defaultCulture))
            {
                // The default is selected only if it is one of the listed cultures; otherwise the
                // first listed culture is used, and with an empty list nothing is selected, which
                // the Load handler reports.
                cboCulture.SelectedItem = defaultCulture;
            }
            else if (cboCulture.Items.Count > 0)
            {
                cboCulture.SelectedIndex = 0;
            }

            // The table list is bound last; both combo bindings happen while m_bLoading is true,
            // so their change events do nothing.
            cboTable.DataSource = Translator.GetTranslationTables();
        }

        /// <summary>
        /// Builds the query text from the selected table's key and translation columns, fills a
        /// DataTable with schema, and passes it to LoadDataGridView.
        /// </summary>
        private void LoadData()
        {
            Cursor = Cursors.WaitCursor;

            string selectStatement = string.Empty;

            // These fields must be set before GetOpenConnection, which picks the database from
            // m_eCurrentTable.
            m_eCurrentTable = (TranslationTables)cboTable.SelectedItem;
            m_eCultureInfo = (CultureInfo)cboCulture.SelectedItem;

            string currentTable = m_eCurrentTable.ToString();
            string translatedTable = currentTable + TRANSLATION_SUFFIX;

            // The base table name differs from the enum name for some tables, while the
            // translation table is always the enum name plus the suffix; both pricing entries read
            // the DimAttrPricing base table.
            if (m_eCurrentTable == TranslationTables.ListValues || m_eCurrentTable == TranslationTables.RuleQuestionText)
            {
                currentTable += "IdentityID";
            }
            else if (m_eCurrentTable == TranslationTables.DimAttrPricing || m_eCurrentTable == TranslationTables.PricingDimAttrPricing)
            {
                currentTable = "DimAttrPricing";
            }
            else if(m_eCurrentTable == TranslationTables.Attribute)
            {
                currentTable = "Attributes";
            }

            // Retrieve the columns that are keyed to the original (non-translated) table
            m_lKeyColumn = Translator.GetKeyColumnForTranslationTable(m_eCurrentTable);

            // Grab the columns that need translating
            m_lTranslationColumns = Translator.GetTranslationColumnsForTable(m_eCurrentTable);

            // For a table Foo with key ID and one translation column Name this builds "SELECT
            // Foo.ID,Foo.Name AS DefaultName, FooTranslations.Name FROM Foo LEFT OUTER JOIN
            // FooTranslations ON Foo.ID = FooTranslations.ID AND FooTranslations.LCID = n", giving
            // the columns ID, DefaultName and Name.
            selectStatement = "SELECT ";

            // Add the column naming to the SELECT clause
            foreach (string column in m_lKeyColumn)
            {
                // For DimAttrPricing the key column is replaced by a DISTINCT GroupID expression
                // that falls back to the base table's GroupID.
                if (m_eCurrentTable == TranslationTables.DimAttrPricing)
                {
                    selectStatement += " DISTINCT  ISNULL(LimitationDimLookupMessageTranslations.GroupID,DimAttrPricing.GroupID)AS GroupID, ";
                }
                else
                {
                    selectStatement += (currentTable + "." + column + ",");
                }
            }

            foreach (string column in m_lTranslationColumns)
            {
                selectStatement += (currentTable + "." + column + " AS " + DEFAULT_PREFIX + column + ", ");
            }

            // For Attribute the translated column is "<column>Translation" and is aliased to
            // "Translations<column>", which is the grid column name SaveToDatabase and
            // GetColumnDisplayName expect.
            foreach (string column in m_lTranslationColumns)
            {
                if (m_eCurrentTable == TranslationTables.Attribute)
                {
                    selectStatement += (translatedTable + "." + column + "Translation AS " + TRANSLATION_SUFFIX + column + ",");
                }
                else
                {
                    selectStatement += (translatedTable + "." + column + ",");
                }
            }

            // Removes the trailing comma left by the last column appended, so the FROM clause
            // follows directly.
            selectStatement = selectStatement.TrimEnd(',');

            // Add the FROM clause, including the table and the LEFT JOIN on the translation table
            selectStatement += " FROM " + currentTable + " LEFT OUTER JOIN " + translatedTable + " ON ";

            // Key columns are ANDed into the join condition, and the LCID test is part of the ON
            // clause instead of a WHERE, so base rows with no translation for this culture still
            // appear with null translated columns.
            bool isFirst = true;
            foreach (string column in m_lKeyColumn)
            {
                if (!isFirst)
                {
                    selectStatement += " And ";
                }

                selectStatement += (currentTable + "." + column + " = " + translatedTable + "." + column);

                isFirst = false;
            }

            // We will only select translations for the culture that we are interested in
            selectStatement += (" AND " + translatedTable + ".LCID = " + m_eCultureInfo.LCID.ToString());


            // For DimAttrPricing the join is extended with an OR branch matching rows whose text
            // contains "No valid" by the negated GroupID, then the rows are filtered through
            // RuleLookupTables.
            if (m_eCurrentTable == TranslationTables.DimAttrPricing)
            {
                selectStatement += " AND DimAttrPricing.AttrValue not LIKE N'%No valid%'";

                selectStatement += " OR (DimAttrPricing.GroupID = -LimitationDimLookupMessageTranslations.GroupID ";

                selectStatement += " AND DimAttrPricing.AttrValue  LIKE N'%No valid%' ";
                selectStatement += (" AND " + translatedTable + ".LCID = " + m_eCultureInfo.LCID.ToString() +")");

                selectStatement += " LEFT JOIN RuleLookupTables ON RuleLookupTables.GroupID = DimAttrPricing.GroupID  WHERE RuleLookupTables.UseType = 4 and RuleLookupTables.LookupType = 1";
                selectStatement += " AND ( DimAttrPricing.fldDesc = N'Limitation Text'  OR DimAttrPricing.AttrValue LIKE N'%No valid%' )";
            }
            else if(m_eCurrentTable == TranslationTables.Attribute)
            {
                selectStatement += " LEFT JOIN RuleLookupTables ON RuleLookupTables.GroupID = attributes.GroupID WHERE RuleLookupTables.UseType = 4 and RuleLookupTables.LookupType = 2";
            }
            else if (m_eCurrentTable == TranslationTables.PricingDimAttrPricing)
            {
                selectStatement += " LEFT JOIN RuleLookupTables ON RuleLookupTables.GroupID = DimAttrPricing.GroupID WHERE RuleLookupTables.UseType = 4 and RuleLookupTables.LookupType = 3 and DimAttrPricing.AttrValue != N'NoValueNV123'";
            }

            // ConfiguratorSetting rows are limited to the names Translator lists as translatable;
            // Template rows are limited to the listed type values.
            if (m_eCurrentTable == TranslationTables.ConfiguratorSetting)
            {
                selectStatement += (" WHERE " + currentTable + ".Name IN ('" + string.Join("','", Translator.GetTranslatableConfiguratorSettings().ToArray()) + "')");
            }
            else if (m_eCurrentTable == TranslationTables.Template)
            {
                //Put this condition on for templates just to make sure it doesnt open any letter templates
                selectStatement += " WHERE Templates.Type IN (1,2,3,4,5,7)";
            }

            // MissingSchemaAction.AddWithKey also loads column lengths, which LoadDataGridView
            // uses as input limits.
            DataSet ds = new DataSet();
            using (SqlConnection conn = GetOpenConnection())
            {
                using (SqlCommand cmdSelect = new SqlCommand(selectStatement, conn))
                {
                    SqlDataAdapter adapter = new SqlDataAdapter(cmdSelect);

                    // Get the missing schema along with the data
                    adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                    // Fill the data along with the schema
                    adapter.Fill(ds, TRANSLATION_TABLE);
                }
            }
            // The group box title shows the table through its TypeDescriptor converter and the
            // culture's display name.
            gbxTranslations.Text = "Translations for Table " + TypeDescriptor.GetConverter(typeof(TranslationTables)).ConvertTo(m_eCurrentTable, typeof(String)) + " in Locale " + m_eCultureInfo.DisplayName + ".";

            LoadDataGridView(ds.Tables[TRANSLATION_TABLE]);
            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Replaces the grid's columns and rows with unbound copies of the DataTable, adding a
        /// Dirty checkbox column last and fixing which columns are read-only or hidden.
        /// </summary>
        private void LoadDataGridView(DataTable dtTranslationTable)
        {
            // Columns are cleared so a different table can bring a different column set; the grid
            // is filled by hand, not bound.
            dgvTranslation.DataSource = null;
            dgvTranslation.Columns.Clear();

            // Create a new, unbounded DataGridViewTextBoxColumn object for each data column 
            // from the original SQL select command.
            // Store reference to new DataGridViewColumn object in DataTable object.
            foreach (DataColumn col in dtTranslationTable.Columns)
            {
                DataGridViewTextBoxColumn dgvCol = new DataGridViewTextBoxColumn();

                dgvCol.Name = col.ColumnName;
                dgvCol.HeaderText = GetColumnDisplayName(col.ColumnName);
                dgvCol.SortMode = DataGridViewColumnSortMode.Automatic;

                // MaxLength is only positive for text columns whose length came with the schema,
                // so edits cannot exceed the database column size.
                if (col.MaxLength > 0)
                {
                    dgvCol.MaxInputLength = col.MaxLength;
                }

                dgvTranslation.Columns.Add(dgvCol);
            }

            // The Dirty column is created again on every load, and values start false, so a reload
            // always starts with no pending edits.
            m_colDirty = new DataGridViewCheckBoxColumn();
            m_colDirty.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;
            m_colDirty.HeaderText = "Edited";
            m_colDirty.Name = "Dirty";
            m_colDirty.ReadOnly = true;
            m_colDirty.Resizable = DataGridViewTriState.False;
            m_colDirty.SortMode = DataGridViewColumnSortMode.Automatic;
            dgvTranslation.Columns.Add(m_colDirty);

            // The untranslated default text is shown for reference only.
            foreach (string column in m_lTranslationColumns)
            {
                //Setting default columns to readonly
                dgvTranslation.Columns[(DEFAULT_PREFIX + column)].ReadOnly = true;
            }

            //Setting key columns to readonly and not visible as needed
            foreach (string column in m_lKeyColumn)
            {
                //needed to set this to readonly as requested in bug 32593
                if ( m_eCurrentTable == TranslationTables.AttributeGroup && column == "VersionID")
                {
                    // For AttributeGroup the VersionID key stays visible though read-only; every
                    // other key column is hidden and read-only, still present so SaveToDatabase
                    // can read key values.
                    dgvTranslation.Columns[column].ReadOnly = true;
                    dgvTranslation.Columns[column].Visible = true;
                }
                else
                {
                    dgvTranslation.Columns[column].ReadOnly = true;
                    dgvTranslation.Columns[column].Visible = false;
                } 
            }

            // Used only for ListValues, to keep the first row seen for each value in the first
            // column.
            HashSet<string> distinctGroupNames = new HashSet<string>();

            //If the table exsts remove duplicate rows and load data into the grid
            foreach (DataRow dtRow in dtTranslationTable.Rows)
            {
                object[] values = new object[dgvTranslation.Columns.Count];
                int i = 0;
                
                // A DimAttrPricing row whose default text contains "No valid" and whose key is
                // positive has its key negated as text, so GroupID 12 becomes -12, matching the
                // negated GroupID in the query's join and keeping it apart from the ordinary row.
                if(m_eCurrentTable == TranslationTables.DimAttrPricing && dtRow[DEFAULT_PREFIX + m_lTranslationColumns[0]].ToString().IndexOf("No valid") > -1 && (int)dtRow[m_lKeyColumn[0]] > 0)
                {
                    dtTranslationTable.Columns[m_lKeyColumn[0]].ReadOnly = false;
                    dtRow[m_lKeyColumn[0]] = ("-" + dtRow[m_lKeyColumn[0]]);
                }

                // Values are placed in grid column order, which is DataTable column order followed
                // by the Dirty column, so index i lines up with Rows.Add.
                foreach (DataGridViewColumn dgvCol in dgvTranslation.Columns)
                {
                    if (dgvCol.Name != m_colDirty.Name)
                    {
                        values[i] = (dtRow[dgvCol.Name] != System.DBNull.Value) ? dtRow[dgvCol.Name] : string.Empty;
                    }
                    else
                    {
                        values[i] = false;
                    }
                    i++;
                }

                // For ListValues a row is added only when the first value is new, so several rows
                // with the same first value show as one editable row.
                if (m_eCurrentTable == TranslationTables.ListValues)
                {
                    // We want only one group name per translation, not one per displayorder
                    if (!distinctGroupNames.Contains(values[0].ToString()))
                    {
                        distinctGroupNames.Add(values[0].ToString());
                        dgvTranslation.Rows.Add(values);
                    }
                }
                else
                {
                    dgvTranslation.Rows.Add(values);
                }
            }
        }

        /// <summary>
        /// Turns a query column name into a header: "DefaultName" gives "Name (default)", a
        /// translated "Name" gives "Name (xx-YY)" using the culture name, and other non-translation
        /// columns keep their query names.
        /// </summary>
        private string GetColumnDisplayName(string sCurrentColumnName)
        {
            bool isDefault = false;
            string displayName = sCurrentColumnName;

            //This will be false if it is a translated text column
            if (m_lKeyColumn.Contains(displayName) && m_eCurrentTable == TranslationTables.Attribute)
            {
                // For Attribute, key columns keep their names, so a key whose name begins with a
                // prefix is not altered.
                return displayName;
            }

            //remove the default prefix
            if (displayName.StartsWith(DEFAULT_PREFIX))
            {
                // Only the prefixed default columns are marked as default; the flag picks the "
                // (default)" ending later.
                displayName = displayName.Remove(0, DEFAULT_PREFIX.Length);
                isDefault = true;
            }


            //remove the translated suffix
            if (displayName.StartsWith(TRANSLATION_SUFFIX))
            {
                // Strips the alias prefix used for Attribute translated columns, so
                // "TranslationsName" resolves to "Name".
                displayName = displayName.Remove(0, TRANSLATION_SUFFIX.Length);
            }

            //if this is not a translation column, the display name is fine
            if (!m_lTranslationColumns.Contains(displayName) && m_eCurrentTable != TranslationTables.AttributeGroup)
            {
                // For AttributeGroup this return is skipped, so its key columns also get friendly
                // names and a culture ending, apart from Version ID.
                return sCurrentColumnName;
            }

            //translate it if needed
            switch(displayName.ToUpper())
            {
                case "GROUPNAME":
                    displayName = "Group name";
                    break;
                case "NAME":
                    displayName = "Name";
                    break;
                case "DISPNAME":
                    displayName = "Display name";
                    break;
                case "STRINGVALUE":
                    displayName = "String value";
                    break;
                //This is used in multiple tables
                case "DISPLAYNAME":
                    //These two tables have a display name column not just name
                    switch(m_eCurrentTable)
                    {
                        case TranslationTables.DropObject:
                        case TranslationTables.MaterialDispName:
                            displayName =  "Display name";
                            break;
                        default:
                            displayName =  "Name";
                            break;
                    }
                    break;
                case "VERSIONID":
                    displayName = "Version ID";
                    break;
                case "ATTRVALUE":
                    displayName = "Display Message";
                    break;
                default:
                    break;
            }

            // For tables where FullQuestion reports the column is reused, the header reads
            // MarketingText.
            if (displayName.ToUpper() == "InfoLinkToolTipMessage".ToUpper() && FullQuestion.TableUsesRepurposedInfoLinkToolTipMessageAsMarketingText(m_eCurrentTable))
            {
                displayName = "MarketingText";
            }

            // Add " (default)" to the default column headers and " (*locale*)" to the translated column headers
            if (isDefault)
            {
                displayName += " (default)";
            }
            else if (cboCulture.SelectedItem != null)
            {
                // The culture's name, not its numeric LCID, goes in the header.
                string sCurrentLCID = ((CultureInfo)cboCulture.SelectedItem).Name;

                //Do not add culture if it is the version id
                if (displayName != "Version ID")
                {
                    displayName += " (" + sCurrentLCID + ")";
                }
            }

            return displayName;
        }

        /// <summary>
        /// Returns true only when every dirty row was written and committed; on any failure it
        /// reports the message, tries to roll back and returns false so callers keep the current
        /// selection or keep the form open.
        /// </summary>
        private bool SaveData()
        {
            try
            {
                // Reset for each save, so only rows emptied in this save trigger the cleanup.
                m_bDeleteEmptyRows = false;
                using (SqlConnection conn = GetOpenConnection())
                {
                    // Create a transaction on our entire save so that if we fail on any
                    // particular save, we rollback all the changes
                    m_oSaveTransaction = conn.BeginTransaction();

                    // Go through each row in the grid and check to see if it's dirty.
                    // If it is, then save it to the database
                    foreach (DataGridViewRow dgvRow in dgvTranslation.Rows)
                    {
                        // Rows whose Dirty flag is false are not touched, even if they differ from
                        // the database.
                        if (Convert.ToBoolean(dgvRow.Cells[m_colDirty.Name].Value))
                        {
                            SaveToDatabase(dgvRow, conn);
                        }
                    }

                    // If we got through it all okay, then commit the save
                    m_oSaveTransaction.Commit();

                    // Attempt to delete the empty rows, but if it fails, this is not a mission
                    // critical error 
                    if (m_bDeleteEmptyRows)
                    {
                        // The cleanup runs after the commit and outside the transaction, so its
                        // failure is ignored and does not undo the saved rows.
                        try
                        {
                            DeleteEmptyRows(conn);
                        }
                        catch { }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                ZALDETIABox.Show("There was an error saving to the database:" + Environment.NewLine + ex.Message, "Save error");
                // Rollback throws InvalidOperationException when the transaction can no longer be
                // rolled back, such as after a commit; that case is swallowed so the error message
                // stays the only report.
                if (m_oSaveTransaction != null)
                {
                    try
                    {
                        m_oSaveTransaction.Rollback();
                    }
                    catch (InvalidOperationException) { }
                }
                return false;
            }
        }

        /// <summary>
        /// Reads this row's existing translation for the culture, updates it or creates it, and
        /// writes it back through a SqlCommandBuilder inside the shared save transaction.
        /// </summary>
        private void SaveToDatabase(DataGridViewRow dgvRow, SqlConnection conn)
        {
            string sqlstr = string.Empty;
            bool isRowEmpty = true;
            string translatedTable = m_eCurrentTable.ToString() + TRANSLATION_SUFFIX;
            List<SqlParameter> keyParameters = new List<SqlParameter>();

            // Create the select statement for the appropriate record
            sqlstr = "SELECT * FROM " + translatedTable;
            sqlstr += " WHERE ";

            bool isFirst = true;
            foreach (string column in m_lKeyColumn)
            {
                if (!isFirst)
                {
                    sqlstr += " And ";
                }

                // Key values go in as numbered parameters, @Key0, @Key1 and so on, while column
                // names and the LCID are written into the text.
                string parameterName = "@Key" + keyParameters.Count;
                sqlstr += translatedTable + "." + column + " = " + parameterName;
                keyParameters.Add(new SqlParameter(parameterName, dgvRow.Cells[column].Value.ToString()));

                isFirst = false;
            }

            // We will only select translations for the culture that we are interested in
            sqlstr += (" AND " + translatedTable + ".LCID = '" + m_eCultureInfo.LCID.ToString() + "'");

            DataSet ds = new DataSet();
            using (SqlCommand cmd = new SqlCommand(sqlstr, conn))
            {
                cmd.Parameters.AddRange(keyParameters.ToArray());

                // Give the select command the proper transaction
                cmd.Transaction = m_oSaveTransaction;

                // Set up the data adapter
                SqlDataAdapter adapter = new SqlDataAdapter(cmd);

                // Create a builder object so that we can perform the appropriate insert/update/delete depending
                // on what occurred
                SqlCommandBuilder scb = new SqlCommandBuilder(adapter);

                // At most the first matching row is used; with none, a new row is built from the
                // grid's key values and the current LCID.
                adapter.Fill(ds, translatedTable);

                bool bNew = false;
                DataRow dtrRow;
                if (ds.Tables[translatedTable].Rows.Count > 0)
                {
                    dtrRow = ds.Tables[translatedTable].Rows[0];
                }
                else
                {
                    dtrRow = ds.Tables[translatedTable].NewRow();
                    foreach (string column in m_lKeyColumn)
                    {
                        dtrRow[column] = dgvRow.Cells[column].Value;
                    }

                    // We will only select translations for the culture that we are interested in
                    dtrRow[LCID_COLUMN] = m_eCultureInfo.LCID;
                    bNew = true;
                }

                // Every translation column is written, so a cleared cell is stored as an empty
                // string instead of keeping its old text.
                foreach (string column in m_lTranslationColumns)
                {
                    // For Attribute the grid column is the prefixed alias while the table column
                    // is "<column>Translation".
                    DataGridViewCell cell = dgvRow.Cells[m_eCurrentTable == TranslationTables.Attribute ? TRANSLATION_SUFFIX + column : column];
                    if (cell.Value != null && cell.Value.ToString().Length > 0)
                    {
                        if (translatedTable == TranslationTables.Attribute.ToString() + TRANSLATION_SUFFIX)
                        {
                            dtrRow[column + "Translation"] = dgvRow.Cells[TRANSLATION_SUFFIX + column].Value;
                        }
                        else
                        {
                            dtrRow[column] = dgvRow.Cells[column].Value;
                        }

                        isRowEmpty = false;
                    }
                    else
                    {
                        if (translatedTable == TranslationTables.Attribute.ToString() + TRANSLATION_SUFFIX)
                        {
                            dtrRow[column + "Translation"] = string.Empty;
                        }
                        else
                        {
                            dtrRow[column] = string.Empty;
                        }
                    }
                }

                // A new row must be added to the DataTable so Update sends an INSERT; an existing
                // row was changed in place and is sent as an UPDATE.
                if (bNew)
                {
                    ds.Tables[translatedTable].Rows.Add(dtrRow);
                }

                adapter.Update(ds, translatedTable);

                // The row has been written with all its translation columns empty; SaveData then
                // removes such rows.
                if (isRowEmpty)
                {
                    m_bDeleteEmptyRows = true;
                }
            }
        }

        /// <summary>
        /// Deletes every row of the current translation table whose translation columns are all
        /// null or empty, for every LCID, not only the rows just saved.
        /// </summary>
        private void DeleteEmptyRows(SqlConnection conn)
        {
            string translatedTable = m_eCurrentTable.ToString() + TRANSLATION_SUFFIX;

            // With columns A and B this builds "DELETE FROM XTranslations WHERE (A IS NULL OR A =
            // '') AND (B IS NULL OR B = '') ".
            string sqlstr = "DELETE FROM " + translatedTable + " WHERE ";
            bool bFirst = true;
            foreach (string column in m_lTranslationColumns)
            {
                if (!bFirst)
                {
                    sqlstr += " AND ";
                }

                sqlstr += "(" + column + " IS NULL OR " + column + " = '') ";
                bFirst = false;
            }

            using (SqlCommand cmdDelete = new SqlCommand(sqlstr, conn))
            {
                cmdDelete.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Any row with its Dirty checkbox set counts; an empty grid gives false.
        /// </summary>
        private bool DirtyDataExists()
        {
            foreach (DataGridViewRow row in dgvTranslation.Rows)
            {
                if (Convert.ToBoolean(row.Cells[m_colDirty.Name].Value))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Chooses the PPlus connection string when Translator maps the current table to that
        /// database, and otherwise the other configured one; the caller owns the opened connection
        /// and disposes it.
        /// </summary>
        private SqlConnection GetOpenConnection()
        {
            string connectionString = m_oPKToolsConfig.BraberenConnectionString;
            if (Translator.GetDatabaseTypeForTranslationTable(m_eCurrentTable) == TranslationTableDatabase.PPlus)
            {
                connectionString = m_oPKToolsConfig.PPlusConnectionString;
            }

            SqlConnection retVal = new SqlConnection(connectionString);
            retVal.Open();
            return retVal;
        }

        #endregion
    }
}
