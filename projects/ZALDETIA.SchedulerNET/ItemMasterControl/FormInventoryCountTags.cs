/*
 * Edits a copy of an inventory count's tag rows in a grid. Each row names a part, its location and
 * sub-location, a count in a chosen unit, a tag number and notes. The constructor copies the
 * caller's table into NewTagInfo, loads branches and units, and converts stored counts to each
 * row's display unit. Accept validates the rows, converts counts back to stock units and closes
 * with OK, leaving the result in NewTagInfo. Grid events keep a per-row RowTag holding the
 * resolved item and its allowed locations, and swap combo cell sources between full lists for
 * display and narrowed lists while editing. Clipboard paste either appends or overwrites rows,
 * with a one-step undo snapshot.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using System.ComponentModel;
using System.Globalization;
using System.Text;

using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
	public class FormInventoryCountTags: Form
	{
		/// <summary>
		/// Caches sub-location lists by location ID so each location is fetched from the data layer
		/// once per form. It is filled by GetSubLocationsForLocation and shared with callers, which
		/// here only read the lists or copy from them.
		/// </summary>
		private Dictionary<int, List<SubLocation>> SubLocationsByLocation = new Dictionary<int, List<SubLocation>>();

		#region Constants
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Inventory_Manager/Inventory_Count_Tags_Form.htm";
		#endregion

		/// <summary>
		/// Data layer used for branches, items, item locations, sub-locations and units of measure.
		/// </summary>
		private BaseDataAccess m_oBaseDataAccess;
		#region Inherited class
		/// <summary>
		/// Snapshot of NewTagInfo taken just before a paste; Undo Paste swaps it back in. Until the
		/// first paste it holds only the schema.
		/// </summary>
		private DataTable tempTagInfo;


		/// <summary>
		/// Contains the item and location information of a grid row
		/// </summary>
		private class RowTag
		{
			/// <summary>
			/// itemMasterId
			/// </summary>
			public int ItemMasterID;
			/// <summary>
			/// List of Location
			/// </summary>
			public ItemLocationList AvailableLocations;
		}
		#region UoM Columns
		/// <summary>
		/// Two binding sources over separate views of the same branch table. The unfiltered one
		/// lets every location cell display whatever branch it holds. The filtered one is narrowed
		/// to the current item's branches only during an edit, so filtering never hides values in
		/// other rows.
		/// </summary>
		private System.Windows.Forms.BindingSource m_bsLocationUnfiltered;
		private System.Windows.Forms.BindingSource m_bsLocationFiltered;
		/// <summary>
		/// Units of all items loaded so far, keyed by UnitID, with ItemMasterID, a stock flag and a
		/// ConversionFactor per unit. It is used for display, for name lookup during paste and for
		/// count conversion.
		/// </summary>
		private DataTable m_dtUnitsOfMeasure;
		/// <summary>
		/// Branch table with a leading row of BranchID 0 and an empty name, so a value of 0 shows
		/// as a blank location.
		/// </summary>
		private DataTable m_dtBranches;
		/// <summary>
		/// Same split as the location sources: the filtered one is limited to one item's units
		/// while a unit cell is edited, and the unfiltered one is used for display.
		/// </summary>
		private System.Windows.Forms.BindingSource m_bsFilteredUnitsOfMeasure;
		private System.Windows.Forms.BindingSource m_bsUnfilteredUnitsOfMeasure;
		#endregion
		#endregion

		#region Public properties
		/// <summary>
		/// gets the tag information provided with modification
		/// </summary>
		public DataTable NewTagInfo { get; private set; }
		#endregion

		#region Constructors
		/// <summary>
		/// <see cref="FormInventoryCountTags"/>
		/// </summary>
		/// <param name="BaseDataAccess"><see cref="ZALDETIA.SchedulerNET.BaseDataAccess"/></param>
		/// <param name="InventoryCountPartTags">Tag informaton <see cref="DataTable"/></param>
		/// <param name="FormIcon">Form icon <see cref="Icon"/></param>
		/// <param name="IsReadOnly">Flag for whether or not the user is able to change values (<see cref="bool"/>).</param>
		public FormInventoryCountTags(BaseDataAccess BaseDataAccess, DataTable InventoryCountPartTags, Icon FormIcon, bool IsReadOnly)
		{
			// InitializeComponent must run first, because the steps below read dgvTags, its
			// columns and the menu items it creates.
			InitializeComponent();

			// Points F1 help for the form at the topic inside HELP_FILE_NAME.
			helpProvider1 = new HelpProvider();
			HelpButton = true;
			helpProvider1.HelpNamespace = HELP_FILE_NAME;
			helpProvider1.SetHelpKeyword(this, HELP_FILE_TOPIC);
			helpProvider1.SetHelpNavigator(this, HelpNavigator.Topic);
			helpProvider1.SetShowHelp(this, true);

            m_oBaseDataAccess = BaseDataAccess;
			Icon = FormIcon;

			// Columns are set up by hand, so auto-generation is off to keep the bound table from
			// adding a column per field.
			dgvTags.AutoGenerateColumns = false;
			dgvTags.AlternatingRowsDefaultCellStyle.BackColor = BaseDataAccess.SchedulerConfiguration.AlternateRowColor;

			DataGridViewComboBoxColumn lcolLocation = (DataGridViewComboBoxColumn)dgvTags.Columns[colLocation.Index];

			// The placeholder row is inserted at the top so it appears first in the drop-down and
			// matches the 0 that the handlers write to mean no location.
			m_dtBranches = m_oBaseDataAccess.GetBranches();
			DataRow dr = m_dtBranches.NewRow();
			dr["BranchID"] = 0;
			dr["Name"] = (String.Empty);
			m_dtBranches.Rows.InsertAt(dr, 0);

			m_bsLocationUnfiltered = new BindingSource();
			m_bsLocationUnfiltered.DataSource = new DataView(m_dtBranches);

			m_bsLocationFiltered = new BindingSource();
			m_bsLocationFiltered.DataSource = new DataView(m_dtBranches);

			// Location cells bind to the row's BranchID and show the branch name. Sub-location
			// cells bind to SubLocationID and get their items from SubLocation lists (ID and Name)
			// set per cell.
			lcolLocation.DataPropertyName = "BranchID";
			lcolLocation.ValueMember = "BranchID";
			lcolLocation.DisplayMember = "Name";

			DataGridViewComboBoxColumn lcolSubLocation = (DataGridViewComboBoxColumn)dgvTags.Columns[colSubLocation.Index];
			lcolSubLocation.DataPropertyName = "SubLocationID";
			lcolSubLocation.ValueMember = "ID";
			lcolSubLocation.DisplayMember = "Name";

			// Creates the unit binding sources; it must run before GetUomInformation below, which
			// assigns their data sources.
			SetupComboBoxes();

			// The caller's table is copied, so edits reach the caller only through NewTagInfo, and
			// a cancelled dialog leaves the input as it was.
			NewTagInfo = InventoryCountPartTags.Copy();
			// add this hook after the copy in order to avoid excessive processinng.
			NewTagInfo.ColumnChanging += NewTagInfo_ColumnChanging;

			// Clone copies only the schema, which gives Undo Paste a table of the right shape
			// before any paste has been made.
			this.tempTagInfo = NewTagInfo.Clone();
			undoPasteToolStripMenuItem.Enabled = false;

			// Binding through a DataView lets txtPartCode_TextChanged filter the grid with a row
			// filter while NewTagInfo keeps all rows.
			BindingSource bs = new BindingSource();
			bs.DataSource = new DataView(NewTagInfo);
			this.dgvTags.DataSource = bs;

			// Collects the item IDs of live rows so all their units load in one call. Each such
			// row is expected to carry an ID, since Convert.ToInt32 cannot convert DBNull.
			List<int> testItemMasters = new List<int>();
			foreach (DataRow dr2 in NewTagInfo.Rows)
			{
				if ((dr2.RowState != DataRowState.Deleted) && (dr2.RowState != DataRowState.Detached))
				{
					testItemMasters.Add(Convert.ToInt32(dr2["ID"]));
				}
			}
			GetUomInformation(testItemMasters);

			cbcUom.DataSource = m_dtUnitsOfMeasure;

			// Needs the unit table loaded above. Stored counts are in stock units and are divided
			// by the display unit's factor: a stored 24 with a display unit whose factor is 12
			// shows as 2.
			ConvertToDisplayUoM();

			// Read-only mode locks the grid, hides Accept and relabels Cancel as Close.
			this.dgvTags.ReadOnly = IsReadOnly;
			this.btnAccept.Visible = !IsReadOnly;
			this.btnCancel.Text = IsReadOnly ? "&Close" : "&Cancel";
		}


		#endregion

		#region Event Handlers
		/// <summary>
		/// Checks the edited cell before its value is committed. Three cases are handled: the part
		/// code, the location or sub-location, and the count. Other columns pass unchecked.
		/// </summary>
		private void dgvTags_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
		{
			int ColumnIndex = e.ColumnIndex;

			// The part code resolves the row's item, refreshes its allowed locations, may pre-fill
			// its location from other rows of the same item, and sets its stock unit. The resolved
			// ID is written to the data row later, in dgvTags_CellValidated.
			if (ColumnIndex == colPartCode.Index)
			{
				String PartCode = e.FormattedValue.ToString();

				DataGridViewCell Cell;
				DataGridViewRow Row = dgvTags.Rows[e.RowIndex];
				// The tag may be missing on rows not yet seen by dgvTags_RowsAdded, so one is
				// created on demand.
				RowTag ThisRowTag = (RowTag)Row.Tag;
				if (ThisRowTag == null)
				{
					ThisRowTag = new RowTag();
					Row.Tag = ThisRowTag;
				}

				Cell = Row.Cells[ColumnIndex];
				// Clears any earlier error so only the outcome of this check shows.
				Cell.ErrorText = String.Empty;

				DataGridViewComboBoxCell dgvLocationCell = (DataGridViewComboBoxCell)Row.Cells[colLocation.Index];
				DataRowView RowView = (DataRowView)Row.DataBoundItem;
				DataRow ThisRow = null;
				if (RowView != null)
				{
					ThisRow = RowView.Row;
				}
				// An empty code clears the item, its location list and the location choice.
				if (string.IsNullOrEmpty(PartCode))
				{
					ThisRowTag.ItemMasterID = 0;
					ThisRowTag.AvailableLocations = new ItemLocationList();
					dgvLocationCell.Value = 0;
				}
				else
				{
					int ItemID = m_oBaseDataAccess.GetInventoryItemIDByCode(PartCode);

					// A lookup result of 0 or below means the code matched no item.
					if (ItemID <= 0)
					{
						Cell.ErrorText = "Invalid item";

						ThisRowTag.ItemMasterID = 0;
						ThisRowTag.AvailableLocations = new ItemLocationList();
						dgvLocationCell.Value = 0;
					}
					else
					{
						// Locations are fetched again only when the item changes, so revalidating
						// an unchanged code makes no data call.
						int existingItemId = ThisRowTag.ItemMasterID;
						ThisRowTag.ItemMasterID = ItemID;
						if (existingItemId != ItemID)
						{
							//if we are here new itemid entered so refetch locations
							//Get Locations
							ThisRowTag.AvailableLocations = m_oBaseDataAccess.GetItemLocation(ItemID);
							if (ThisRowTag.AvailableLocations.Count == 0)
							{
								Cell.ErrorText = "This item has no available locations";
							}
							else
							{
								// Looks for one location shared by all other live rows of the same
								// item that have a nonzero BranchID. For example, two other rows
								// for the item at branch 3 yield "3". One row at 3 and one at 5
								// yield none, and nothing is pre-filled.
								bool foundBranchCandidate = false;
								string firstBranchCandidateId = null;
								foreach (DataRow dataRow in NewTagInfo.Rows)
								{
									if (dataRow == ThisRow)
									{
										// do not check a row against itself because its values might be recently updated.
										continue;
									}
									if (dataRow.RowState == DataRowState.Deleted || dataRow.RowState == DataRowState.Detached)
									{
										continue;
									}
									object rawItemId = dataRow["ID"];
									if (rawItemId == null || rawItemId == System.DBNull.Value)
									{
										continue;
									}
									int existingRowItemId = Convert.ToInt32(rawItemId);
									if (existingRowItemId != ItemID)
									{
										continue;
									}
									object rawBranchID = dataRow["BranchID"];
									if (rawBranchID == null || rawBranchID == System.DBNull.Value)
									{
										continue;
									}
									string str = rawBranchID.ToString();

									if (string.IsNullOrEmpty(str))
									{
										continue;
									}
									if ("0".Equals(str))
									{
										continue;
									}
									else
									{
										if (foundBranchCandidate)
										{
											// then a second candidate was found.
											if (firstBranchCandidateId == str)
											{
												continue;
											}
											else
											{
												// there is a problem with the candidates.  So don't auto-set anything.
												firstBranchCandidateId = null;
												break;
											}
										}

										firstBranchCandidateId = str;
										foundBranchCandidate = true;
									}

								}

								// The location is pre-filled only when the cell has never been
								// set; a cell holding 0 or a real branch is left alone.
								if (!string.IsNullOrEmpty(firstBranchCandidateId) && dgvLocationCell.Value == System.DBNull.Value)
								{
									dgvLocationCell.Value = int.Parse(firstBranchCandidateId);
								}
							}
							//Update UoM
							if (cbcUom.DataSource == null)
							{
								List<int> itemMasters = new List<int> { ItemID };
								GetUomInformation(itemMasters);
								cbcUom.DataSource = m_bsUnfilteredUnitsOfMeasure;
							}
							else
							{
								SetStockUnitOfMeasure(Row, ItemID);
							}
						}

						// Runs even when the item is unchanged, resetting the location to 0 if it
						// is not one of the item's locations.
						ResetLocationNotAvailable(dgvLocationCell, ThisRowTag);
					}
				}

                // Brings the sub-location in line with the location, which may just have changed.
                ValidateSubLocationFromLocation(e.RowIndex);
            }
            else if ((ColumnIndex == colLocation.Index) || (ColumnIndex == colSubLocation.Index))
			{
				// Typed text in the location and sub-location combos is resolved against the list.
				// Blank text stores 0. Otherwise the first entry whose text starts with the typed
				// text is selected; FindString matches prefixes ignoring case and gives -1 when
				// nothing matches.
				ComboBox ComboEditor = dgvTags.EditingControl as ComboBox;
				if (ComboEditor != null)
				{
					if (string.IsNullOrEmpty(ComboEditor.Text.Trim()))
					{
						dgvTags[e.ColumnIndex, e.RowIndex].Value = 0;
					}
					else
					{
						ComboEditor.SelectedIndex = ComboEditor.FindString(ComboEditor.Text.Trim());
					}
				}
            }
            else if (ColumnIndex == this.colCount.Index)
            {
				// validate the Tag Count value.
				if (e.FormattedValue != null && !string.IsNullOrEmpty(e.FormattedValue.ToString()))
				{
					// A blank count is accepted. Otherwise the text must parse as a decimal below
					// 100000000000000 with at most four digits after the culture's decimal
					// separator. With "." as separator, "12.3456" gives 7 - 2 - 1 = 4 digits and
					// passes, while "12.34567" gives 5 and is refused.
					decimal dTestValue = 0;
					if (!decimal.TryParse(e.FormattedValue.ToString(), out dTestValue) ||
						dTestValue >= 100000000000000
						|| (e.FormattedValue.ToString().Contains(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
						&& (e.FormattedValue.ToString().Length - e.FormattedValue.ToString().LastIndexOf(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) - 1) > 4)
						)
					{
						MessageBox.Show("Please enter a valid count value.", "Inventory Count", MessageBoxButtons.OK);
						// Cancelling keeps focus in the cell until the value is corrected or the
						// edit is abandoned.
						e.Cancel = true;
					}
				}
            }

		}

		/// <summary>
		/// Adds one item's units to the shared unit table and rebuilds both unit views so bound
		/// cells see the new rows.
		/// </summary>
		private void MergeUnitsOfMeasure(int itemMasterID)
		{
			DataTable dtUoM = m_oBaseDataAccess.GetUomInformationForItem(itemMasterID);
			if (dtUoM.Rows.Count > 0)
			{
				// UoM already exists, so an intial bogus default UoM record exists so replace it with the returned UoM.
				if ((m_dtUnitsOfMeasure.Rows.Count == 1) && (Convert.ToInt32(m_dtUnitsOfMeasure.Rows[0]["UnitID"]) == 0))
				{
					// The placeholder table holds a single row with UnitID 0. In that case the
					// whole table is reloaded from this item alone instead of being merged into.
					List<int> itemMasters = new List<int> { itemMasterID };
					GetUomInformation(itemMasters);
					return;// i.e. we have replaced the mock with a true.s
				}

				DataColumn[] PrimaryKey = new DataColumn[1];
				PrimaryKey[0] = dtUoM.Columns["UnitID"];
				dtUoM.PrimaryKey = PrimaryKey;

				// Units are matched by UnitID against the shared table's primary key. A unit
				// already loaded for another item is therefore not added again, and it keeps the
				// ItemMasterID it was first loaded with.
				foreach (DataRow Row in dtUoM.Rows)
				{
					if (m_dtUnitsOfMeasure.Rows.Contains(Row["UnitID"]) == false)
					{
						m_dtUnitsOfMeasure.ImportRow(Row);
					}
				}
				m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
				m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);

			}
		}

		/// <summary>
		/// Replaces the shared unit table with the units of the given items. A result with rows is
		/// bound to the unit column and keyed on UnitID; a null result becomes a one-row
		/// placeholder table.
		/// </summary>
		private void GetUomInformation(List<int> alItemMasterIDs)
		{
			m_dtUnitsOfMeasure = m_oBaseDataAccess.GetUomInformationForItems(alItemMasterIDs);
			// no units of measure returned, so setup an empty table.
			if (m_dtUnitsOfMeasure == null)
			{
				// The placeholder row has UnitID 0, an empty name, the stock flag set and a factor
				// of 1. Cells holding 0 therefore show blank, and count conversion leaves values
				// unchanged.
				Type ColType = Type.GetType("System.Int32");
				Type BoolType = Type.GetType("System.Boolean");
				Type StringType = Type.GetType("System.String");
				m_dtUnitsOfMeasure = new DataTable();
				DataColumn uidc = new DataColumn("UnitID", ColType);
				m_dtUnitsOfMeasure.Columns.Add(uidc);
				DataColumn undc = new DataColumn("UnitName", StringType);
				m_dtUnitsOfMeasure.Columns.Add(undc);
				DataColumn imidc = new DataColumn("ItemMasterID", ColType);
				m_dtUnitsOfMeasure.Columns.Add(imidc);
				DataColumn isidc = new DataColumn("isStockUoM", BoolType);
				m_dtUnitsOfMeasure.Columns.Add(isidc);
				DataColumn cfdc = new DataColumn("ConversionFactor", ColType);
				m_dtUnitsOfMeasure.Columns.Add(cfdc);

				DataColumn[] PrimaryKey = new DataColumn[1];
				PrimaryKey[0] = m_dtUnitsOfMeasure.Columns["UnitID"];
				m_dtUnitsOfMeasure.PrimaryKey = PrimaryKey;

				DataRow Row = m_dtUnitsOfMeasure.NewRow();
				Row["UnitID"] = 0;
				Row["UnitName"] = String.Empty;
				Row["ItemMasterID"] = 0;
				Row["IsStockUoM"] = 1;
				Row["ConversionFactor"] = 1;

				m_dtUnitsOfMeasure.Rows.InsertAt(Row, 0);
			}
			else
			{
				if (m_dtUnitsOfMeasure.Rows.Count > 0)
				{
					// Rebinds the unit column, since its earlier source is a table this call has
					// just replaced.
					cbcUom.DataSource = m_dtUnitsOfMeasure;
					cbcUom.ValueMember = "UnitID";
					cbcUom.DisplayMember = "UnitName";
					cbcUom.DataPropertyName = "DisplayUnitOfMeasureID";

					// The key is needed by Rows.Contains in MergeUnitsOfMeasure.
					DataColumn[] PrimaryKey = new DataColumn[1];
					PrimaryKey[0] = m_dtUnitsOfMeasure.Columns["UnitID"];
					m_dtUnitsOfMeasure.PrimaryKey = PrimaryKey;

					m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
					m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
				}
			}
		}

		/// <summary>
		/// Unit items show UnitName and store UnitID. The cells bind to the row's
		/// DisplayUnitOfMeasureID, which overrides the designer's binding to UnitID.
		/// </summary>
		private void SetupComboBoxes()
		{
			cbcUom.ValueMember = "UnitID";
			cbcUom.DisplayMember = "UnitName";
			cbcUom.DataPropertyName = "DisplayUnitOfMeasureID";

			m_bsFilteredUnitsOfMeasure = new BindingSource();
			m_bsUnfilteredUnitsOfMeasure = new BindingSource();
		}

		/// <summary>
		/// Column 0 is the part code column. The item resolved during validation is copied into the
		/// row's ID field, with 0 stored as DBNull so that DataIsValid treats the row as having no
		/// item.
		/// </summary>
		private void dgvTags_CellValidated(object sender, DataGridViewCellEventArgs e)
		{
			if (e.ColumnIndex == 0)
			{
				DataGridViewRow Row = dgvTags.Rows[e.RowIndex];

				DataRowView RowView = (DataRowView)Row.DataBoundItem;
				if (RowView != null)
				{
					DataRow ThisRow = RowView.Row;
					int ItemMasterID = ((RowTag)Row.Tag).ItemMasterID;
					ThisRow["ID"] = (ItemMasterID == 0) ? DBNull.Value : (object)ItemMasterID;
				}
			}
		}

		/// <summary>
		/// Lets the user type into the location and sub-location combos with suggest-append
		/// completion; dgvTags_CellValidating then matches the typed text to an entry.
		/// </summary>
		private void dgvTags_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
		{
			DataGridViewCell CurrentCell = dgvTags.CurrentCell;
			if (CurrentCell != null)
			{
				int CurrentColIndex = CurrentCell.ColumnIndex;
				if (CurrentColIndex == colLocation.Index || CurrentColIndex == colSubLocation.Index)
				{
					ComboBox ComboEditor = e.Control as ComboBox;
					if (ComboEditor != null)
					{
						ComboEditor.DropDownStyle = ComboBoxStyle.DropDown;
						ComboEditor.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
					}
				}
			}
		}

		/// <summary>
		/// Prepares each newly added grid row, including rows produced when a data source is bound.
		/// It sets the row's tag, gives the combo cells their full sources, loads the item's
		/// locations, and clears a location or sub-location that does not fit the item.
		/// </summary>
		private void dgvTags_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
		{
            int RowIndex = e.RowIndex;
			for (int i = 0; i < e.RowCount; ++i)
			{
				// Added rows are contiguous from e.RowIndex, so RowIndex advances by one per row.
				DataGridViewRow Row = dgvTags.Rows[RowIndex];

				RowTag ThisRowTag = (RowTag)Row.Tag;
				if (ThisRowTag == null)
				{
					ThisRowTag = new RowTag();
					Row.Tag = ThisRowTag;
				}

				DataGridViewCell PartCodeCell = Row.Cells[0];
				DataGridViewComboBoxCell BranchCell = (DataGridViewComboBoxCell)Row.Cells[colLocation.Index];
				DataGridViewComboBoxCell SubLocationCell = (DataGridViewComboBoxCell)Row.Cells[colSubLocation.Index];


				// Unfiltered sources let the cell display any branch or unit it holds;
				// dgvTags_CellBeginEdit narrows them only while editing.
				BranchCell.DataSource = m_bsLocationUnfiltered;

				DataGridViewComboBoxCell UomCell = (DataGridViewComboBoxCell)Row.Cells[cbcUom.Index];
				UomCell.DataSource = m_bsUnfilteredUnitsOfMeasure;

				// The unit views are rebuilt for each row so they include units merged since the
				// last rebuild, and the unit cell gets the view itself.
				m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
				m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
				UomCell.DataSource = m_bsUnfilteredUnitsOfMeasure.DataSource;

				DataRowView RowView = (DataRowView)Row.DataBoundItem;
				int ItemMasterID = 0;
				int BranchID = 0;
				int SubLocationID = 0;
				if (RowView != null)
				{
					object RawItemMasterID = RowView.Row["ID"];
					if (RawItemMasterID != null && RawItemMasterID != System.DBNull.Value)
					{
						ItemMasterID = Convert.ToInt32(RawItemMasterID);
					}
				}
				// Locations are reloaded only when the bound item differs from the one already in
				// the tag.
				if (ItemMasterID != ThisRowTag.ItemMasterID)
				{
					ThisRowTag.ItemMasterID = ItemMasterID;
					ItemLocationList AvailableLocations;
					if (ItemMasterID == 0)
					{
						AvailableLocations = new ItemLocationList();
					}
					else
					{
						AvailableLocations = m_oBaseDataAccess.GetItemLocation(ItemMasterID);
						if (AvailableLocations.Count == 0)
						{
							PartCodeCell.ErrorText = "This item has no available locations";
						}
					}
					ThisRowTag.AvailableLocations = AvailableLocations;
				}
				// For a known item, a stored location is kept only if it is one of the item's
				// locations; a null location, or one not found, becomes 0. The local BranchID
				// stays 0 unless a match is found, and then the sub-location step below is
				// skipped.
				if (ItemMasterID != 0)
				{
					object BranchItemID = BranchCell.Value;
					if (BranchItemID != null && BranchItemID != System.DBNull.Value)
					{
						int SetBranchID = Convert.ToInt32(BranchCell.Value);
						bool bFoundIt = false;
						if (SetBranchID > 0)
						{
							foreach (ItemLocation data in ThisRowTag.AvailableLocations)
							{
								if (data.BranchID == SetBranchID)
								{
									BranchID = SetBranchID;
									bFoundIt = true;
									break;
								}
							}
							if (bFoundIt == false)
							{
								BranchCell.Value = 0;
							}
						}
					}
					else
					{
						BranchCell.Value = 0;    //Show <none> place holder
					}
				}


				// The sub-location cell's list is narrowed to the stored entry alone, or to the
				// blank entry when the stored one does not belong to the location, so the cell has
				// a valid item to show. The full list is supplied in dgvTags_CellBeginEdit.
				List<SubLocation> availableSubLocations = new List<SubLocation>();
				if (BranchID != 0)
				{
					object rawSubLocationID = SubLocationCell.Value;
					if (rawSubLocationID != null && rawSubLocationID != DBNull.Value)
					{
						int subLocationID = Convert.ToInt32(rawSubLocationID);
						foreach (var candidate in GetSubLocationsForLocation(BranchID))
						{
							if (candidate.ID.Value == subLocationID)
							{
								SubLocationID = subLocationID;
								availableSubLocations.Add(candidate);
								break;
							}
						}
					}
					if (SubLocationID == 0)
					{
						availableSubLocations.Add(SubLocation.GetBlankEntry());
					}
					SubLocationCell.DataSource = availableSubLocations;
					SubLocationCell.Value = SubLocationID;
				}

				RowIndex++;
			}
		}

		/// <summary>
		/// Narrows a combo cell's data source to the choices valid for its row just before editing;
		/// dgvTags_CellEndEdit restores the wide sources afterwards.
		/// </summary>
		private void dgvTags_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
            int RowIndex = e.RowIndex;
			int ColumnIndex = e.ColumnIndex;
			bool bIsBranch = (ColumnIndex == colLocation.Index);
			bool bIsSubLocation = (ColumnIndex == this.colSubLocation.Index);
			bool bIsUOM = (ColumnIndex == cbcUom.Index);
			if (bIsBranch || bIsSubLocation || bIsUOM)
			{
				DataGridViewRow Row = dgvTags.Rows[RowIndex];
				DataRowView RowView = (DataRowView)Row.DataBoundItem;
				DataRow ThisRow;
				if (RowView != null)
				{
					ThisRow = RowView.Row;
				}
				else
				{
					ThisRow = null;
				}

				DataGridViewComboBoxCell ComboCell = (DataGridViewComboBoxCell)dgvTags[ColumnIndex, RowIndex];

				if (bIsBranch)
				{
					RowTag ThisRowTag = (RowTag)Row.Tag;
					// Builds a filter such as "BranchID IN (0,3,5)" for an item at branches 3 and
					// 5. The 0 keeps the blank entry selectable, and an item with no locations
					// gives "BranchID IN (0)".
					StringBuilder sb = new StringBuilder();
					sb.Append("BranchID IN (0");

					foreach (ItemLocation Data in ThisRowTag.AvailableLocations)
					{
						sb.Append(",");
						sb.Append(Data.BranchID);
					}
					sb.Append(")");

					m_bsLocationFiltered.Filter = sb.ToString();
					ComboCell.DataSource = m_bsLocationFiltered;
				}
				else
				{
                    if (bIsSubLocation)
                    {
                        DataGridViewComboBoxCell branchCell = (DataGridViewComboBoxCell)dgvTags[colLocation.Index, RowIndex];
                        int branchId = 0;
                        if (branchCell.Value != null && branchCell.Value != DBNull.Value)
                        {
                            branchId = Convert.ToInt32(branchCell.Value);
                        }
                        // With a location chosen, the location's full list follows a blank entry.
                        // Without one, the cell keeps its current narrow list.
                        if (branchId > 0)
                        {
							List<SubLocation> availableSubLocations = new List<SubLocation>();
							availableSubLocations.Add(SubLocation.GetBlankEntry());
							availableSubLocations.AddRange(GetSubLocationsForLocation(branchId));
							ComboCell.DataSource = availableSubLocations;
                            return;
                        }
                    }
                    else
                    {
                        if (bIsUOM)
                        {
                            // The new-row placeholder has no bound data row, so its unit combo
                            // gets no items.
                            if (ThisRow == null)
                            {
                                ComboCell.DataSource = null;
                                return;
                            }
                            else
                            {
                                ComboCell.DataSource = m_bsFilteredUnitsOfMeasure;

                                // Limits the units to those loaded for the row's item; when the
                                // row has no item ID, the filter is left as it was.
                                if (ThisRow["ID"] != null)
                                {
                                    if (!String.IsNullOrWhiteSpace(ThisRow["ID"].ToString()))
                                    {
                                        m_bsFilteredUnitsOfMeasure.Filter = String.Format("ItemMasterID = {0}", ThisRow["ID"]);
                                    }
                                }
                            }
                        }
                    }
                }
            }
		}

		/// <summary>
		/// Restores the wide sources after a location or unit edit. For location and sub-location
		/// edits, it also re-narrows the sub-location cell to its current choice.
		/// </summary>
		private void dgvTags_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
            int RowIndex = e.RowIndex;
            int ColumnIndex = e.ColumnIndex;
			bool bIsBranch = (ColumnIndex == colLocation.Index);
			bool bIsSubLocation = (ColumnIndex == this.colSubLocation.Index);
			bool bIsUOM = (ColumnIndex == cbcUom.Index);
			if (bIsBranch || bIsSubLocation || bIsUOM)
			{
				DataGridViewComboBoxCell ComboCell = (DataGridViewComboBoxCell)dgvTags[ColumnIndex, RowIndex];
				if (bIsBranch)
				{
					ComboCell.DataSource = m_bsLocationUnfiltered;
					ValidateSubLocationFromLocation(RowIndex);
				}
                else if (bIsSubLocation)
                {
                    ValidateSubLocationFromLocation(RowIndex);
                }
                else if (bIsUOM)
                {
                    ComboCell.DataSource = m_bsUnfilteredUnitsOfMeasure;
				}
            }
		}

		/// <summary>
		/// EndEdit commits the open cell so its value takes part in validation. Clearing the part
		/// code filter shows every row again, which lets DataIsValid find a grid cell to mark for
		/// each invalid data row. Counts go back to stock units only after validation passes, so a
		/// failed attempt leaves display units in place.
		/// </summary>
		private void butAccept_Click(object sender, EventArgs scrArgs)
		{
			dgvTags.EndEdit();
			txtPartCode.Text = string.Empty;
			if (DataIsValid() == false)
			{
				return;
			}
			ConvertToStockUoM();
			DialogResult = DialogResult.OK;
		}


		/// <summary>
		/// btnCancel does not cause validation, so the dialog can close even while a cell fails
		/// validation.
		/// </summary>
		private void butCancel_Click(object sender, EventArgs scrArgs)
		{
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Filters the grid by part code as the user types, and an empty box removes the filter. If
		/// the view rejects the filter expression, the exception is caught and the filter is
		/// cleared, showing all rows.
		/// </summary>
		private void txtPartCode_TextChanged(object sender, EventArgs e)
		{
			BindingSource bindingSource = (BindingSource)dgvTags.DataSource;
			string sFilter;
			if (!string.IsNullOrEmpty(txtPartCode.Text))
			{
				sFilter = "Code LIKE '" + TormeVex.SQLHelper.MakeSQLStatementForWildCardSearch(txtPartCode.Text) + "'";
			}
			else
			{
				sFilter = null;
			}
			try
			{
				bindingSource.Filter = sFilter;
			}
			catch
			{
				bindingSource.Filter = null;
			}
		}

		/// <summary>
		/// A null proposed for BranchID or SubLocationID is stored as 0, the value the combos use
		/// for none; DBNull passes through unchanged.
		/// </summary>
		private void NewTagInfo_ColumnChanging(object sender, DataColumnChangeEventArgs e)
		{
            string ColumnName = e.Column.ColumnName;
			if ((ColumnName == "BranchID")
			|| (ColumnName == "SubLocationID"))
			{
				if (e.ProposedValue == null)
				{
					e.ProposedValue = 0;
				}
			}
		}

		/// <summary>
		/// Detaches the handler from NewTagInfo, which callers can keep reading after the form
		/// closes.
		/// </summary>
		private void FormInventoryCountTags_FormClosed(object sender, FormClosedEventArgs e)
		{
			NewTagInfo.ColumnChanging -= new DataColumnChangeEventHandler(NewTagInfo_ColumnChanging);
		}
		#endregion

		#region Private/Protected Functions
		/// <summary>
		/// Finds the grid row bound to a data row by linear scan. It returns null when no grid row
		/// shows that data row, for example when the part code filter hides it.
		/// </summary>
		private DataGridViewRow GetRowForDataRow(DataRow SourceRow)
		{
			DataGridViewRow dr = null;

			foreach (DataGridViewRow castdr in dgvTags.Rows)
			{
				if (castdr.DataBoundItem != null)
				{
					if (((DataRowView)castdr.DataBoundItem).Row == SourceRow)
					{
						dr = castdr;
						break;
					}
				}
			}
			return dr;
		}

		/// <summary>
		/// validates the data and removes the ignored/deletable rows
		/// </summary>
		/// <returns></returns>
		private bool DataIsValid()
		{
            // A live row with neither an item ID nor a location above 0 is kept only if it has a
            // count, a tag number or notes. Kept rows need both an item and a location, and each
            // missing one marks its cell and fails validation. For example, a row with only notes
            // gets both cells flagged.
            bool bDataIsValid = true;
			DataGridViewCell CellWithError = null;
			DataGridViewCell Cell;

			List<DataRow> ignorableRows = new List<DataRow>();

			foreach (DataRow dr in NewTagInfo.Rows)
			{
				if (dr.RowState != DataRowState.Deleted && dr.RowState != DataRowState.Detached)
				{
					// when there is a part or a location, then we know the row is not ignorable.
					object itemIdObject = dr["ID"];
					bool itemIdPresent = ((itemIdObject != null) && (itemIdObject != DBNull.Value) && (Convert.ToInt32(itemIdObject) > 0));
					object branchIdObject = dr["BranchID"];
					bool branchIdPresent = ((branchIdObject != null) && (branchIdObject != DBNull.Value) && (Convert.ToInt32(branchIdObject) > 0));

					// if the row contains neither a part nor a location, and the user has not entered any other data to create a tag, then the row should be ignored (and deleted)
					bool validRow = true;
					if (!itemIdPresent && !branchIdPresent)
					{
						// if there is a non-blank tag count
						validRow = false;
						if (dr["TagCount"] != DBNull.Value)
						{
							//is valid
							validRow = true;
						}
						object temp;
						// or if there is a non-blank tag number
						if (!validRow)
						{
							temp = dr["TagNumber"];
							if (temp != DBNull.Value)
							{
								if (!string.IsNullOrEmpty(temp.ToString()))
								{
									validRow = true;
								}
							}
						}
						// or if there is a non-blank tag note.
						if (!validRow)
						{
							temp = dr["TagNotes"];
							if (temp != DBNull.Value)
							{
								if (!string.IsNullOrEmpty(temp.ToString()))
								{
									validRow = true;
								}
							}
						}
					}

					if (!validRow)
					{
						ignorableRows.Add(dr);
					}
					else
					{
						if (!itemIdPresent)
						{
							bDataIsValid = false;
							DataGridViewRow testRow = GetRowForDataRow(dr);
							if (testRow != null)
							{
								// Cells 0 and 1 are the part code and location columns.
								Cell = testRow.Cells[0];
								if (CellWithError == null)
								{
									CellWithError = Cell;
								}
								Cell.ErrorText = "Invalid part code";
							}
						}
						if (!branchIdPresent)
						{
							bDataIsValid = false;
							DataGridViewRow testRow = GetRowForDataRow(dr);
							if (testRow != null)
							{
								Cell = testRow.Cells[1];
								if (CellWithError == null)
								{
									CellWithError = Cell;
								}
								Cell.ErrorText = "Invalid location";
							}
						}
					}

				}
			}

			// if successful, delete any ignorable rows.
			if (bDataIsValid)
			{
				// Ignorable rows are deleted only when every row passes. On failure nothing is
				// deleted, a message is shown and the first flagged cell becomes current.
				foreach (DataRow dr in ignorableRows)
				{
					dr.Delete();
				}
			}
			else
			{
				MessageBox.Show("Invalid part codes and locations must be addressed to accept changes.", "Inventory Count");
				if (CellWithError != null)
				{
					dgvTags.CurrentCell = CellWithError;
					dgvTags.CurrentCell.Selected = true;
				}
			}

			return bDataIsValid;

		}


		/// <summary>
		/// Get the conversion factor from the the UoM Table
		/// </summary>
		/// <param name="unitID"></param>
		/// <returns></returns>
		private decimal GetConversionFactorForItemMasterID(int unitID)
		{
			// Looks the unit up by UnitID, not by item. An unknown unit gives a factor of 1, which
			// leaves counts unchanged.
			foreach (DataRow dr in m_dtUnitsOfMeasure.Rows)
			{
				if (Convert.ToInt32(dr["UnitID"]) == unitID)
				{
					return Convert.ToDecimal(dr["ConversionFactor"]);
				}
			}
			return decimal.One;
		}

		/// <summary>
		/// Convert the diplay values to store the stock UoM
		/// </summary>
		private void ConvertToStockUoM()
		{
			// Multiplies each live row's count by its display unit's factor so NewTagInfo stores
			// stock units; 2 at a factor of 12 becomes 24. Rows with a blank count or unit are
			// skipped. This is the inverse of ConvertToDisplayUoM, so the two must pair up once
			// each.
			foreach (DataRow newRow in this.NewTagInfo.Rows)
			{
				if (((newRow.RowState != DataRowState.Deleted) && (newRow.RowState != DataRowState.Detached)) &&
				   (!string.IsNullOrEmpty(newRow["TagCount"].ToString()) && !string.IsNullOrEmpty(newRow["DisplayUnitOfMeasureID"].ToString())))
				{
					decimal lTagCount = Convert.ToDecimal(newRow["TagCount"]);
					int lDisplayUnitOfMeasureID = Convert.ToInt32(newRow["DisplayUnitOfMeasureID"]);
					decimal lConversionFactor = this.GetConversionFactorForItemMasterID(lDisplayUnitOfMeasureID);
					newRow["TagCount"] = lTagCount * lConversionFactor;
				}
			}
		}

		private void ConvertToDisplayUoM()
		{
			// Divides each live row's count by its display unit's factor, skipping rows with a
			// blank count or unit. It runs once, in the constructor.
			foreach (DataRow newRow in this.NewTagInfo.Rows)
			{
				if (((newRow.RowState != DataRowState.Deleted) && (newRow.RowState != DataRowState.Detached)) &&
				   (!string.IsNullOrEmpty(newRow["TagCount"].ToString()) && !string.IsNullOrEmpty(newRow["DisplayUnitOfMeasureID"].ToString())))
				{
					decimal lTagCount = Convert.ToDecimal(newRow["TagCount"]);
					int lDisplayUnitOfMeasureID = Convert.ToInt32(newRow["DisplayUnitOfMeasureID"]);
					decimal lConversionFactor = this.GetConversionFactorForItemMasterID(lDisplayUnitOfMeasureID);
					newRow["TagCount"] = lTagCount / lConversionFactor;
				}
			}
		}

		/// <summary>
		/// Returns the cached list for a location, fetching and caching it on first use. For an ID
		/// of 0 or below the condition short-circuits, so a new empty list is returned and nothing
		/// is cached. Cached lists are shared between calls.
		/// </summary>
		private List<SubLocation> GetSubLocationsForLocation(int LocationID)
		{
			List<ZALDETIA.SchedulerNET.SubLocation> subLocations = new List<ZALDETIA.SchedulerNET.SubLocation>();
			if (LocationID > 0 && !SubLocationsByLocation.TryGetValue(LocationID, out subLocations))
			{
				subLocations = m_oBaseDataAccess.GetSubLocationsSorted(LocationID);
				SubLocationsByLocation[LocationID] = subLocations;
			}
			return subLocations;
		}

		/// <summary>
		/// Narrows a row's sub-location cell to its current entry when that entry belongs to the
		/// row's location; otherwise the cell gets the blank entry and the value 0. For example,
		/// with location 3 and sub-location 12 listed under it, 12 is kept. If 12 is not under 3,
		/// or no location is set, the cell becomes blank.
		/// </summary>
		private void ValidateSubLocationFromLocation(int iRowIndex)
		{
			DataGridViewComboBoxCell locationCell = (DataGridViewComboBoxCell)dgvTags[colLocation.Index, iRowIndex];
			DataGridViewComboBoxCell subLocationCell = (DataGridViewComboBoxCell)dgvTags[colSubLocation.Index, iRowIndex];

			int branchId = 0;
			if (locationCell.Value != null && locationCell.Value != DBNull.Value)
			{
				branchId = Convert.ToInt32(locationCell.Value);
			}

			List<SubLocation> subLocations = new List<SubLocation>();

			int sublocID = 0;
			if (branchId > 0)
			{
				object rawSubLocationID = subLocationCell.Value;
				if (rawSubLocationID != null && rawSubLocationID != DBNull.Value)
				{
					int subLocationID = Convert.ToInt32(rawSubLocationID);
					if (subLocationID > 0)
					{
						foreach (var subLocationCandidate in GetSubLocationsForLocation(branchId))
						{
							if (subLocationCandidate.ID.Value == subLocationID)
							{
								sublocID = subLocationID;
								subLocations.Add(subLocationCandidate);
								break;
							}
						}
					}
				}
			}

			if (subLocations.Count == 0)
			{
				subLocations.Add(SubLocation.GetBlankEntry());
			}
			subLocationCell.DataSource = subLocations;
			subLocationCell.Value = sublocID;
		}

		/// <summary>
		/// Points a row at the item of a part code pasted into it, refreshing its locations and unit.
		/// </summary>
		private void SetItemForPastedPartCode(int iRowIndex, string PartCode)
		{
			DataGridViewRow Row = dgvTags.Rows[iRowIndex];
			RowTag ThisRowTag = (RowTag)Row.Tag;
			// Lookup results below 0 are clamped to 0, meaning no item.
			int ItemID = string.IsNullOrEmpty(PartCode) ? 0 : Math.Max(0, m_oBaseDataAccess.GetInventoryItemIDByCode(PartCode));
			DataRowView RowView = (DataRowView)Row.DataBoundItem;
			if (RowView != null)
			{
				// The ID is written directly because pasted values bypass the validating events
				// that normally set it.
				RowView.Row["ID"] = (ItemID == 0) ? DBNull.Value : (object)ItemID;
			}
			// An unchanged item keeps its locations, location choice and unit.
			if (ItemID == ThisRowTag.ItemMasterID)
			{
				return;
			}
			ThisRowTag.ItemMasterID = ItemID;
			ThisRowTag.AvailableLocations = (ItemID == 0) ? new ItemLocationList() : m_oBaseDataAccess.GetItemLocation(ItemID);
			ResetLocationNotAvailable((DataGridViewComboBoxCell)Row.Cells[colLocation.Index], ThisRowTag);
			if (ItemID > 0)
			{
				SetStockUnitOfMeasure(Row, ItemID);
			}
			ValidateSubLocationFromLocation(iRowIndex);
		}

		/// <summary>
		/// Merges the item's units into the units table, keeping the units of other rows' items,
		/// then sets the row's unit to the item's stock unit.
		/// </summary>
		private void SetStockUnitOfMeasure(DataGridViewRow Row, int ItemID)
		{
			MergeUnitsOfMeasure(ItemID);
			m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
			m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
			m_bsFilteredUnitsOfMeasure.Filter = String.Format("ItemMasterID = {0}", ItemID);
			// Takes the first unit of the item that is flagged as stock; if none is flagged, the
			// cell keeps its unit.
			foreach (DataRowView View in m_bsFilteredUnitsOfMeasure.List)
			{
				if (Convert.ToBoolean(View["IsStockUoM"]))
				{
					int UnitID = Convert.ToInt32(View["UnitID"]);
					((DataGridViewComboBoxCell)Row.Cells[cbcUom.Index]).Value = UnitID;
					break;
				}
			}
		}

		/// <summary>
		/// Keeps a location only if it is one of the item's locations. A null location becomes 0,
		/// and a location of 0 or below is left as it is. For example, with allowed branches 3 and
		/// 5, a cell at 4 becomes 0.
		/// </summary>
		private void ResetLocationNotAvailable(DataGridViewComboBoxCell dgvLocationCell, RowTag ThisRowTag)
		{
			//check locations for entered value is belongs to available locations if yes make it the default
			object branchItemId = (dgvLocationCell).Value;//Set default value
			if (branchItemId != null && branchItemId != System.DBNull.Value)
			{
				int branchId = Convert.ToInt32(dgvLocationCell.Value);
				bool foundBranch = false;
				if (branchId > 0)
				{
					foreach (ItemLocation data in ThisRowTag.AvailableLocations)
					{
						if (data.BranchID == branchId)
						{
							foundBranch = true;
							break;
						}
					}
					if (!foundBranch)
					{
						dgvLocationCell.Value = 0;
					}
				}
			}
			else
			{
				dgvLocationCell.Value = 0;
			}
		}

		#region Virtual Methods
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Releases the designer-created components, such as the context menu, before the base
			// form disposes itself.
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.lblFilter = new System.Windows.Forms.Label();
			this.txtPartCode = new System.Windows.Forms.TextBox();
			this.lblPartCode = new System.Windows.Forms.Label();
			this.grpTags = new System.Windows.Forms.GroupBox();
			this.dgvTags = new System.Windows.Forms.DataGridView();
			this.colPartCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colSubLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.colCount = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.cbcUom = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.colTagNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colNotes = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.pasteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.undoPasteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.btnAccept = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.helpProvider1 = new System.Windows.Forms.HelpProvider();
			this.grpTags.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvTags)).BeginInit();
			this.contextMenuStrip1.SuspendLayout();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblFilter
			// 
			this.lblFilter.AutoSize = true;
			this.lblFilter.Location = new System.Drawing.Point(375, 22);
			this.lblFilter.Name = "lblFilter";
			this.lblFilter.Size = new System.Drawing.Size(205, 13);
			this.lblFilter.TabIndex = 2;
			this.lblFilter.Text = "An asterisk (*) can be used as a wild card.";
			// 
			// txtPartCode
			// 
			this.txtPartCode.Location = new System.Drawing.Point(74, 19);
			this.txtPartCode.Name = "txtPartCode";
			this.txtPartCode.Size = new System.Drawing.Size(295, 20);
			this.txtPartCode.TabIndex = 1;
			this.txtPartCode.TextChanged += new System.EventHandler(this.txtPartCode_TextChanged);
			//
			// lblPartCode
			//
			this.lblPartCode.AutoSize = true;
			this.lblPartCode.Location = new System.Drawing.Point(12, 22);
			this.lblPartCode.Name = "lblPartCode";
			this.lblPartCode.Size = new System.Drawing.Size(56, 13);
			this.lblPartCode.TabIndex = 0;
			this.lblPartCode.Text = "Part code:";
			//
			// grpTags
			//
			this.grpTags.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.grpTags.Controls.Add(this.dgvTags);
			this.grpTags.Location = new System.Drawing.Point(0, 52);
			this.grpTags.Name = "grpTags";
			this.grpTags.Size = new System.Drawing.Size(1122, 401);
			this.grpTags.TabIndex = 1;
			this.grpTags.TabStop = false;
			this.grpTags.Text = "Tags";
			// 
			// dgvTags
			// 
			this.dgvTags.BackgroundColor = System.Drawing.SystemColors.Window;
			this.dgvTags.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvTags.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colPartCode,
            this.colLocation,
            this.colSubLocation,
            this.colCount,
            this.cbcUom,
            this.colTagNumber,
            this.colNotes});
			this.dgvTags.ContextMenuStrip = this.contextMenuStrip1;
			this.dgvTags.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvTags.Location = new System.Drawing.Point(3, 16);
			this.dgvTags.Name = "dgvTags";
			this.dgvTags.Size = new System.Drawing.Size(1116, 382);
			this.dgvTags.TabIndex = 0;
			this.dgvTags.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvTags_CellBeginEdit);
			this.dgvTags.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTags_CellEndEdit);
			this.dgvTags.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTags_CellValidated);
			this.dgvTags.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvTags_CellValidating);
			this.dgvTags.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvTags_DataError);
			this.dgvTags.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvTags_EditingControlShowing);
			this.dgvTags.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.dgvTags_RowsAdded);
			this.dgvTags.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvTags_KeyDown);
			// 
			// colPartCode
			// 
			this.colPartCode.DataPropertyName = "Code";
			this.colPartCode.HeaderText = "Part code";
			this.colPartCode.Name = "colPartCode";
			this.colPartCode.Width = 200;
			// 
			// colLocation
			// 
			this.colLocation.HeaderText = "Location";
			this.colLocation.Name = "colLocation";
			this.colLocation.Width = 200;
			// 
            // colSubLocation
            // 
            this.colSubLocation.HeaderText = "Sub Location";
			this.colSubLocation.Name = "colSubLocation";
			this.colSubLocation.Width = 150;
            // 
			// colCount
			// 
			this.colCount.DataPropertyName = "TagCount";
			this.colCount.HeaderText = "Count";
			this.colCount.MaxInputLength = 19;
			this.colCount.Name = "colCount";
			this.colCount.Width = 100;
			// 
			// cbcUom
			// 
			this.cbcUom.DataPropertyName = "UnitID";
			this.cbcUom.HeaderText = "UOM";
			this.cbcUom.Name = "cbcUom";
			this.cbcUom.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.cbcUom.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.cbcUom.Width = 110;
			// 
			// colTagNumber
			// 
			this.colTagNumber.DataPropertyName = "TagNumber";
			this.colTagNumber.HeaderText = "Tag Number";
			this.colTagNumber.MaxInputLength = 50;
			this.colTagNumber.Name = "colTagNumber";
			this.colTagNumber.Width = 175;
			// 
			// colNotes
			// 
			this.colNotes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			this.colNotes.DataPropertyName = "TagNotes";
			this.colNotes.HeaderText = "Notes";
			this.colNotes.MaxInputLength = 250;
			this.colNotes.Name = "colNotes";
			// 
			// contextMenuStrip1
			// 
			this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.pasteToolStripMenuItem,
            this.undoPasteToolStripMenuItem});
			this.contextMenuStrip1.Name = "contextMenuStrip1";
			this.contextMenuStrip1.Size = new System.Drawing.Size(176, 48);
			// 
			// pasteToolStripMenuItem
			// 
			this.pasteToolStripMenuItem.Name = "pasteToolStripMenuItem";
			this.pasteToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
			this.pasteToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
			this.pasteToolStripMenuItem.Text = "Paste";
			this.pasteToolStripMenuItem.Click += new System.EventHandler(this.pasteToolStripMenuItem_Click);
			// 
			// undoPasteToolStripMenuItem
			// 
			this.undoPasteToolStripMenuItem.Enabled = false;
			this.undoPasteToolStripMenuItem.Name = "undoPasteToolStripMenuItem";
			this.undoPasteToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Z)));
			this.undoPasteToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
			this.undoPasteToolStripMenuItem.Text = "Undo Paste";
			this.undoPasteToolStripMenuItem.Click += new System.EventHandler(this.undoPasteToolStripMenuItem_Click);
			// 
			// btnAccept
			// 
			this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnAccept.Location = new System.Drawing.Point(960, 6);
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.Size = new System.Drawing.Size(75, 23);
			this.btnAccept.TabIndex = 0;
			this.btnAccept.Text = "&Accept";
			this.btnAccept.UseVisualStyleBackColor = true;
			this.btnAccept.Click += new System.EventHandler(this.butAccept_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.CausesValidation = false;
			this.btnCancel.Location = new System.Drawing.Point(1041, 6);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Controls.Add(this.btnAccept);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Location = new System.Drawing.Point(0, 454);
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(1122, 35);
			this.pnlBottom.TabIndex = 2;
			// 
			// FormInventoryCountTags
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(1122, 489);
			this.Controls.Add(this.pnlBottom);
			this.Controls.Add(this.grpTags);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(970, 300);
			this.Name = "FormInventoryCountTags";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Inventory Count Tags / Sub Locations";
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormInventoryCountTags_FormClosed);
			this.grpTags.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvTags)).EndInit();
			this.contextMenuStrip1.ResumeLayout(false);
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Private Variables
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.TextBox txtPartCode;
		private System.Windows.Forms.Label lblPartCode;
		private System.Windows.Forms.GroupBox grpTags;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.DataGridView dgvTags;
		private System.Windows.Forms.HelpProvider helpProvider1;
		private System.Windows.Forms.Label lblFilter;
		/// <summary>
		/// InitializeComponent adds the columns in the order part code, location, sub-location,
		/// count, unit, tag number, notes. Paste maps clipboard fields by these indexes, and
		/// DataIsValid uses indexes 0 and 1.
		/// </summary>
		private System.Windows.Forms.DataGridViewTextBoxColumn colPartCode;
		private System.Windows.Forms.DataGridViewComboBoxColumn colLocation;
		private System.Windows.Forms.DataGridViewComboBoxColumn colSubLocation;
		private System.Windows.Forms.DataGridViewTextBoxColumn colCount;
		private System.Windows.Forms.DataGridViewComboBoxColumn cbcUom;
		private System.Windows.Forms.DataGridViewTextBoxColumn colTagNumber;
		private System.Windows.Forms.DataGridViewTextBoxColumn colNotes;
		private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
		private System.Windows.Forms.ToolStripMenuItem pasteToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem undoPasteToolStripMenuItem;
		#endregion

		#region Paste Event Implementation
		#region Main method to perform the paste:
		/// <summary>
		/// Paste Content From Clipboard to DataGridView
		/// </summary>
		private void PasteClipboard()
		{
			try
			{
				// Splits the clipboard text into lines on CR and LF, dropping empty entries, so
				// Windows line ends and blank lines yield no rows.
				string[] Rows = Clipboard.GetText().TrimEnd('\n').TrimEnd('\r').Split(new[] { Convert.ToChar(Keys.Return), Convert.ToChar(Keys.LineFeed) }, StringSplitOptions.RemoveEmptyEntries);
				if (Rows == null || Rows.Length == 0)
				{
					return;
				}
				// Imports every row with its row state, so Undo Paste can restore the table
				// exactly as it stood before this paste.
				tempTagInfo = NewTagInfo.Clone();
				if (NewTagInfo != null && NewTagInfo.Rows != null)
				{
					foreach (DataRow Row in NewTagInfo.Rows)
					{
						tempTagInfo.ImportRow(Row);
					}
				}
				dgvTags.BeginEdit(false);
				string[] FirstRowCells = Rows[0].Split(new[] { Convert.ToChar(Keys.Tab) }, StringSplitOptions.None);
				// Append mode applies when nothing is selected, the grid is empty, or the
				// selection is on the new-row line; each clipboard line then becomes a new data
				// row. Otherwise, values overwrite cells starting at the top-left selected cell.
				int iColC = FirstRowCells.Length;
				// selected single cell | no selection| new row in grid
				if (dgvTags.SelectedCells.Count == 0 ||
					dgvTags.Rows.Count == 0 ||
					dgvTags.Rows[0].IsNewRow ||
					(dgvTags.SelectedCells.Count > 0 && dgvTags.Rows[dgvTags.SelectedCells[0].RowIndex].IsNewRow) ||
					(dgvTags.SelectedRows.Count > 0 && dgvTags.SelectedRows[0].IsNewRow))
				{
					// check for column overflow
					if (iColC > dgvTags.Columns.Count)
					{
						MessageBox.Show($"The columns from clipboard exceeds the grid.");
						return;
					}
					//Add rows to bounded DataSource
					for (int i = 0; i < Rows.Length; i++)
					{
						StringBuilder ReportErrors = new StringBuilder();
						// Loop through record markers.
						string[] RowContent = Rows[i].Split(Convert.ToChar(Keys.Tab));

						if (RowContent.Length == 0)
						{
							return;
						}
						// Fields map to columns by index: part code, location, sub-location,
						// count, unit, tag number, notes. The item ID is stored as returned, so an
						// unknown code leaves 0 or below, which DataIsValid reports.
						DataRow newRow = NewTagInfo.Rows.Add();
						newRow["Code"] = RowContent[colPartCode.Index];
						newRow["TagNumber"] = RowContent.Length > colTagNumber.Index ? RowContent[colTagNumber.Index] : null;
						newRow["TagCount"] = RowContent.Length > colCount.Index && !string.IsNullOrWhiteSpace(RowContent[colCount.Index]) ? (object)RowContent[colCount.Index] : DBNull.Value;
						newRow["TagNotes"] = RowContent.Length > colNotes.Index ? RowContent[colNotes.Index] : null;
						int itemId = m_oBaseDataAccess.GetInventoryItemIDByCode(RowContent[colPartCode.Index]);
						newRow["ID"] = itemId;

						if (RowContent.Length > colLocation.Index)
						{
							// The location is matched by name, and an unknown name zeroes both
							// location and sub-location. A sub-location is looked up only once its
							// location is valid, by a case-insensitive name match within that
							// location.
							int branchID = InventoryCountUI.InventoryCountHelper.GetIDFieldValueByNameFromDataTable(this.m_dtBranches, "BranchID", "Name", RowContent[colLocation.Index]);

							if (branchID <= 0)
							{
								ReportErrors.AppendLine(string.Format("\"{0}\" is not a valid Location.", RowContent[colLocation.Index]));
								newRow["BranchID"] = 0;
								newRow["SubLocationID"] = 0;
							}
							else
							{
								newRow["BranchID"] = branchID;

								if (RowContent.Length > colSubLocation.Index && !string.IsNullOrWhiteSpace(RowContent[colSubLocation.Index]))
								{
									List<SubLocation> availableSubLocations = GetSubLocationsForLocation(branchID);
									int sublocID = 0;
									foreach (var subLocationCandidate in availableSubLocations)
									{
										if (subLocationCandidate.Name.Equals(RowContent[colSubLocation.Index].ToString(), StringComparison.OrdinalIgnoreCase))
										{
											sublocID = Convert.ToInt32(subLocationCandidate.ID);
											break;
										}
									}
									if (sublocID <= 0)
									{
										ReportErrors.AppendLine(string.Format("\"{0}\" is not a valid SubLocation for location {1}.", RowContent[colSubLocation.Index], RowContent[colLocation.Index]));
										newRow["SubLocationID"] = 0;
									}
									else
									{
										newRow["SubLocationID"] = sublocID;
									}
								}
							}
						}
						if (RowContent.Length > cbcUom.Index)
						{
							// A unit is read only when the item is known, and the item's units are
							// merged first so the unit name can be found.
							if (itemId > 0)
							{
								MergeUnitsOfMeasure(itemId);
								int UomID = InventoryCountUI.InventoryCountHelper.GetIDFieldValueByNameFromDataTable(m_dtUnitsOfMeasure, "UnitID", "UnitName", RowContent[cbcUom.Index]);

								if (UomID <= 0)
								{
									ReportErrors.AppendLine(string.Format("\"{0}\" is not a valid UOM.", RowContent[cbcUom.Index]));
									newRow["DisplayUnitOfMeasureID"] = 0;
								}
								else
								{
									newRow["DisplayUnitOfMeasureID"] = UomID;
								}
							}
						}

						// Problems are collected per line and shown together, one message per
						// pasted line that has any.
						if (ReportErrors.Length > 0)
						{
							MessageBox.Show(ReportErrors.ToString());
						}
					}

					// Rebinding regenerates the grid rows, so dgvTags_RowsAdded sets up tags and
					// cell sources for the pasted rows. DataIsValid then flags missing parts or
					// locations, and if everything passes it deletes rows with no data.
					BindingSource bs = new BindingSource();
					bs.DataSource = new DataView(NewTagInfo);
					this.dgvTags.DataSource = bs;

					undoPasteToolStripMenuItem.Enabled = true;
					dgvTags.EndEdit();
					DataIsValid();
					return;
				}

				// selected multiple cells in the same column of differnet rows and columns
				if (dgvTags.SelectedCells.Count > 1 && dgvTags.SelectedCells.Count % Rows.Length != 0 && dgvTags.SelectedRows.Count > 0 && dgvTags.SelectedRows.Count != Rows.Length)
				{
					// These two checks refuse certain selections whose row or column counts do not
					// match the clipboard.
					MessageBox.Show($"The number of selected rows differs than the number of rows in the Clipboard. \r\n\r\nRows seleted: " + dgvTags.SelectedRows.Count.ToString() + "\r\nRows in Clipboard: " + Rows.Length.ToString());
					return;
				}
				// selected multiple cells in the same row of different columns and rows
				if (dgvTags.SelectedCells.Count > 1 && dgvTags.SelectedColumns.Count > 0 && dgvTags.SelectedColumns.Count != iColC)
				{
					MessageBox.Show($"The number of selected columns differs than the number of columns in the Clipboard. \r\n\r\nColumns seleted: " + dgvTags.SelectedColumns.Count.ToString() + "\r\nColumns in Clipboard: " + iColC.ToString());
					return;
				}
				// The paste starts at the smallest row and smallest column among the selected
				// cells, whatever order SelectedCells returns them in.
				int rowIndex = dgvTags.SelectedCells[0].RowIndex; //MinimumRowIndex
				int colIndex = dgvTags.SelectedCells[0].ColumnIndex; //MinimumColumnIndex
				foreach (DataGridViewCell dgvSelectedCell in dgvTags.SelectedCells)
				{
					if (dgvSelectedCell.RowIndex < rowIndex)
						rowIndex = dgvSelectedCell.RowIndex;
					if (dgvSelectedCell.ColumnIndex < colIndex)
						colIndex = dgvSelectedCell.ColumnIndex;
				}
				// Rows.Count includes the new-row line. For example, starting at row 8 with 3
				// clipboard lines needs at least 11 grid rows; otherwise nothing is pasted.
				if (dgvTags.Rows.Count < (rowIndex + Rows.Length))
				{
					MessageBox.Show("PasteValues Will be Outside of Grid");
					return;
				}
				for (int i = 0; i < Rows.Length; i++)
				{
					string[] RowCells = Rows[i].Split(new[] { Convert.ToChar(Keys.Tab) }, StringSplitOptions.None);
					for (int j = 0; j < RowCells.Length; j++)
					{
						int iCurrentColumnIndex = colIndex + j;
						// Fields beyond the last grid column are dropped.
						if (dgvTags.ColumnCount - 1 >= iCurrentColumnIndex)
						{
							if (iCurrentColumnIndex == cbcUom.Index)
							{
								// Unit names are matched against all loaded units, not only the
								// row's item. An unknown name leaves the cell as it was.
								int UomID = InventoryCountUI.InventoryCountHelper.GetIDFieldValueByNameFromDataTable(m_dtUnitsOfMeasure, "UnitID", "UnitName", RowCells[j]);

								if (UomID <= 0)
								{
									MessageBox.Show($"\"{RowCells[j]}\" is not a valid UOM.");
								}
								else
								{
									dgvTags.Rows[rowIndex + i].Cells[iCurrentColumnIndex].Value = UomID;
								}
							}
							else
							{
								if (iCurrentColumnIndex == colLocation.Index)
								{
									int BranchID = InventoryCountUI.InventoryCountHelper.GetIDFieldValueByNameFromDataTable(this.m_dtBranches, "BranchID", "Name", RowCells[j]);

									if (BranchID <= 0)
									{
										MessageBox.Show($"\"{RowCells[j]}\" is not a valid Location.");
									}
									else
									{
										dgvTags.Rows[rowIndex + i].Cells[iCurrentColumnIndex].Value = BranchID;
									}
								}
								else if (iCurrentColumnIndex == colSubLocation.Index)
								{
									// Sub-location names are matched within the row's current
									// location, which a location field earlier on the same line
									// may just have set. A row with no location gets an empty
									// list, so every name is refused.
									List<SubLocation> subLocations = GetSubLocationsForLocation(dgvTags.Rows[rowIndex + i].Cells[colLocation.Index].Value == DBNull.Value ? 0 : Convert.ToInt32(dgvTags.Rows[rowIndex + i].Cells[colLocation.Index].Value));
									int SubLocationID = 0;
									foreach (var subLocationCandidate in subLocations)
									{
										if (subLocationCandidate.Name.Equals(RowCells[j].ToString(), StringComparison.OrdinalIgnoreCase))
										{
											SubLocationID = Convert.ToInt32(subLocationCandidate.ID);
											break;
										}
									}

									if (SubLocationID <= 0)
									{
										MessageBox.Show($"\"{RowCells[j]}\" is not a valid SubLocation for the location.");
									}
									else
									{
										dgvTags.Rows[rowIndex + i].Cells[iCurrentColumnIndex].Value = SubLocationID;
									}
								}
								else
								{
									// Other fields are stored as text. A part code also resolves
									// the row's item, locations and unit through
									// SetItemForPastedPartCode.
									dgvTags.Rows[rowIndex + i].Cells[iCurrentColumnIndex].Value = RowCells[j];
									if (iCurrentColumnIndex == colPartCode.Index)
									{
										SetItemForPastedPartCode(rowIndex + i, RowCells[j]);
									}
								}
							}
						}
					}
				}
				undoPasteToolStripMenuItem.Enabled = true;
				dgvTags.EndEdit();
				DataIsValid();
			}
			catch (FormatException)
			{
				// Values the grid or table cannot take surface as FormatException or
				// ArgumentException and get one message. Cells already changed stay changed, and
				// this attempt does not enable Undo Paste.
				MessageBox.Show("The data you pasted is in wrong format for the cells.");
			}
			catch (ArgumentException)
			{
				MessageBox.Show("The data you pasted is in wrong format for the cells.");
			}
		}

		/// <summary>
		/// Ctrl+Insert and Shift+Insert also paste; Ctrl+V reaches PasteClipboard through the menu
		/// item's shortcut.
		/// </summary>
		private void dgvTags_KeyDown(object sender, KeyEventArgs e)
		{
			if ((e.Control && e.KeyCode == Keys.Insert) || (e.Shift && e.KeyCode == Keys.Insert))
			{
				PasteClipboard();
			}
		}

		private void pasteToolStripMenuItem_Click(object sender, EventArgs e)
		{
			PasteClipboard();
		}

		#endregion
		#region Method to handle the undo:
		/// <summary>
		/// Swaps the snapshot in as NewTagInfo, moves the column handler to it, and rebinds the
		/// grid. The snapshot is then replaced by an empty table and the menu is disabled, so only
		/// the most recent paste can be undone.
		/// </summary>
		private void undoPasteToolStripMenuItem_Click(object sender, EventArgs e)
		{
			NewTagInfo.ColumnChanging -= NewTagInfo_ColumnChanging;
			NewTagInfo = tempTagInfo;
			NewTagInfo.ColumnChanging += NewTagInfo_ColumnChanging;
			BindingSource bs = new BindingSource();
			bs.DataSource = new DataView(tempTagInfo);
			this.dgvTags.DataSource = bs;

			undoPasteToolStripMenuItem.Enabled = false;
			tempTagInfo = new DataTable();
		}
		#endregion
		#endregion

		/// <summary>
		/// Handling DataError keeps the grid from showing its default error dialog when a cell
		/// value is missing from its combo list or cannot be converted; the exception itself is not
		/// acted on.
		/// </summary>
		private void dgvTags_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			Exception exception = e.Exception;
		}
		#endregion
	}
	#endregion

}
