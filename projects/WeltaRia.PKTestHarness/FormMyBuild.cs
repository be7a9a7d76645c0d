/*
 * Lets a tester build FENMEROLineData in grids, either by hand, from a saved XML file, from a
 * quote returned by a callback, or from preset menu layouts, and hands the result back through
 * NameValuePairs. Top-level units, their name/value pairs, their sub-units and the sub-units'
 * name/value pairs live in four related tables of one DataSet. Mulling rows and line-wide
 * name/value pairs live in two standalone tables. LoadTable flattens a serialized line into these
 * tables and GetCurrentData rebuilds a fresh object from them, so the grid rows are the only state
 * between the two. Each preset and the quote load clear the tables first, the file load builds new
 * ones, and rows always go in parent-first because of the foreign-key constraints InitTable
 * creates.
 */
namespace WeltaRia.PKTestHarness
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.Quotation;

    /// <summary>
    /// Form to build fake mybuild data
    /// </summary>
    public partial class FormMyBuild : Form
    {
        #region constants

        /// <summary>
        ///  HelpFile Name
        /// </summary>
        private const string HELP_FILE_NAME = @"BrabeRen.chm";

        /// <summary>
        /// HelpFile Topic
        /// </summary>
        private const string HELP_FILE_TOPIC = @"BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";

        #endregion constants

        #region fields

        /// <summary>
        /// help provider object for form
        /// </summary>
        private HelpProvider hpHelpProvider = null;

        /// <summary>
        /// Holds four tables that are reached by index: 0 units, 1 unit name/values, 2 sub-units
        /// keyed by parent ID, 3 sub-unit name/values. The Tables.Add order in InitTable must match
        /// these indexes.
        /// </summary>
        private DataSet _mainData;
        /// <summary>
        /// Kept outside _mainData, so no constraint checks its IDs. A row whose MulledUnitID
        /// matches no top-level unit adds nothing to the built data.
        /// </summary>
        private DataTable _mulling;
        /// <summary>
        /// Line-wide name/value pairs, copied to and from FENMEROLineData.NameValues rather than to
        /// any unit.
        /// </summary>
        private DataTable _nameValues;
        /// <summary>
        /// Supplies the line item master whose MyBuild data the quote menu item loads. When it is
        /// null, the constructor disables that menu item.
        /// </summary>
        private Func<Tuple<clsLineItemMaster, Guid, Guid>> _obtainLineItemMaster;
        #endregion fields

        #region constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="icon">The icon to use for this set of info</param>
        public FormMyBuild(Icon icon, Func<Tuple<clsLineItemMaster, Guid, Guid>> obtainLineItemMaster)
        {
            // Must run first, because it creates the menu item and the grids that the following
            // lines and InitTable touch.
            this.InitializeComponent();
            // With the Topic navigator and the topic path as the keyword, pressing F1 on the form
            // opens that topic inside the help file.
            this.hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
            Icon = icon;
            _obtainLineItemMaster = obtainLineItemMaster;
            // The click handler checks for null as well, so the menu item stays harmless even if
            // something re-enables it.
            if (_obtainLineItemMaster == null)
            {
                fromBraberenQuoteToolStripMenuItem.Enabled = false;
            }
            // Called after InitializeComponent, because it binds the three grids to new tables.
            this.InitTable();
        }

        #endregion constructors

        #region properties

        /// <summary>
        /// Builds a new FENMEROLineData from the grid contents on every read. Nothing is cached, so
        /// read it once after the dialog returns.
        /// </summary>
        public FENMEROLineData NameValuePairs
        {
            get
            {
                return GetCurrentData();
            }
        }

        #endregion properties

        #region methods

        /// <summary>
        /// Each call builds a new DataSet and new standalone tables and rebinds the grids, so any
        /// rows shown before are dropped rather than cleared.
        /// </summary>
        private void InitTable()
        {
            DataTable unitsTable = new DataTable();
            unitsTable.Columns.Add("ID", typeof(string));
            DataTable valuesTable = new DataTable();
            valuesTable.Columns.Add("ID", typeof(string));
            valuesTable.Columns.Add("Name", typeof(string));
            valuesTable.Columns.Add("Value", typeof(string));
            DataTable mullUnitsTable = new DataTable();
            mullUnitsTable.Columns.Add("Parent_ID", typeof(string));
            mullUnitsTable.Columns.Add("ID", typeof(string));
            DataTable mullValuesTable = new DataTable();
            mullValuesTable.Columns.Add("ID", typeof(string));
            mullValuesTable.Columns.Add("Name", typeof(string));
            mullValuesTable.Columns.Add("Value", typeof(string));

            DataSet temp = new DataSet();
            temp.Tables.Add(unitsTable);
            temp.Tables.Add(valuesTable);
            temp.Tables.Add(mullUnitsTable);
            temp.Tables.Add(mullValuesTable);
            // Passing true for createConstraints adds a unique constraint on the unit ID and a
            // foreign key on table 1. A second unit "1", or a value row for a unit that has no row
            // yet, throws a constraint exception.
            DataRelation rel1 = new DataRelation("Values", temp.Tables[0].Columns[0], temp.Tables[1].Columns[0], true);
            // Links each sub-unit row to its parent unit, so table 2 rows also need an existing
            // unit ID in their first column.
            DataRelation rel2 = new DataRelation("Units", temp.Tables[0].Columns[0], temp.Tables[2].Columns[0], true);
            // This relation makes sub-unit IDs unique across all of table 2, not just within one
            // parent. For example, "1.1" cannot appear under both unit 1 and unit 2, and every
            // table 3 row must name an existing sub-unit.
            DataRelation rel3 = new DataRelation("UnitValues", temp.Tables[2].Columns[1], temp.Tables[3].Columns[0], true);
            temp.Relations.Add(rel1);
            temp.Relations.Add(rel2);
            temp.Relations.Add(rel3);
            // Only the units grid is bound to the DataSet. The DataGrid follows the three
            // relations to show child rows, so values and sub-units are edited by navigating down
            // from a unit row.
            this.dataGridUnits.DataSource = temp.Tables[0];

            _mainData = temp;

            _mulling = new DataTable();
            _mulling.Columns.Add("TargetID", typeof(string));
            // The column is typed as the enum, so the grid and the preset handlers store boxed
            // FENMEROMullingLocation values that GetCurrentData later unboxes.
            _mulling.Columns.Add("TargetMullingLocation", typeof(FENMEROMullingLocation));
            _mulling.Columns.Add("MulledUnitID", typeof(string));
            this.dataGridMulling.DataSource = _mulling;

            _nameValues = new DataTable();
            _nameValues.Columns.Add("Name", typeof(string));
            _nameValues.Columns.Add("Value", typeof(string));
            this.dataGridNameValues.DataSource = _nameValues;
        }

        /// <summary>
        /// Appends to the existing tables and never clears them, so callers must call InitTable or
        /// ClearTables first. Otherwise, a repeated unit ID breaks the unique constraint.
        /// </summary>
        private void LoadTable(string data)
        {
            FENMEROLineData loadData = new FENMEROLineData();
            // Parsing happens before any row is touched, so input that fails to parse leaves the
            // grids as the caller prepared them.
            loadData.LoadSerialization(data);

            foreach (FENMEROUnit unit in loadData.Units)
            {
                DataRow mainRow = _mainData.Tables[0].NewRow();
                mainRow[0] = unit.Id;
                // The unit row is added before its name/value and sub-unit rows, because the
                // foreign keys reject children whose parent is not yet in table 0.
                _mainData.Tables[0].Rows.Add(mainRow);

                // Mully locations
                if (unit.MullLocations.Count > 0)
                {
                    foreach (FENMEROMullLocation mullLocation in unit.MullLocations)
                    {
                        DataRow mullRow = _mulling.NewRow();
                        // Flattens the target IDs into one cell. For example, targets "1" and "2"
                        // become "1,2", which GetCurrentData later splits back on commas.
                        mullRow[0] = string.Join(",", mullLocation.TargetMullIDs.ToArray());
                        mullRow[1] = mullLocation.TargetMullLocation;
                        // Records the unit that owns the mull location. GetCurrentData uses this
                        // column to find that unit again.
                        mullRow[2] = unit.Id;
                        _mulling.Rows.Add(mullRow);
                    }
                }

                // Name Value pairs of the unit
                foreach (KeyValuePair<string, string> nameValue in unit.NameValues)
                {
                    DataRow nameValueRow = _mainData.Tables[1].NewRow();
                    // Reuses the value from the parent row, so the child key is the same object
                    // the foreign key compares against.
                    nameValueRow["ID"] = mainRow[0];
                    nameValueRow["Name"] = nameValue.Key;
                    nameValueRow["Value"] = nameValue.Value;
                    _mainData.Tables[1].Rows.Add(nameValueRow);
                }

                // Attached units
                foreach (FENMEROBaseUnit mullUnit in unit.Units)
                {
                    // Only the sub-unit's ID and name/values are copied. Anything else a
                    // FENMEROBaseUnit carries, such as its own mull locations, is not loaded into
                    // the grids.
                    DataRow mullUnitRow = _mainData.Tables[2].NewRow();
                    mullUnitRow[0] = mainRow[0];
                    // Sub-unit IDs must be unique across the whole line, because of the UnitValues
                    // relation. A serialization that repeats one under two parents throws here.
                    mullUnitRow[1] = mullUnit.Id;
                    _mainData.Tables[2].Rows.Add(mullUnitRow);

                    // Mull Unit Name Value pairs
                    foreach (KeyValuePair<string, string> nameValue in mullUnit.NameValues)
                    {
                        // Added after its sub-unit row, so the UnitValues foreign key finds a
                        // parent.
                        DataRow nameValueRow = _mainData.Tables[3].NewRow();
                        nameValueRow["ID"] = mullUnitRow[1];
                        nameValueRow["Name"] = nameValue.Key;
                        nameValueRow["Value"] = nameValue.Value;
                        _mainData.Tables[3].Rows.Add(nameValueRow);
                    }
                }
            }

            // Name value pairs of the dataset
            foreach (KeyValuePair<string, string> nameValue in loadData.NameValues)
            {
                // Line-wide pairs have no unit ID and bypass the DataSet relations entirely.
                DataRow nameValueRow = _nameValues.NewRow();
                nameValueRow["Name"] = nameValue.Key;
                nameValueRow["Value"] = nameValue.Value;
                _nameValues.Rows.Add(nameValueRow);
            }
        }

        private bool ValidData()
        {
            return true;
        }

        /// <summary>
        /// Clears child tables before their parents, so the foreign-key constraints never see rows
        /// left pointing at a removed parent. Clearing table 0 first could throw while value or
        /// sub-unit rows still refer to it.
        /// </summary>
        private void ClearTables()
        {
            _mainData.Tables[3].Rows.Clear();
            _mainData.Tables[2].Rows.Clear();
            _mainData.Tables[1].Rows.Clear();
            _mainData.Tables[0].Rows.Clear();
            // The standalone tables have no relations, so their position in the order does not
            // matter.
            _mulling.Rows.Clear();
            _nameValues.Rows.Clear();
        }

        /// <summary>
        /// Builds a new FENMEROLineData from the current grid rows on every call. Each unit scans
        /// all of table 1 and table 2 for matching parent IDs, and each sub-unit scans table 3.
        /// Mulling rows are attached last, once all top-level units exist. A DBNull in any ID, Name
        /// or Value cell makes its string cast throw.
        /// </summary>
        private FENMEROLineData GetCurrentData()
        {
            FENMEROLineData autoPrice = new FENMEROLineData();
            // The logging flag travels with the built data, so it also ends up in saved files.
            autoPrice.EnableLogging = checkBoxLogging.Checked;
            foreach (DataRow row1 in _mainData.Tables[0].Rows)
            {
                FENMEROUnit unit = new FENMEROUnit();
                unit.Id = (string)(row1["ID"]);
                foreach (DataRow row2 in _mainData.Tables[1].Rows)
                {
                    // object.Equals compares the two string IDs ordinally and case-sensitively.
                    // "a" and "A" count as different units here, unlike in the mulling match
                    // below.
                    if (object.Equals(row2[0], row1[0]))
                    {
                        unit.NameValues.Add((string)(row2["Name"]), (string)(row2["Value"]));
                    }
                }
                // Table 2 rows are grouped by their first column (parent ID). Their second column
                // becomes the sub-unit's ID.
                foreach (DataRow row2 in _mainData.Tables[2].Rows)
                {
                    if (object.Equals(row2[0], row1[0]))
                    {
                        // Sub-units are built as FENMEROUnit and nested under their parent. Their mull
                        // locations are never set, because only top-level units receive the
                        // mulling rows.
                        FENMEROUnit subUnit = new FENMEROUnit();
                        subUnit.Id = (string)(row2[1]);
                        foreach (DataRow row3 in _mainData.Tables[3].Rows)
                        {
                            // Matches a value row to the sub-unit by the sub-unit's ID alone. This
                            // is enough because the UnitValues relation keeps sub-unit IDs unique.
                            if (object.Equals(row3[0], row2[1]))
                            {
                                subUnit.NameValues.Add((string)(row3["Name"]), (string)(row3["Value"]));
                            }
                        }
                        unit.Units.Add(subUnit);
                    }
                }
                autoPrice.Units.Add(unit);
            }
            // Line-wide pairs are copied in row order. Any rule on duplicate names is left to
            // NameValues.Add.
            foreach (DataRow row1 in _nameValues.Rows)
            {
                autoPrice.NameValues.Add((string)(row1["Name"]), (string)(row1["Value"]));
            }
            // For example, the row ("1", Left, "2") gives unit 2 one mull location with location
            // Left and target list ["1"].
            foreach (DataRow row1 in _mulling.Rows)
            {
                string targets = (string)(row1["TargetID"]);
                // The cell must hold a FENMEROMullingLocation, since the column is typed that way. An
                // empty cell makes the unboxing cast throw.
                FENMEROMullingLocation location = (FENMEROMullingLocation)(row1["TargetMullingLocation"]);
                string mulled = (string)(row1["MulledUnitID"]);
                foreach (FENMEROUnit unit in autoPrice.Units)
                {
                    // Matches case-insensitively, and the break means only the first unit with
                    // that ID gets the location. Rows naming sub-units or unknown IDs match
                    // nothing and are skipped.
                    if (unit.Id.Equals(mulled, StringComparison.OrdinalIgnoreCase))
                    {
                        FENMEROMullLocation mullLocation = new FENMEROMullLocation();
                        mullLocation.TargetMullLocation = location;
                        // Splits on bare commas without trimming, so "1, 2" yields "1" and " 2".
                        // An empty TargetID yields one empty string.
                        mullLocation.TargetMullIDs.AddRange(targets.Split(','));
                        unit.MullLocations.Add(mullLocation);
                        break;
                    }
                }
            }
            return autoPrice;
        }

        #endregion methods

        #region event handlers

        /// <summary>
        /// Follows the same steps as fromFileToolStripMenuItem_Click. InitTable replaces the tables
        /// before LoadTable fills them.
        /// </summary>
        private void toolStripButtonLoad_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.AddExtension = true;
            dlg.Filter = "xml document|*.xml";
            dlg.CheckFileExists = true;
            dlg.Multiselect = false;
            dlg.Title = "Select saved name/value pair file";
            dlg.ShowDialog(this);
            // A cancelled dialog leaves FileName empty, so nothing is read and the current grids
            // stay as they were.
            if (dlg.FileName != "")
            {
                string data = System.IO.File.ReadAllText(dlg.FileName);
                this.InitTable();
                this.LoadTable(data);
            }
        }

        private void toolStripButtonSave_Click(object sender, EventArgs e)
        {
            // Saving happens only when at least one top-level unit exists. Otherwise the click
            // does nothing, with no prompt.
            if (_mainData.Tables[0].Rows.Count > 0)
            {
                SaveFileDialog dlg = new SaveFileDialog();
                dlg.Filter = "xml document|*.xml";
                dlg.Title = "Save current name/values";
                dlg.AddExtension = true;
                dlg.CheckPathExists = true;
                dlg.OverwritePrompt = true;
                dlg.ValidateNames = true;
                dlg.ShowDialog(this);
                if (dlg.FileName != "")
                {
                    // Serializes freshly built data rather than the grid tables, so the file uses
                    // the same format LoadTable reads back.
                    System.IO.File.WriteAllText(dlg.FileName, GetCurrentData().GetSerialization());
                }
            }
        }

        /// <summary>
        /// Handles OK button press
        /// </summary>
        /// <param name="sender">original control</param>
        /// <param name="e">Event Args</param>
        private void btn_OK_Click(object sender, EventArgs e)
        {
            // Setting DialogResult closes a modally shown form. The caller then reads
            // NameValuePairs to get the data.
            if (this.ValidData())
            {
                this.DialogResult = DialogResult.OK;
            }
        }

        #endregion event handlers

        /// <summary>
        /// Preset: one unit "1" carrying all its settings directly, with no sub-units and no
        /// mulling.
        /// </summary>
        private void wideToolStripMenuItem_Click_1(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Handing", "Right" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Grille Type", "Flat" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Grille Pattern", "Colonial" });
        }

        /// <summary>
        /// Preset: unit "1" with sub-units "1.1" and "1.2", each given its own Handing, plus a
        /// line-wide Exterior Finish.
        /// </summary>
        private void wideToolStripMenuItem1_Click_1(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Twin Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Right" });
            _nameValues.Rows.Add(new object[] { "Exterior Finish", "Tan" });
        }

        /// <summary>
        /// Preset: one unit with three sub-units. The mull settings sit on the parent unit, and
        /// each sub-unit gets its own Handing.
        /// </summary>
        private void wideToolStripMenuItem2_Click_1(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Triple Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Mull Type", "FieldMull" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Mull Mirror", "Yes" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Mull Value", "2 V-Field" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Mull Reinforcement", "Strong" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.3" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Direct Set" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.3", "Handing", "Right" });
            _nameValues.Rows.Add(new object[] { "Exterior Finish", "Grey" });
        }

        /// <summary>
        /// Preset: units "1" and "2", each with two sub-units. The mulling row ("1", Left, "2")
        /// gives unit 2 a Left location targeting unit 1 when the data is built.
        /// </summary>
        private void wide2HighToolStripMenuItem_Click_1(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Awning" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "2" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.2" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Operable" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.2", "Handing", "Operable" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Left, "2" });
            _nameValues.Rows.Add(new object[] { "Exterior Finish", "Ivory" });
        }

        /// <summary>
        /// Preset: one unit with no sub-units, whose grille settings include an upper pattern.
        /// </summary>
        private void wideSingleHungToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Single Hung" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "24" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Grille Type", "Flat" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Grille Pattern", "Colonial" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Upper Grille Pattern", "None" });
        }

        /// <summary>
        /// Preset: one unit with size and short-side values and nothing else. It leaves out the
        /// Category row that most other presets add.
        /// </summary>
        private void wideTrapazoidToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Trapazoid" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "32" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "32" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Short Side", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Facing", "Right" });
        }

        /// <summary>
        /// Preset: one unit with the same sizes as the previous preset, plus a Sizing value.
        /// </summary>
        private void wideTrapazoidToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "2 wide Trapazoid" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "32" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "32" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Short Side", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Sizing", "Grow as Needed" });
        }

        /// <summary>
        /// Preset: unit "1" with two handed sub-units, and unit "2" with no sub-units. Unit 2 is
        /// mulled Left against unit 1.
        /// </summary>
        private void wideCasement1WideHalfCircleToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Half Circle" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Right" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Left, "2" });
        }

        /// <summary>
        /// Preset: two single-wide units. Here Width lives on sub-units "1.1" and "2.1" rather than
        /// on the units, and unit 2 is mulled Right against unit 1.
        /// </summary>
        private void wideCasementSideBySideToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "23.5" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Width", "18" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Width", "18" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Right, "2" });
        }

        /// <summary>
        /// Preset: unit "1" with two sub-units and unit "2" with one. Unit 2 is mulled Left against
        /// unit 1.
        /// </summary>
        private void wideCasement1WideTopToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Awning" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Operable" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Left, "2" });
        }

        /// <summary>
        /// Preset: unit "1" with two sub-units and unit "2" with three, each sub-unit with its own
        /// Handing. Unit 2 is mulled Left against unit 1.
        /// </summary>
        private void wideCasement3WideTopToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "26" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Awning" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "3" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.2" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.3" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Operable" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.2", "Handing", "Operable" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.3", "Handing", "Operable" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Left, "2" });
        }

        /// <summary>
        /// Preset: unit "1" with three sub-units and unit "2" with two. Unit 2 is mulled Left
        /// against unit 1.
        /// </summary>
        private void wideCasement2WideTopToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "3" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Width", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Awning" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "16" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "2" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.2" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.3" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.2" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.2", "Handing", "Fixed" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.3", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Operable" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.2", "Handing", "Operable" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Left, "2" });
        }

        /// <summary>
        /// Preset: four units, where sub-units exist only under units 1 to 3. Tracing
        /// GetCurrentData, unit 2 gets Right targeting ["1"], unit 3 gets Right targeting ["2"],
        /// and unit 4 gets Left targeting ["2"].
        /// </summary>
        private void wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[0].Rows.Add(new object[] { "3" });
            _mainData.Tables[0].Rows.Add(new object[] { "4" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "4", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "4", "Type", "Half Circle" });
            _mainData.Tables[1].Rows.Add(new object[] { "4", "Height", "23.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "4", "Number Wide", "1" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "3", "3.1" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Width", "18" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Direct Set" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Width", "26" });
            _mainData.Tables[3].Rows.Add(new object[] { "3.1", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "3.1", "Width", "18" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Right, "2" });
            _mulling.Rows.Add(new object[] { "2", FENMEROMullingLocation.Right, "3" });
            _mulling.Rows.Add(new object[] { "2", FENMEROMullingLocation.Left, "4" });
            _nameValues.Rows.Add(new object[] { "Exterior Finish", "Silver" });
        }

        /// <summary>
        /// Preset: three units, one sub-unit each. Tracing the mulling rows, unit 2 gets Right
        /// targeting ["1"], and unit 3 gets two locations: Left targeting ["2"] and Right targeting
        /// ["1"].
        /// </summary>
        private void wide2WideSplitCasementToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearTables();
            _mainData.Tables[0].Rows.Add(new object[] { "1" });
            _mainData.Tables[0].Rows.Add(new object[] { "2" });
            _mainData.Tables[0].Rows.Add(new object[] { "3" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "1", "Height", "36.5" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "2", "Height", "18" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Category", "Vinyl" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Type", "Casement" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Number Wide", "1" });
            _mainData.Tables[1].Rows.Add(new object[] { "3", "Height", "18" });
            _mainData.Tables[2].Rows.Add(new object[] { "1", "1.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "2", "2.1" });
            _mainData.Tables[2].Rows.Add(new object[] { "3", "3.1" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Handing", "Left" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Handing", "Right" });
            _mainData.Tables[3].Rows.Add(new object[] { "3.1", "Handing", "Direct Set" });
            _mainData.Tables[3].Rows.Add(new object[] { "1.1", "Width", "18" });
            _mainData.Tables[3].Rows.Add(new object[] { "2.1", "Width", "18" });
            _mainData.Tables[3].Rows.Add(new object[] { "3.1", "Width", "18" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Right, "2" });
            _mulling.Rows.Add(new object[] { "2", FENMEROMullingLocation.Left, "3" });
            _mulling.Rows.Add(new object[] { "1", FENMEROMullingLocation.Right, "3" });
        }

        private void fromFileToolStripMenuItem_Click(object sender, EventArgs e)
        {

            // The using block disposes the dialog once the file has been read or the dialog was
            // cancelled.
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.AddExtension = true;
                dlg.Filter = "xml document|*.xml";
                dlg.CheckFileExists = true;
                dlg.Multiselect = false;
                dlg.Title = "Select saved name/value pair file";
                dlg.ShowDialog(this);
                if (dlg.FileName != "")
                {
                    string data = System.IO.File.ReadAllText(dlg.FileName);
                    // InitTable builds new tables and rebinds the grids, so the loaded file
                    // replaces whatever was shown instead of merging with it.
                    this.InitTable();
                    this.LoadTable(data);
                }
            }
        }

        private void fromBraberenQuoteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_obtainLineItemMaster == null)
            {
                return;
            }

            // Only Item1 is read. A null tuple or a null Item1 ends the click with no message.
            var results = _obtainLineItemMaster();
            if (results != null && results.Item1 != null)
            {
                // A line whose MyBuild has no data shows a message and leaves the current grids
                // untouched.
                if (results.Item1.MyBuild.HasData())
                {
                    // Clears the current rows first, so the quote's IDs cannot collide with rows
                    // already shown.
                    this.ClearTables();
                    // Keeps the existing DataSet and grid bindings, because ClearTables only
                    // removes rows. LoadTable then appends into the emptied tables.
                    LoadTable(results.Item1.MyBuild.MyBuildData);
                }
                else
                {
                    MessageBox.Show(this, "This line has no data to load");
                }
            }
        }
    }
}
