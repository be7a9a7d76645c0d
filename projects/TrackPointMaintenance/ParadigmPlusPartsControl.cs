/*
 * Hosts an editable grid of rows from the shared DataSet's ParadigmPlusParts_Parts table, in one
 * of two modes chosen by Initialize: the parts related to the item master current in another
 * binding source, or all parts narrowed by a part-number prefix typed in the toolbar. Initialize
 * must run first, because it wires the binding sources, combo lists and new-row handler that every
 * grid event relies on. During an edit, cell events swap each brand-dependent combo to a filtered
 * list. Validation sets cell and row error text, and grid data errors are gathered into a keyed
 * table published through DataErrors.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using TormeVex;
using System.Linq;

namespace TrackPointMaintenance
{
    public partial class ParadigmPlusPartsControl : UserControl
    {
        #region Data members
        /// <summary>
        /// Shared DataSet passed to Initialize; this control reads its tables by name and hooks the
        /// TableNewRow event of ParadigmPlusParts_Parts, which Dispose unhooks again.
        /// </summary>
        private DataSet m_oTrackPointData = null;
        /// <summary>
        /// Source the grid binds to; its DataSource is a BindingSource in item-master mode and a
        /// DataView in all-parts mode, which decides whether the new-row defaults and the
        /// CurrentChanged handler take effect.
        /// </summary>
        private BindingSource m_bsParadigmPlusParts = null;
        /// <summary>
        /// Data access object received in Initialize, used to fill new rows from the item master
        /// and disposed together with this control.
        /// </summary>
        private TrackPointMaintenanceDataAccess m_oDataAccess = null;
        /// <summary>
        /// Set by CellValidating when the last validated cell held a non-numeric value in a numeric
        /// column, and read through the InvalidData property.
        /// </summary>
        private bool m_InvalidData = false;
        /// <summary>
        /// Error table from SharedFunctions.CreateErrorDataTable that collects grid data errors;
        /// the whole table is sent with every DataErrors call.
        /// </summary>
        private DataTable m_oParadigmPlusPartDataErrors = null;
        /// <summary>
        /// Part number of the current row last seen by the CurrentChanged handler, used to notice a
        /// move to a different part and clear the error table.
        /// </summary>
        private string m_sCurrentItemMasterCode = null;
        /// <summary>
        /// Becomes true only at the end of Initialize, after every binding is in place.
        /// </summary>
        private bool m_IsInitialized = false;
        /// <summary>
        /// Unfiltered view of DiscountCodes that the discount-code column shows when no cell is
        /// being edited.
        /// </summary>
        private BindingSource m_bsAllDiscountCodes;
        /// <summary>
        /// Second view of DiscountCodes whose filter is set to the row's brand scope while a
        /// discount-code cell is edited, and removed again in CellEndEdit.
        /// </summary>
        private BindingSource m_bsFilteredDiscountCodes;
        /// <summary>
        /// Each parent-dependent combo has two views of its table: the Filter one is given to a
        /// cell and narrowed to the parent's ID while it is edited, and the Unfilter one is handed
        /// back when the edit ends so the stored ID can still be matched.
        /// </summary>
        private BindingSource catalogFilter;
        private BindingSource catalogUnfilter;
        private BindingSource productFilter;
        private BindingSource productUnfilter;
        private BindingSource styleFilter;
        private BindingSource styleUnfilter;
        /// <summary>
        /// Mode chosen in Initialize; true binds the grid to the parts of the current item master,
        /// false shows all parts with the prefix filter.
        /// </summary>
        public bool m_bFilterByItemMaster = false;
        /// <summary>
        /// True while Initialize runs, so SetParadigmPlusPartsFilters does nothing until the
        /// bindings it relies on exist.
        /// </summary>
        private bool m_bIsLoading = false;
        #endregion

        #region Events and Delegates
        /// <summary>
        /// Raised with the error table and the ParadigmPlusParts tab whenever a new data error is
        /// added or the table is cleared.
        /// </summary>
        public event DataErrorHandler DataErrors;
        #endregion

        #region Constructors
        /// <summary>
        /// Builds the designer controls only; the grid has no data until Initialize is called.
        /// </summary>
        public ParadigmPlusPartsControl()
        {
            InitializeComponent();
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Binds the grid to TrackPointData in the mode given by filterByItemMaster. ItemMasterData
        /// is used only in item-master mode and must expose the relation used as DataMember.
        /// DataAccess is kept for new-row defaults and is disposed along with this control.
        /// </summary>
        public void Initialize(DataSet TrackPointData, BindingSource ItemMasterData, TrackPointMaintenanceDataAccess DataAccess, bool filterByItemMaster)
        {
            // Blocks SetParadigmPlusPartsFilters while setup runs, including any TextChanged from
            // the part-number box.
            m_bIsLoading = true;
            // Store the reference to the TrackPoint data.
            m_oTrackPointData = TrackPointData;

            // Store the reference to the Data Access.
            m_oDataAccess = DataAccess;

            // Setup the data error table.
            m_oParadigmPlusPartDataErrors = SharedFunctions.CreateErrorDataTable();

            // Don't auto-generate the colums.
            dgvParadigmPlusParts.AutoGenerateColumns = false;

            // A DBNull brand, catalog, product or style ID then shows with null as the cell's
            // display value.
            chBrand.DefaultCellStyle.NullValue = null;
            chCatalog.DefaultCellStyle.NullValue = null;
            chProduct.DefaultCellStyle.NullValue = null;
            chStyleShape.DefaultCellStyle.NullValue = null;

            // Bind the ComboBox colums to the appropriate tables.
            SetupComboboxColumns();

            // Initialize the ParadigmPlus Part binding sources.
            m_bsParadigmPlusParts = new BindingSource();

            // In item-master mode the child list of the current item master is shown, through the
            // ItemMastersToParadigmPlusParts member of ItemMasterData. The read-only chPartNumber
            // is kept, and the editable part-number combo is removed.
            m_bFilterByItemMaster = filterByItemMaster;
            if (m_bFilterByItemMaster)
            {
                // Filter the parts based on the item master.
                m_bsParadigmPlusParts.DataSource = ItemMasterData;
                // This member turns the source into the related part rows of whichever item master
                // is current in ItemMasterData, so the grid follows that selection.
                m_bsParadigmPlusParts.DataMember = "ItemMastersToParadigmPlusParts";
                // Subscribed only in this mode; Dispose removes it under the same
                // m_bFilterByItemMaster test.
                m_bsParadigmPlusParts.CurrentChanged += new EventHandler(m_bsParadigmPlusParts_CurrentChanged);
                // Hide the filters.
                tsContainerParadigmPlusParts.TopToolStripPanelVisible = false;
                // Remove the Part Number combo box column used by the Parts Tree.
                if (dgvParadigmPlusParts.Columns.Contains(chPartsTreePartNumber))
                    dgvParadigmPlusParts.Columns.Remove(chPartsTreePartNumber);
            }
            else
            {
                // Show all of the parts.
                m_bsParadigmPlusParts.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_Parts"]);

                // The copy and paste context menu, which carries the Ctrl+C and Ctrl+V shortcuts,
                // is attached only when all parts are shown.
                this.ContextMenuStrip = cmsParadigmPlusParts;

                // Remove the Part Number column that gets filled in by the item master.
                if (dgvParadigmPlusParts.Columns.Contains(chPartNumber))
                    dgvParadigmPlusParts.Columns.Remove(chPartNumber);
            }

            // Set the binding source for the data grid.
            dgvParadigmPlusParts.DataSource = m_bsParadigmPlusParts;

            // Add a handler for new rows so the required properties can be set.
            m_oTrackPointData.Tables["ParadigmPlusParts_Parts"].TableNewRow += new DataTableNewRowEventHandler(ParadigmPlusPartsControl_TableNewRow);

            // The flags change only after every binding and handler is set, so the closing filter
            // call below is the first one the loading guard lets through.
            m_IsInitialized = true;
            m_bIsLoading = false;

            // Applies the initial filter in all-parts mode; with an empty part-number box this
            // keeps only parts whose item master is not deleted.
            if (!filterByItemMaster)
            {
                SetParadigmPlusPartsFilters();
            }
        }

        /// <summary>
        /// Pushes pending edits into the DataSet. Validate raises the validation events, EndEdit
        /// commits the cell editor to the grid, and EndCurrentEdit on the binding's CurrencyManager
        /// writes the row into the underlying DataRow.
        /// </summary>
        public void CommitCurrentChanges()
        {
            // Fire the validation events so all the data can be verified.
            Validate();
            dgvParadigmPlusParts.EndEdit();

            // End any bindings on the Item Master and Variant data grids.
            if ((dgvParadigmPlusParts != null) && (dgvParadigmPlusParts.DataSource != null))
            {
                dgvParadigmPlusParts.BindingContext[dgvParadigmPlusParts.DataSource, dgvParadigmPlusParts.DataMember].EndCurrentEdit();
            }
        }

        /// <summary>
        /// Runs the record-level checks on a DataRow, outside the grid, using the same messages the
        /// cell checks produce.
        /// </summary>
        public bool IsPartValid(DataRow Part, out string completeErrorMessage)
        {
            // Messages from each check are appended to strErrorMessage in this order: extended
            // description, dates, node string, then the cut-length unit rule.
            bool blnIsPartValid = true;

            // Setup the error message.
            string strErrorMessage = null;
            completeErrorMessage = null;
            
            // The as-casts yield null for DBNull, so a missing date skips every comparison that
            // needs it.
            DateTime? Available = Part["AvailableDate"] as DateTime?;
            DateTime? EndMfg = Part["EndMfgDate"] as DateTime?;
            DateTime? Obsolete = Part["ObsoleteDate"] as DateTime?;
            
            if (Part["PartExtendedDescription"] != null && Part["PartExtendedDescription"] != DBNull.Value && Part["PartExtendedDescription"].ToString().Trim() != string.Empty)
            {
                strErrorMessage += string.Format("The {0} is required", "Extended Description") + ". Set the Description for the item master. ";
            }

            // Validate the part dates.
            PartHasValidDates(Available, EndMfg, Obsolete, true, true, ref strErrorMessage);

            // Validate the node string.
            if (Part["NodeString"] != null && Part["NodeString"] != DBNull.Value && Part["NodeString"].ToString().Trim() != string.Empty)
            {
                // Node-string messages are added only when the string has some text other than
                // spaces.
                IsNodeStringValid(Part["NodeString"].ToString(), ref strErrorMessage);
            }
            
            // Validate the cut length UOM is specified when the unit of measure of source is 'Cut Length Unit'
            if (Part["PricingUnitOfMeasureSource"] != null && Part["PricingUnitOfMeasureSource"] != DBNull.Value && (PartUnitOfMeasureSource)Part["PricingUnitOfMeasureSource"] == PartUnitOfMeasureSource.CutLengthUnit) {
                // Cut-length pricing needs a cut-length unit; a null, DBNull or all-space unit
                // adds the message.
                if (Part["CutLengthUnitOfMeasure"] == null || Part["CutLengthUnitOfMeasure"] == DBNull.Value || ((String)Part["CutLengthUnitOfMeasure"]).Trim() == string.Empty)
                {
                    strErrorMessage += string.Format("The {0} is required", "Cut Length Unit of Measure") + " when pricing per cut length unit. Set the Cut Length unit for the item master. ";
                }
            }

            return blnIsPartValid;
        }

        /// <summary>
        /// Copying is delegated to SharedFunctions on the grid's current selection.
        /// </summary>
        public void CopySelected()
        {
            SharedFunctions.CopyFromDataGrid(dgvParadigmPlusParts);
        }

        public void PasteToGrid()
        {
            // Pastes into the grid; the parts table is also handed to
            // SharedFunctions.PasteToDataGrid along with a true flag.
            SharedFunctions.PasteToDataGrid(dgvParadigmPlusParts, m_oTrackPointData.Tables["ParadigmPlusParts_Parts"], true);
        }

        public void SelectAll()
        {
            dgvParadigmPlusParts.SelectAll();
        }
        #endregion

        #region Public properties
        /// <summary>
        /// Detects invalid data.
        /// </summary>
        public bool InvalidData { get { return m_InvalidData; } }

        /// <summary>
        /// True once Initialize has completed.
        /// </summary>
        public bool IsInitialized { get { return m_IsInitialized; } }
        #endregion

        #region Private methods

        // Use this to check if the passed cell's value is valid, nulls aren't allowed.
        private bool IsCellValid(int RowIndex, int ColumnIndex, object CellValue)
        {
            // Holds the single message for this cell; a null or empty value at the end means the
            // cell passed.
            string strErrorMessage = null;
            // Receives float.TryParse output; only whether the parse succeeds is used.
            float floatResult = 0;

            // The checks are picked by column index, so each cell is checked only against the rule
            // for its own column; any other column always passes.
            if (ColumnIndex == chExtendedDescription.Index)
            {
                //validate that Extended Description is not empty
                if (CellValue == null || CellValue == DBNull.Value || CellValue.ToString().Trim() == string.Empty)
                {
                    strErrorMessage = string.Format("The {0} is required", "Extended Description") + ". Set the Description for the item master.";
                }
            }
            else if (ColumnIndex == chPricingUOMSource.Index)
            {
                // Validate the cut length UOM is specified when the unit of measure of source is 'Cut Length Unit'
                if (dgvParadigmPlusParts.Rows[RowIndex].Cells[ColumnIndex].Value != null 
                    && dgvParadigmPlusParts.Rows[RowIndex].Cells[ColumnIndex].Value != DBNull.Value 
                    && (PartUnitOfMeasureSource)dgvParadigmPlusParts.Rows[RowIndex].Cells[ColumnIndex].Value == PartUnitOfMeasureSource.CutLengthUnit)
                {
                    // Reads the cut-length unit cell from the same row, because this rule lives on
                    // the pricing column but depends on a sibling value.
                    object objCutLengthValue = dgvParadigmPlusParts.Rows[RowIndex].Cells[chCutLengthUOM.Index].Value;
                    if (objCutLengthValue == null || objCutLengthValue == DBNull.Value || objCutLengthValue.ToString().Trim() == string.Empty)
                    {
                        // For example, a row priced per Cut Length Unit with an empty cut-length
                        // unit gets this message on its Price Per cell.
                        strErrorMessage = string.Format("The {0} is required", "Cut Length Unit of Measure") + " when pricing per cut length unit. Set the Cut Length unit for the item master.";
                    }
                }
            }
            else if (ColumnIndex == chNodeString.Index)
            {
                // Validate the node string.
                if (CellValue != null && CellValue != DBNull.Value && CellValue.ToString().Trim() != string.Empty)
                {
                    // Node-string text is checked only when it has content; an empty node string
                    // is allowed.
                    IsNodeStringValid(CellValue.ToString(), ref strErrorMessage);
                }
            }
            else if (ColumnIndex == chAvailableDate.Index || ColumnIndex == chEndMfgDate.Index || ColumnIndex == chObsoleteDate.Index)
            {
                // Vaidated the available date.
                DateTime? Available = dgvParadigmPlusParts.Rows[RowIndex].Cells[chAvailableDate.Index].Value as DateTime?;
                // Both sibling dates come from the row, not from CellValue, so the comparison uses
                // the stored values of the other two date cells.
                DateTime? EndMfg = dgvParadigmPlusParts.Rows[RowIndex].Cells[chEndMfgDate.Index].Value as DateTime?;
                // Non-date values, including DBNull, become null through the as-cast and take no
                // part in the comparison.
                DateTime? Obsolete = dgvParadigmPlusParts.Rows[RowIndex].Cells[chObsoleteDate.Index].Value as DateTime?;

                // The available date is checked against both the end-manufacture and the
                // obsolete date; each of those against the available date.
                if (ColumnIndex == chAvailableDate.Index || ColumnIndex == chEndMfgDate.Index)
                {
                    // Validate the part dates.
                    PartHasValidDates(Available, EndMfg, Obsolete, true, false, ref strErrorMessage);
                }
                // Editing Available runs both comparisons, while editing End Mfg or Obsolete runs
                // only its own. For example, an available date after the end-manufacture date is
                // flagged on the Available and End Mfg cells but not on the Obsolete cell.
                if (ColumnIndex == chAvailableDate.Index || ColumnIndex == chObsoleteDate.Index)
                {
                    PartHasValidDates(Available, EndMfg, Obsolete, false, true, ref strErrorMessage);
                }
            }
            else if (ColumnIndex == chListPrice.Index
                || ColumnIndex == chListPriceAdder.Index
                || ColumnIndex == chWeight.Index
                || ColumnIndex == chWidth.Index
                || ColumnIndex == chDepth.Index
                || ColumnIndex == chHeight.Index
                || ColumnIndex == chStockLength.Index
                || ColumnIndex == chShippingQuantity.Index)
            {
                // Blank numeric cells pass; only non-empty text that float.TryParse rejects fails.
                // For example "12.5" passes and "abc" fails. Parsing uses the current culture.
                if (CellValue != null && CellValue != DBNull.Value && CellValue.ToString().Trim() != string.Empty)
                {
                    if (!float.TryParse(CellValue.ToString().Trim(), out floatResult))
                    {
                        // The header text names the column, giving "The Weight must be a numeric
                        // value" for the weight column.
                        strErrorMessage = string.Format("The {0} must be a numeric value", dgvParadigmPlusParts.Columns[ColumnIndex].HeaderText);
                    }
                }
            }

            // Check for error messages.
            dgvParadigmPlusParts.Rows[RowIndex].Cells[ColumnIndex].ErrorText = strErrorMessage;

            // A cell error also marks the whole row, so the row header shows that something in it
            // needs attention.
            if (!String.IsNullOrEmpty(strErrorMessage))
            {
                // Set the error text in the row also.
                dgvParadigmPlusParts.Rows[RowIndex].ErrorText = "This row is missing required data";
                return false;
            }
            else
            {
                // On success the row-level text is handed to SharedFunctions.CheckRowErrorText
                // together with the row index.
                SharedFunctions.CheckRowErrorText(dgvParadigmPlusParts, RowIndex);
                // Called from both CellValidating and CellFormatting, so the error text is
                // refreshed on each paint as well as on each edit.
                return true;
            }
        }

        // Pass ref string errorMessage to return the error message
        private bool PartHasValidDates(DateTime? AvailableDate, DateTime? EndMfgDate, DateTime? ObsoleteDate, bool CheckEndMfgDate, bool CheckObsoleteDate, ref string errorMessage)
        {
            // Either comparison can be switched off by its flag. Each failure appends a sentence
            // ending in a space, so both messages can sit in one string.
            bool blnResult = true;
            if (CheckEndMfgDate)
            {
                // A missing date on either side means there is nothing to compare, and that check
                // passes.
                if (AvailableDate.HasValue && EndMfgDate.HasValue)
                {
                    // Only calendar days are compared; the same day with different times is not an
                    // error.
                    if (AvailableDate.Value.Date > EndMfgDate.Value.Date)
                    {
                        blnResult = false;
                        errorMessage = errorMessage + "The available date cannot be after the end manufacture date. ";
                    }
                }
            }
            if (CheckObsoleteDate)
            {
                if (AvailableDate.HasValue && ObsoleteDate.HasValue)
                {
                    // For example, an available date one day after the obsolete date adds the
                    // second message, and the result is false.
                    if (AvailableDate.Value.Date > ObsoleteDate.Value.Date)
                    {
                        blnResult = false;
                        errorMessage = errorMessage + "The available date cannot be after the obsolete date. ";
                    }
                }
            }
            return blnResult;
        }

        /// <summary>
        /// Validates a pipe-separated path of node names, appending at most one message to Error
        /// and stopping at the first bad node.
        /// </summary>
        private bool IsNodeStringValid(string NodeString, ref string Error)
        {
            // First split out the nodes.
            string[] arrNodes = NodeString.ToString().Trim().Split("|".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            // Now go through each node to make sure it has a length greater than zero and
            // the name is 50 characters are less.
            for (int i = 0; i < arrNodes.Length; ++i)
            {
                // RemoveEmptyEntries drops only zero-length pieces, so a node of spaces survives
                // the split and is caught here; "A| |B" reports node 2 with no name.
                if (arrNodes[i].Trim().Length == 0)
                {
                    Error += "Node " + (i + 1).ToString() + " in the node string has no name";
                    return false;
                }
                else if (arrNodes[i].Trim().Length > 50)
                {
                    // The limit applies to the trimmed name, so padding around a 50-character name
                    // is allowed.
                    Error += "Node " + (i + 1).ToString() + " in the node string must have 50 characters or less";
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Binds every combo column to its lookup list. Initialize calls this before the grid
        /// receives its data source.
        /// </summary>
        private void SetupComboboxColumns()
        {
            // Both part-number columns are still present at this point, because Initialize removes
            // one of them only after this method returns.
            if (dgvParadigmPlusParts.Columns.Contains(chPartsTreePartNumber))
            {
                BindingSource bsParts = new BindingSource();
                bsParts.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_Parts"]);
                // The part-number combo lists every part and both shows and stores PartNumber, so
                // the cell value is the part number itself.
                chPartsTreePartNumber.DataSource = bsParts;
                chPartsTreePartNumber.DisplayMember = "PartNumber";
                chPartsTreePartNumber.ValueMember = "PartNumber";
            }

            // Fill the brand combo.
            BindingSource bsBrands = new BindingSource();
            // Brand, catalog, product and style combos store the lookup row's ID and show its
            // name, matching the *ID columns they are bound to.
            bsBrands.DataSource = m_oTrackPointData.Tables["ParadigmPlusParts_Brands"];
            chBrand.DataSource = bsBrands;
            chBrand.DisplayMember = "BrandName";
            chBrand.ValueMember = "ID";

            // Fill the catalog combo.
            BindingSource bsCatalogs = new BindingSource();
            bsCatalogs.DataSource = m_oTrackPointData.Tables["ParadigmPlusParts_Catalogs"];
            chCatalog.DataSource = bsCatalogs;
            chCatalog.DisplayMember = "CatalogName";
            chCatalog.ValueMember = "ID";

            // Fill the product combo.
            BindingSource bsProducts = new BindingSource();
            bsProducts.DataSource = m_oTrackPointData.Tables["ParadigmPlusParts_Products"];
            chProduct.DataSource = bsProducts;
            chProduct.DisplayMember = "ProductName";
            chProduct.ValueMember = "ID";

            // Fill the style combo.
            BindingSource bsStyles = new BindingSource();
            bsStyles.DataSource = m_oTrackPointData.Tables["ParadigmPlusParts_StylesShapes"];
            chStyleShape.DataSource = bsStyles;
            chStyleShape.DisplayMember = "StyleShapeName";
            chStyleShape.ValueMember = "ID";

            // Fill the Discounts combos.
            BindingSource bsDiscounts = new BindingSource();
            // The discount column shows DisplayName but stores DiscountName, the field the part
            // row holds.
            bsDiscounts.DataSource = m_oTrackPointData.Tables["Discounts"];
            chDiscountName.DataSource = bsDiscounts;
            chDiscountName.DisplayMember = "DisplayName";
            chDiscountName.ValueMember = "DiscountName";

            // Set the data source for the pricing UOM comboBox
            Dictionary<byte, string> comboDictionary = new Dictionary<byte, string>
            {
                { (byte) PartUnitOfMeasureSource.ResellUnit, "Resell Unit" },
                { (byte) PartUnitOfMeasureSource.CutLengthUnit, "Cut Length Unit" }
            };
            // Pricing source choices come from this two-entry dictionary, so the cell stores the
            // byte value of the enum and shows its label; any other stored value has no matching
            // item.
            chPricingUOMSource.DataSource = new BindingSource(comboDictionary, null);
            chPricingUOMSource.DisplayMember = "Value";
            chPricingUOMSource.ValueMember = "Key";

            // Fill the Discount codes comboboxes
            m_bsAllDiscountCodes = new BindingSource();
            // Two separate views of DiscountCodes, so filtering the one used while editing does
            // not change the list the other cells show.
            m_bsFilteredDiscountCodes = new BindingSource();
            m_bsAllDiscountCodes.DataSource = new DataView(m_oTrackPointData.Tables["DiscountCodes"]);
            m_bsFilteredDiscountCodes.DataSource = new DataView(m_oTrackPointData.Tables["DiscountCodes"]);
            // Initially, use all discounts
            cboDiscountCodeName.DataSource = m_bsAllDiscountCodes;
            // Discount codes are shown and stored by Name, and OnBrandChanged matches on that same
            // name.
            cboDiscountCodeName.DisplayMember = "Name";
            cboDiscountCodeName.ValueMember = "Name";

            // Initialize the binding sources used for filtering             
            catalogFilter = new BindingSource();
            // Each pair uses two DataViews over one table, so setting or removing the Filter on
            // one view leaves the other whole.
            catalogUnfilter = new BindingSource();
            catalogUnfilter.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_Catalogs"]);
            catalogFilter.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_Catalogs"]);

            productFilter = new BindingSource();
            productUnfilter = new BindingSource();
            productUnfilter.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_Products"]);
            productFilter.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_Products"]);

            styleFilter = new BindingSource();
            styleUnfilter = new BindingSource();
            styleUnfilter.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_StylesShapes"]);
            styleFilter.DataSource = new DataView(m_oTrackPointData.Tables["ParadigmPlusParts_StylesShapes"]);
        }

        /// <summary>
        /// Applies the Allows Cut Length checkbox to its row. Unchecking clears the cut-length unit
        /// and sets pricing back to Resell Unit, and the checkbox state decides whether those two
        /// cells can be edited.
        /// </summary>
        private void CheckAllowCutLengthFlag(int RowIndex)
        {
            // See if the cut length flag is checked.
            bool blnResult = false;
            // The bool value becomes "True" or "False" before parsing, and anything unparsable
            // counts as unchecked; the caller has already made sure the Value is not null.
            bool.TryParse(dgvParadigmPlusParts.Rows[RowIndex].Cells[chAllowsCutLength.Index].Value.ToString(), out blnResult);

            if (!blnResult)
            {
                // Clear and set to a default value if cut length is being de-selected.
                dgvParadigmPlusParts.Rows[RowIndex].Cells[chCutLengthUOM.Index].Value = DBNull.Value;
                // Resetting pricing keeps a row that no longer allows cut length from still being
                // priced per cut-length unit.
                dgvParadigmPlusParts.Rows[RowIndex].Cells[chPricingUOMSource.Index].Value = (byte) PartUnitOfMeasureSource.ResellUnit;
            }

            // Allow the data change if the box is checked.
            dgvParadigmPlusParts.Rows[RowIndex].Cells[chCutLengthUOM.Index].ReadOnly = !blnResult;
            // Enable pricing per cut length for all parts configured to support cut length.
            dgvParadigmPlusParts.Rows[RowIndex].Cells[chPricingUOMSource.Index].ReadOnly = !blnResult;
        }

        /// <summary>
        /// After a brand edit, clears the row's discount code if it is outside the new brand's
        /// scope: codes with no brand, or codes whose BrandID is the PKBrandID mapped from this
        /// brand.
        /// </summary>
        private void OnBrandChanged(int rowIndex)
        {
            // With no discount code set there is nothing to check.
            if(dgvParadigmPlusParts.Rows[rowIndex].Cells[cboDiscountCodeName.Index].Value != null)
            {
                // -1 marks no brand or no mapped PK brand, so a DBNull brand looks up the mapping
                // for -1 and the scope shrinks to brand-less codes.
                int iBrandID = -1;
                int iPKBrandID = -1;
                // For example, brand 7 mapped to PK brand 3 gives "(BrandID IS NULL OR BrandID =
                // 3) AND Name = 'X'" for a code named X.
                string sWhere = "(BrandID IS NULL";

                DataGridViewComboBoxCell dgvCombo = ((DataGridViewComboBoxCell)dgvParadigmPlusParts[cboDiscountCodeName.Index, rowIndex]);
                // Get the current brand ID
                if (dgvParadigmPlusParts.Rows[rowIndex].Cells[chBrand.Index].Value != DBNull.Value)
                    iBrandID = Convert.ToInt32(dgvParadigmPlusParts.Rows[rowIndex].Cells[chBrand.Index].Value);

                // Get the current PK Brand ID
                DataRow[] arrPKBrandBrand = m_oTrackPointData.Tables["ParadigmPlusParts_PKBrandsToBrands"].Select("BrandID = " + iBrandID.ToString());
                // Only the first mapping row is used if there are several for one brand.
                if (arrPKBrandBrand.Length > 0)
                {
                    if (arrPKBrandBrand[0]["PKBrandID"] != DBNull.Value)
                        iPKBrandID = Convert.ToInt32(arrPKBrandBrand[0]["PKBrandID"]);
                }

                // Build the where clause
                if (iPKBrandID != -1)
                    sWhere += " OR BrandID = " + iPKBrandID.ToString();

                // Single quotes in the name are doubled so the name stays one string literal in
                // the filter expression.
                sWhere += ") AND Name = '" + dgvCombo.Value?.ToString().Replace("'", "''") + "'";

                // No matching code means the current code does not belong to the new brand, so it
                // is cleared.
                if (m_oTrackPointData.Tables["DiscountCodes"].Select(sWhere).Length == 0)
                    // Reset the Discount Code
                    dgvCombo.Value = DBNull.Value;
            }
        }

        #endregion

        #region DataGridView event handlers
        /// <summary>
        /// Turns a grid data error into an entry in the error table, keyed by part number and
        /// column header, and reports the table through DataErrors.
        /// </summary>
        private void dgvParadigmPlusParts_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Add error to the list.
            string strIdentifier = "Unknown";
            // The field name is the column header text shown to the user, not the data property
            // name.
            string strFieldName = null;
            string strValue = null;

            // Format the field name for display to the user.
            strFieldName = dgvParadigmPlusParts.Columns[e.ColumnIndex].HeaderText;

            // Get the part number.
            if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chPartNumber.Index].Value != null && dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chPartNumber.Index].Value != DBNull.Value)
            {
                // Without a part number the entry is filed under "Unknown".
                strIdentifier = dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chPartNumber.Index].Value.ToString();
            }

            // Get the value.
            if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null && dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
            {
                strValue = dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            }

            // Add the row to the table.
            DataRow dtrParadigmPlusPartRow = m_oParadigmPlusPartDataErrors.NewRow();
            dtrParadigmPlusPartRow["Identifier"] = strIdentifier;
            dtrParadigmPlusPartRow["FieldName"] = strFieldName;
            // The message carries the offending value when one is present, as in "Invalid value:
            // abc".
            dtrParadigmPlusPartRow["ErrorMessage"] = "Invalid value" + ((strValue != string.Empty) ? ": " + strValue : ".");

            // Add the row if it does not already exist.
            if (!m_oParadigmPlusPartDataErrors.Rows.Contains(new object[] { dtrParadigmPlusPartRow["Identifier"], dtrParadigmPlusPartRow["FieldName"] }))
            {
                // Rows.Contains with a two-value key needs the table's primary key to be
                // Identifier and FieldName; a repeated error for the same part and field is
                // neither added nor reported again.
                m_oParadigmPlusPartDataErrors.Rows.Add(dtrParadigmPlusPartRow);

                // Send it out.
                if (DataErrors != null)
                    DataErrors(m_oParadigmPlusPartDataErrors, TrackPointMaintenanceTabs.ParadigmPlusParts);
            }
        }

        /// <summary>
        /// Commits the Allows Cut Length checkbox as soon as it is clicked, so CellValueChanged and
        /// CheckAllowCutLengthFlag run at once rather than when the cell is left.
        /// </summary>
        private void dgvParadigmPlusParts_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Enforce committing the edit if the active cell is the CHECK BOX cell for Allows Cut Length.
            if (dgvParadigmPlusParts.CurrentCell.ColumnIndex == chAllowsCutLength.Index)
            {
                dgvParadigmPlusParts.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        /// <summary>
        /// Skips the new-row placeholder. Only numeric columns block leaving the cell; other
        /// failures just leave their error text for the user to see.
        /// </summary>
        private void dgvParadigmPlusParts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!dgvParadigmPlusParts.Rows[e.RowIndex].IsNewRow)
            {
                // The flag is reset on every validated cell, so it reflects only the most recent
                // one.
                m_InvalidData = false;

                // FormattedValue is the text the user typed, so the numeric check runs before the
                // value is converted for the data source.
                if (!IsCellValid(e.RowIndex, e.ColumnIndex, e.FormattedValue))
                {
                    if (e.ColumnIndex == chListPrice.Index
                        || e.ColumnIndex == chWeight.Index
                        || e.ColumnIndex == chHeight.Index
                        || e.ColumnIndex == chDepth.Index
                        || e.ColumnIndex == chShippingQuantity.Index
                        || e.ColumnIndex == chStockLength.Index
                        || e.ColumnIndex == chListPriceAdder.Index
                        || e.ColumnIndex == chWidth.Index)
                    {
                        // The column list matches the numeric branch of IsCellValid, so this
                        // prompt appears only for a parse failure.
                        MessageBox.Show("Please enter a properly formatted numeric value.", "Maintenance", MessageBoxButtons.OK);
                        // Validation failed
                        e.Cancel = true;
                        // Cancelling keeps focus in the cell until the value parses or is cleared.
                        m_InvalidData = true;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Applies the side effects of a committed value: toggling cut length, clearing the
        /// dependent lookup IDs, and marking the row as changed.
        /// </summary>
        private void dgvParadigmPlusParts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Header changes arrive with RowIndex -1 and are ignored.
            if (e.RowIndex >= 0)
            {
                if (e.ColumnIndex == chAllowsCutLength.Index)
                {
                    if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
                    {
                        // The null check leaves out an unset checkbox, whose Value the helper
                        // would otherwise turn into a string.
                        CheckAllowCutLengthFlag(e.RowIndex);
                    }
                }

                // The lookups form a chain brand, catalog, product, style/shape, so changing one
                // clears every level below it, since those IDs may belong to the old parent. Each
                // clear raises this handler again for that column, which repeats the clearing
                // further down.
                if (e.ColumnIndex == chBrand.Index)
                {
                    // Reset the cells for catalog, product, and style/shape.
                    dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chCatalog.Index].Value = DBNull.Value;
                    dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chProduct.Index].Value = DBNull.Value;
                    dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chStyleShape.Index].Value = DBNull.Value;
                }

                if (e.ColumnIndex == chCatalog.Index)
                {
                    // Reset the cells for product and style/shape.
                    dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chProduct.Index].Value = DBNull.Value;
                    dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chStyleShape.Index].Value = DBNull.Value;
                }

                if (e.ColumnIndex == chProduct.Index)
                {
                    // Reset the cells for style/shape.
                    dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chStyleShape.Index].Value = DBNull.Value;
                }

                // Combo and checkbox cells count as changed while still in edit mode; text cells
                // only once their edit has ended. Either way the row is marked through
                // SharedFunctions.UpdateDataGridRowChanged.
                if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
                {
                    DataGridViewCell changedCell = dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex];
                    if (changedCell.GetType() == typeof(DataGridViewComboBoxCell)
                        || changedCell.GetType() == typeof(DataGridViewCheckBoxCell))
                    {
                        // Change the edit mode if the changed cell is this combobox.
                        if (changedCell.IsInEditMode)
                        {
                            SharedFunctions.UpdateDataGridRowChanged(dgvParadigmPlusParts);
                        }
                    }

                    if (changedCell.GetType() == typeof(DataGridViewTextBoxCell)
                        && !changedCell.IsInEditMode)
                    {
                        // Change the edit mode if the changed cell is not edit mode.
                        SharedFunctions.UpdateDataGridRowChanged(dgvParadigmPlusParts);
                    }
                }
            }
        }

        /// <summary>
        /// Runs the cell checks whenever a cell is painted, so loaded rows show error icons without
        /// being edited; the new-row placeholder is skipped.
        /// </summary>
        private void dgvParadigmPlusParts_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // Check to validity in case this row is new.
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && !dgvParadigmPlusParts.Rows[e.RowIndex].IsNewRow)
            {
                // CellValue here is the stored Value, not typed text, so the numeric check tests
                // the data-source value.
                IsCellValid(e.RowIndex, e.ColumnIndex, dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
                SharedFunctions.FormatModifiedRows(dgvParadigmPlusParts, e.RowIndex);
            }
        }

        /// <summary>
        /// Before a dependent combo opens, gives that cell a list narrowed to its parent. The
        /// parent is read at ColumnIndex - 1, which relies on brand, catalog, product and
        /// style/shape sitting next to each other in that order.
        /// </summary>
        private void dgvParadigmPlusParts_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (e.ColumnIndex == chCatalog.Index
                || e.ColumnIndex == chProduct.Index
                || e.ColumnIndex == chStyleShape.Index)
            {
                // Setting DataSource on the cell overrides the column's list for this cell only.
                DataGridViewComboBoxCell combo = (DataGridViewComboBoxCell)dgvParadigmPlusParts[e.ColumnIndex, e.RowIndex];

                if (e.ColumnIndex == chCatalog.Index)
                {
                    // Filter the catalog combo based on the selected brand.
                    if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chBrand.Index].Value != DBNull.Value)
                    {
                        combo.DataSource = catalogFilter;
                        // For example, brand 4 gives "BrandID = 4 OR BrandID IS NULL", so catalogs
                        // without a brand are offered with every brand.
                        catalogFilter.Filter = "BrandID = " + dgvParadigmPlusParts[e.ColumnIndex - 1, e.RowIndex].Value.ToString() + " OR BrandID IS NULL";
                    }
                    else
                    {
                        combo.DataSource = catalogFilter;
                        // With no brand chosen, only catalogs without a brand are offered.
                        catalogFilter.Filter = "BrandID IS NULL";
                    }
                }

                if (e.ColumnIndex == chProduct.Index)
                {
                    // Filter the product combo based on the selected catalog.
                    if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chCatalog.Index].Value != DBNull.Value)
                    {
                        combo.DataSource = productFilter;
                        productFilter.Filter = "CatalogID = " + dgvParadigmPlusParts[e.ColumnIndex - 1, e.RowIndex].Value.ToString() + " OR CatalogID IS NULL";
                    }
                    else
                    {
                        combo.DataSource = productFilter;
                        productFilter.Filter = "CatalogID IS NULL";
                    }
                }

                if (e.ColumnIndex == chStyleShape.Index)
                {
                    // Filter the style/shape combo based on the selected product.
                    if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chProduct.Index].Value != DBNull.Value)
                    {
                        combo.DataSource = styleFilter;
                        styleFilter.Filter = "ProductID = " + dgvParadigmPlusParts[e.ColumnIndex - 1, e.RowIndex].Value.ToString() + " OR ProductID IS NULL";
                    }
                    else
                    {
                        combo.DataSource = styleFilter;
                        styleFilter.Filter = "ProductID IS NULL";
                    }
                }
            }

            // The discount-code list is narrowed to codes without a brand or codes for the PK
            // brand mapped from the row's brand, the same scope OnBrandChanged enforces
            // afterwards.
            if (e.ColumnIndex == cboDiscountCodeName.Index)
            {
                int iBrandID = -1;
                int iPKBrandID = -1;
                string sWhere = "(BrandID IS NULL";

                DataGridViewComboBoxCell dgvCombo = ((DataGridViewComboBoxCell)dgvParadigmPlusParts[e.ColumnIndex, e.RowIndex]);
                // Get the current brand ID
                if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chBrand.Index].Value != DBNull.Value)
                    iBrandID = Convert.ToInt32(dgvParadigmPlusParts.Rows[e.RowIndex].Cells[chBrand.Index].Value);

                // Get the current PK Brand ID
                DataRow[] arrPKBrandBrand = m_oTrackPointData.Tables["ParadigmPlusParts_PKBrandsToBrands"].Select("BrandID = " + iBrandID.ToString());
                if (arrPKBrandBrand.Length > 0)
                {
                    if (arrPKBrandBrand[0]["PKBrandID"] != DBNull.Value)
                        iPKBrandID = Convert.ToInt32(arrPKBrandBrand[0]["PKBrandID"]);
                }

                // Build the where clause
                if (iPKBrandID != -1)
                    sWhere += " OR BrandID = " + iPKBrandID.ToString();

                // Unlike OnBrandChanged no name term is added, because here the whole in-scope
                // list is wanted.
                sWhere += ")";
                // Use the filtered content display binding source
                dgvCombo.DataSource = m_bsFilteredDiscountCodes;
                // The filter is set after the cell is switched to this source, and CellEndEdit
                // clears it again.
                m_bsFilteredDiscountCodes.Filter = sWhere;
            }
        }

        /// <summary>
        /// Gives each filtered cell its unfiltered list back and clears the shared filter, so the
        /// next cell edited starts from a full list.
        /// </summary>
        private void dgvParadigmPlusParts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == chCatalog.Index
                || e.ColumnIndex == chProduct.Index
                || e.ColumnIndex == chStyleShape.Index)
            {
                DataGridViewComboBoxCell combo;
                // Once the edit ends the cell must show an ID that may not be in a narrowed list,
                // so it goes back to the full view of the same table.
                combo = combo = (DataGridViewComboBoxCell)dgvParadigmPlusParts[e.ColumnIndex, e.RowIndex];

                if (e.ColumnIndex == chCatalog.Index)
                {
                    combo.DataSource = catalogUnfilter;
                    // The filtered view is shared by every row, so clearing it here keeps a stale
                    // filter out of the next edit.
                    catalogFilter.RemoveFilter();
                }

                if (e.ColumnIndex == chProduct.Index)
                {
                    combo.DataSource = productUnfilter;
                    productFilter.RemoveFilter();
                }

                if (e.ColumnIndex == chStyleShape.Index)
                {
                    combo.DataSource = styleUnfilter;
                    styleFilter.RemoveFilter();
                }
            }

            // The discount-code cell goes back to the full discount list once its edit ends.
            if (e.ColumnIndex == cboDiscountCodeName.Index)
            {
                DataGridViewComboBoxCell combo = ((DataGridViewComboBoxCell)dgvParadigmPlusParts[e.ColumnIndex, e.RowIndex]);
                // Go back to the unfiltered binding source
                combo.DataSource = m_bsAllDiscountCodes;
                m_bsFilteredDiscountCodes.RemoveFilter();
            }
            else if (e.ColumnIndex == chBrand.Index)
            {
                // A brand change is checked against the discount code only after the edit ends,
                // once the new brand value is committed.
                if (dgvParadigmPlusParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
                    OnBrandChanged(e.RowIndex);
            }
        }
        #endregion

        #region Other Event handlers
        /// <summary>
        /// Fills defaults into every row added to the parts table. Defaults are applied only when
        /// the grid's source is a BindingSource with a current DataRowView, which is the
        /// item-master mode set in Initialize.
        /// </summary>
        void ParadigmPlusPartsControl_TableNewRow(object sender, DataTableNewRowEventArgs e)
        {
            BindingSource bs = m_bsParadigmPlusParts.DataSource as BindingSource;
            if(bs != null && bs.Current != null)
            {
                DataRowView drv = bs.Current as DataRowView;
                if (drv != null)
                {
                    // The part number is copied from the current item master's Code only in
                    // item-master mode and when the child list has a position.
                    if (m_bsParadigmPlusParts.CurrencyManager.Position >= 0 && m_bFilterByItemMaster)
                    {
                        // Assign the part number if we are working off of an ItemMaster and we have a valid binding that is set.
                        e.Row[chPartNumber.DataPropertyName] = drv["Code"];
                    }
                    // Default Pricing per to PUOM Resell Unit.
                    e.Row[chPricingUOMSource.DataPropertyName] = PartUnitOfMeasureSource.ResellUnit;
                    // New parts start without any dates, not allowing cut length, with Active and
                    // Configurable false and available to parts-only dealers.
                    e.Row[chObsoleteDate.DataPropertyName] = DBNull.Value;
                    e.Row[chAvailableDate.DataPropertyName] = DBNull.Value;
                    e.Row[chEndMfgDate.DataPropertyName] = DBNull.Value;
                    e.Row[chAllowsCutLength.DataPropertyName] = false;
                    e.Row[chActive.DataPropertyName] = false;
                    e.Row[chAvailableForPartsOnlyDealers.DataPropertyName] = true;
                    e.Row["Configurable"] = false;

                    // Default the data like part number from the item master.
                    DataRow dtrParadigmPlusPart = e.Row;
                    // After these defaults the row is handed by reference to the data access
                    // object, together with the DataSet, for further values from the item master.
                    m_oDataAccess.UpdateParadigmPlusPartFromItemMaster(ref dtrParadigmPlusPart, m_oTrackPointData, false);
                }
            }
        }

        /// <summary>
        /// In item-master mode, clears the collected data errors when the current part changes to a
        /// different part number, and reports the now empty table.
        /// </summary>
        private void m_bsParadigmPlusParts_CurrentChanged(object sender, EventArgs e)
        {
            if (m_bsParadigmPlusParts.Current != null)
            {
                DataRowView drvCurrent = m_bsParadigmPlusParts.Current as DataRowView;
                if (drvCurrent != null && drvCurrent.Row["PartNumber"] != DBNull.Value)
                {
                    string strCurrentItemMaster = Convert.ToString(drvCurrent.Row["PartNumber"]);

                    // The first part seen is only recorded, so opening the grid does not clear
                    // errors.
                    if (m_sCurrentItemMasterCode == null)
                    {
                        // Initialize the current item master code.
                        m_sCurrentItemMasterCode = strCurrentItemMaster;
                    }

                    // For example, moving from part A to part B empties the error table and raises
                    // DataErrors; moving to another row with the same part number changes nothing.
                    if (m_sCurrentItemMasterCode != strCurrentItemMaster)
                    {
                        // Clear the error data.
                        m_sCurrentItemMasterCode = strCurrentItemMaster;
                        m_oParadigmPlusPartDataErrors.Clear();
                        if (DataErrors != null)
                            DataErrors(m_oParadigmPlusPartDataErrors, TrackPointMaintenanceTabs.ParadigmPlusParts);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the row filter of the all-parts grid from the part-number box. Only parts whose
        /// number is an item master Code, not deleted and, when text is typed, starting with that
        /// text, are kept. Calls made while loading or before Initialize do nothing.
        /// </summary>
        public void SetParadigmPlusPartsFilters()
        {
            if (!m_bIsLoading && m_bsParadigmPlusParts != null)
            {
                // Pending edits are written before the filter changes, so a cell being edited is
                // committed before its row can be hidden.
                CommitCurrentChanges();

                // Set the filter for part number,
                string sWhereFilter = null;
                DataTable dtItemMasters = null;
                string strIN = null;
                string sActiveFilter = null;

                if (tstxtPartNumber.Text.Trim().Length > 0)
                {
                    // Item masters are selected from a copy of the ItemMasters table.
                    dtItemMasters = m_oTrackPointData.Tables["ItemMasters"].Copy();
                    // The typed text is a prefix: "AB" matches codes beginning with AB. It passes
                    // through SQLHelper.MakeSQLSafeWithWildcards before going into the LIKE
                    // literal.
                    sActiveFilter = "Code LIKE '" + SQLHelper.MakeSQLSafeWithWildcards(tstxtPartNumber.Text.Trim()) + "%'" +
                        " AND (IsDeleted = 0 OR IsDeleted IS NULL) ";
                    DataRow[] drsPIMs = dtItemMasters.Select(sActiveFilter);
                    string strNotIN = "IN";
                    //Determine whether to use IN filter or NOT IN filter, depending on which one gives the smallest filter
                    if (drsPIMs.Length > .5 * dtItemMasters.Rows.Count)
                    {
                        // When more than half the item masters match, the complement is listed
                        // with NOT IN to keep the list short. For example, with 10 item masters
                        // and 7 matches, 7 > 5, so the 3 non-matching codes are listed; 5 matches
                        // stay with IN.
                        sActiveFilter = "NOT(" + sActiveFilter + ")";
                        drsPIMs = dtItemMasters.Select(sActiveFilter);
                        strNotIN = "NOT IN";
                    }
                    foreach (DataRow dr in drsPIMs)
                    {
                        //Delcare filter for active item masters
                        if (strIN == null)
                        {
                            // Adding to a null string starts from empty, so the first code opens
                            // the list with its IN or NOT IN prefix.
                            strIN += "PartNumber " + strNotIN + " (";
                        }
                        strIN += "'" + SQLHelper.MakeSQLSafeWithWildcards(Convert.ToString(dr["Code"])) + "',";
                    }
                    if (strIN != null)
                    {
                        // Removes the trailing comma and closes the list, turning "PartNumber IN
                        // ('A','B'," into "PartNumber IN ('A','B') ".
                        strIN = strIN.Substring(0, strIN.Length - 1) + ") ";
                        if (sWhereFilter == null)
                        {
                            sWhereFilter += strIN;
                        }
                        else
                        {
                            sWhereFilter += " AND " + strIN;
                        }
                    }
                    else if (strNotIN == "IN")
                    {
                        // An IN list with no codes matches nothing, so this filter hides every
                        // row. In NOT IN mode an empty list leaves the filter null and every part
                        // is shown.
                        sWhereFilter = "1 = 0";
                    }
                }
                else
                {
                    // Still need to get only the active item masters
                    if (dtItemMasters == null)
                        dtItemMasters = m_oTrackPointData.Tables["ItemMasters"].Copy();
                    // With no text typed, only the not-deleted test remains, using the same IN or
                    // NOT IN choice as above.
                    sActiveFilter = "(IsDeleted = 0 OR IsDeleted IS NULL) ";
                    DataRow[] drsPIMs = dtItemMasters.Select(sActiveFilter);
                    string strNotIN = "IN";
                    //Determine whether to use IN filter or NOT IN filter, depending on which one gives the smallest filter
                    if (drsPIMs.Length > .5 * dtItemMasters.Rows.Count)
                    {
                        sActiveFilter = "NOT(" + sActiveFilter + ")";
                        drsPIMs = dtItemMasters.Select(sActiveFilter);
                        strNotIN = "NOT IN";
                    }
                    foreach (DataRow dr in drsPIMs)
                    {
                        //Delcare filter for active item masters
                        if (strIN == null)
                        {
                            strIN += "PartNumber " + strNotIN + " (";
                        }
                        strIN += "'" + SQLHelper.MakeSQLSafeWithWildcards(Convert.ToString(dr["Code"])) + "',";
                    }
                    if (strIN != null)
                    {
                        strIN = strIN.Substring(0, strIN.Length - 1) + ") ";
                        if (sWhereFilter == null)
                        {
                            sWhereFilter += strIN;
                        }
                        else
                        {
                            sWhereFilter += "AND " + strIN;
                        }
                    }
                    else if (strNotIN == "IN")
                    {
                        // No active item master, so every row is hidden.
                        sWhereFilter = "1 = 0";
                    }

                }

                // A null filter removes filtering from the BindingSource, showing every part row.
                m_bsParadigmPlusParts.Filter = sWhereFilter;
            }
        }

        #endregion

        private void tsbtnCopyParadigmPlusParts_Click(object sender, EventArgs e)
        {
            // The toolbar and context-menu handlers below delegate to the public methods, so each
            // button and its menu item behave the same.
            CopySelected();
        }

        private void tsbtnPasteParadigmPlusParts_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        private void tsbtnSelectAllParadigmPlusParts_Click(object sender, EventArgs e)
        {
            SelectAll();
        }

        private void tsmnuCopy_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        private void tsmnuPaste_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        private void tstxtPartNumber_TextChanged(object sender, EventArgs e)
        {
            // The filter is rebuilt on every keystroke, and each rebuild commits pending grid
            // edits first.
            SetParadigmPlusPartsFilters();
        }
    }
}
