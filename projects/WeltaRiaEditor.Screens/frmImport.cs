/*
 * Imports CSV files into database tables that the user selects from a list. The list comes from
 * either the main connection or the parts connection, depending on m_PartsOption. The radio
 * buttons that switch this flag are wired only when a parts connection string is configured, and
 * each switch rebuilds the list. One selected table is read from a file chosen in a dialog.
 * Several tables are read from a chosen folder holding one "<table>.csv" file per table. After a
 * warning is confirmed, the Combined Parts Spreadsheet pseudo-entry goes to PartsImport with an
 * inline progress bar, and real tables go to TableImport in a status dialog.
 */
using TormeVex;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.Parts;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public class frmImport : Form
    {
        private Button butClose;
        private ProgressBar progressBar2;
        private Label labelProgressBar;
        private EditorAppObject _appObject;
        private ListBox listTables;
        private Button butImport;
        private OpenFileDialog openFileDialog1;
        private Panel panelDBOptions;
        private Label labelProgressStage;
        private RadioButton radioButtonParts;
        private RadioButton radioButtonWindows;
        /// <summary>
        /// Display text and name of the pseudo-entry; it also becomes its default file name,
        /// "Combined Parts Spreadsheet.csv".
        /// </summary>
        private const string TABLE_NAME_ALL_PARTS = "Combined Parts Spreadsheet";
        private FolderBrowserDialog folderBrowserDialog1;
        /// <summary>
        /// False selects the PPlus connection and true the parts connection; it drives
        /// GetOpenConnection and whether the pseudo-entry is listed.
        /// </summary>
        private bool m_PartsOption;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// One instance is kept for the form's lifetime so that butImport_Click can spot it in the
        /// selection by comparing against this field.
        /// </summary>
        private SQLServerSchemaTable m_CombinedPartsSpreadsheetTable = new SQLServerSchemaTable(null, TABLE_NAME_ALL_PARTS, TABLE_NAME_ALL_PARTS);

        public frmImport(EditorAppObject appObject)
        {
            InitializeComponent();
            _appObject = appObject;

            // radioButtonWindows is already checked in InitializeComponent before these handlers
            // are attached, so no reload fires during construction; frmImport_Load does the first
            // load.
            if (!string.IsNullOrEmpty(_appObject.Config.PartsConnectionString))
            {
                this.radioButtonParts.CheckedChanged += new EventHandler(radioButtonParts_CheckedChanged);
                this.radioButtonWindows.CheckedChanged += new EventHandler(radioButtonWindows_CheckedChanged);
                panelDBOptions.Visible = true;
            }

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// If the value is adjusted, all screen elements will also be refreshed.
        /// </summary>
        private void ChangeDatabaseOption(bool PartsOption)
        {
            // The flag must be set before LoadTables, because both the pseudo-entry and the
            // connection choice read it.
            m_PartsOption = PartsOption;
            LoadTables();
        }

        private void LoadTables()
        {
            // BeginUpdate and EndUpdate keep the list from repainting for every added item.
            listTables.BeginUpdate();
            listTables.ClearSelected();
            listTables.Items.Clear();
            if (m_PartsOption)
            {
                // The pseudo-entry is added first, so in parts mode it heads the list above the
                // real tables.
                listTables.Items.Add(m_CombinedPartsSpreadsheetTable);
            }

            using (SqlConnection ppConnection = GetOpenConnection())
            {
                // Parts.NFRCRatings should have been removed; it is now Shared.NFRCRatings.
                foreach (var tableName in PKToolsDataAccess.GetTablesForCurrentDatabase(ppConnection, new string[] { "NFRCRatings" }, false))
                {
                    listTables.Items.Add(tableName);
                }


            }
            listTables.EndUpdate();

        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmImport));
            this.butImport = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.labelProgressBar = new System.Windows.Forms.Label();
            this.progressBar2 = new System.Windows.Forms.ProgressBar();
            this.listTables = new System.Windows.Forms.ListBox();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.panelDBOptions = new System.Windows.Forms.Panel();
            this.radioButtonParts = new System.Windows.Forms.RadioButton();
            this.radioButtonWindows = new System.Windows.Forms.RadioButton();
            this.labelProgressStage = new System.Windows.Forms.Label();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.panelDBOptions.SuspendLayout();
            this.SuspendLayout();
            // 
            // butImport
            // 
            resources.ApplyResources(this.butImport, "butImport");
            this.butImport.Name = "butImport";
            this.butImport.Click += new System.EventHandler(this.butImport_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.butClose.Name = "butClose";
            // 
            // labelProgressBar
            // 
            resources.ApplyResources(this.labelProgressBar, "labelProgressBar");
            this.labelProgressBar.Name = "labelProgressBar";
            // 
            // progressBar2
            // 
            resources.ApplyResources(this.progressBar2, "progressBar2");
            this.progressBar2.Name = "progressBar2";
            // 
            // listTables
            // 
            resources.ApplyResources(this.listTables, "listTables");
            this.listTables.Name = "listTables";
            this.listTables.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.DefaultExt = "csv";
            resources.ApplyResources(this.openFileDialog1, "openFileDialog1");
            this.openFileDialog1.RestoreDirectory = true;
            // 
            // panelDBOptions
            // 
            resources.ApplyResources(this.panelDBOptions, "panelDBOptions");
            this.panelDBOptions.Controls.Add(this.radioButtonParts);
            this.panelDBOptions.Controls.Add(this.radioButtonWindows);
            this.panelDBOptions.Name = "panelDBOptions";
            // 
            // radioButtonParts
            // 
            resources.ApplyResources(this.radioButtonParts, "radioButtonParts");
            this.radioButtonParts.Name = "radioButtonParts";
            this.radioButtonParts.UseVisualStyleBackColor = true;
            // 
            // radioButtonWindows
            // 
            resources.ApplyResources(this.radioButtonWindows, "radioButtonWindows");
            this.radioButtonWindows.Checked = true;
            this.radioButtonWindows.Name = "radioButtonWindows";
            this.radioButtonWindows.TabStop = true;
            this.radioButtonWindows.UseVisualStyleBackColor = true;
            // 
            // labelProgressStage
            // 
            resources.ApplyResources(this.labelProgressStage, "labelProgressStage");
            this.labelProgressStage.Name = "labelProgressStage";
            // 
            // folderBrowserDialog1
            // 
            resources.ApplyResources(this.folderBrowserDialog1, "folderBrowserDialog1");
            this.folderBrowserDialog1.ShowNewFolderButton = false;
            // 
            // frmImport
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.labelProgressStage);
            this.Controls.Add(this.panelDBOptions);
            this.Controls.Add(this.butImport);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.labelProgressBar);
            this.Controls.Add(this.progressBar2);
            this.Controls.Add(this.listTables);
            this.Name = "frmImport";
            this.Load += new System.EventHandler(this.frmImport_Load);
            this.panelDBOptions.ResumeLayout(false);
            this.panelDBOptions.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private void butImport_Click(object sender, EventArgs e)
        {
            List<SQLServerSchemaTable> selectedTables = new List<SQLServerSchemaTable>();

            // The explicit loop type casts each selected item, so every list entry must be a
            // SQLServerSchemaTable or this throws.
            foreach (SQLServerSchemaTable tableName in this.listTables.SelectedItems)
            {
                selectedTables.Add(tableName);
            }
            if (selectedTables.Count == 0)
            {
                MessageBox.Show(this, "Select at least one table in the list.", this.Text);
                return;
            }
            // Check for parts-related table, which only exists when m_PartsOption is true and we're looking at the Combined Parts Spreadsheet
            bool importCombinedParts = selectedTables.Any(x => x == m_CombinedPartsSpreadsheetTable);

            // The pseudo-entry uses a different importer and must be selected alone.
            if (importCombinedParts && selectedTables.Count != 1)
            {
                MessageBox.Show(this, $"The {TABLE_NAME_ALL_PARTS} option cannot be imported at the same time as another table. Deselect the other tables.", this.Text);
                return;
            }

            var path = new List<string>();
            // For one table the file dialog is prefilled with "<table>.csv". For several tables
            // each file must exist in the chosen folder, e.g. tables A and B in folder F need
            // F\A.csv and F\B.csv. The first missing file clears every path so that nothing is
            // imported.
            if (selectedTables.Count == 1)
            {
                openFileDialog1.FileName = GetDefaultFileName(selectedTables[0].ToString());

                if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
                {
                    path.Add(openFileDialog1.FileName);
                }
            }
            else
            {
                if (folderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
                {

                    var folder = folderBrowserDialog1.SelectedPath;
                    foreach (var tableName in selectedTables)
                    {
                        var importfile = Path.Combine(folder, GetDefaultFileName(tableName.ToString()));
                        if (!File.Exists(importfile))
                        {
                            MessageBox.Show(this, $"You selected table {tableName.ToString()} for import, but the corresponding file {importfile} does not exist. No files will be imported.", this.Text);
                            path.Clear();
                            break;
                        }
                        path.Add(importfile);
                    }

                }
            }

            // Covers both a cancelled dialog (no paths) and the cleared list after a missing file.
            if (path.Count != selectedTables.Count)
            {
                return;
            }

            string message;

            if (importCombinedParts)
            {

                message = "************************************ Warning **********************************" + Environment.NewLine +
                          Environment.NewLine +
                          "1. This option is different from the normal table imports" + Environment.NewLine +
                          "2. Existing records will NOT be deleted, but may be overwritten" + Environment.NewLine +
                          "3. This will create Brand, Catalog, Product, StyleShape, and Tree records as needed" + Environment.NewLine +
                          "4. Make sure that no one else is working on the table you will be importing" + Environment.NewLine +
                          "Are you SURE you want to continue?";
            }
            else
            {
                message = "************************************ Warning **********************************" + Environment.NewLine +
                          Environment.NewLine +
                          "1. All current records in the table will be deleted" + Environment.NewLine +
                          "2. Records will not be validated; this can break your catalog if used incorrectly!" + Environment.NewLine +
                          "3. Make sure that no one else is working on the table you will be importing" + Environment.NewLine +
                          "4. The ID field must be assigned." + Environment.NewLine +
                          "5. If the column names in row 1 have changed, the import will fail" + Environment.NewLine +
                          "Are you SURE you want to continue?";

            }
            // Only an explicit Yes continues; No or closing the box aborts.
            if (MessageBox.Show(this, message, this.Text,
                                MessageBoxButtons.YesNo) != DialogResult.Yes)
            {
                return;
            }

            if (importCombinedParts)
            {
                ImportAllParts(path[0]);

            }
            else
            {
                // tableNames and path are both built in selectedTables order. File names used
                // ToString, while TableImport receives FullyQualifiedName.
                var tableNames = new List<string>();
                foreach (var tableName in selectedTables)
                {
                    tableNames.Add(tableName.FullyQualifiedName);
                }
                var workArgs = new TableImport.TableImportWorkArgs(this._appObject, m_PartsOption, tableNames, path);
                var import = new TableImport(workArgs);
                using (var form = new FormTableImportStatus(import))
                {
                    form.Icon = this.Icon;
                    form.ShowDialog(this);
                }

            }


        }

        private string GetDefaultFileName(string tableName)
        {
            // For example "Parts" becomes "Parts.csv"; the same rule names files in both the
            // single-file and folder cases.
            return tableName + ".csv";
        }

        private void UpdateProgressBar(int Completed, int Total, PartsImport.ImportProgressStage Stage)
        {
            // Completed of 0 marks the start of a stage and resets the bar to 0..Total with a step
            // of 1; every later tick advances one step, so Total 50 needs 50 more ticks to fill
            // the bar.
            if (Completed == 0)
            {
                progressBar2.Minimum = 0;
                progressBar2.Value = 0;
                progressBar2.Maximum = Total;
                progressBar2.Step = 1;
                switch (Stage)
                {
                    case PartsImport.ImportProgressStage.Storing:
                        labelProgressStage.Text = "Storing parts...";
                        break;
                    case PartsImport.ImportProgressStage.BuildingTree:
                        labelProgressStage.Text = "Building tree...";
                        break;
                    default:
                        labelProgressStage.Text = Stage.ToString() + "...";
                        break;
                }
                // Import runs on the UI thread, so the label is repainted explicitly before work
                // continues.
                labelProgressStage.Refresh();
            }
            else
            {
                progressBar2.PerformStep();
            }

        }

        /// <summary>
        /// Returns an already opened connection that the caller owns and must dispose, as every
        /// caller here does with using.
        /// </summary>
        private SqlConnection GetOpenConnection()
        {
            string connString = _appObject.Config.PPlusConnectionString;
            if (m_PartsOption)
            {
                connString = _appObject.Config.PartsConnectionString;
            }

            SqlConnection newConn = new SqlConnection(connString);
            newConn.Open();
            return newConn;
        }

        private void frmImport_Load(object sender, EventArgs e)
        {
            // Loads the main-database list to match the radio button checked by default.
            ChangeDatabaseOption(false);
        }

        private void radioButtonParts_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonParts.Checked)
            {
                ChangeDatabaseOption(true);
            }
        }

        private void radioButtonWindows_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonWindows.Checked)
            {
                ChangeDatabaseOption(false);
            }
        }

        /// <summary>
        /// Runs synchronously on the UI thread, showing the progress controls only for its
        /// duration. For an ApplicationException, any collected ErrorMessages (one per line) are
        /// preferred over the exception text. The finally block hides and resets the controls
        /// whether or not the import succeeded.
        /// </summary>
        private void ImportAllParts(String FileName)
        {

            using (var conn = GetOpenConnection())
            {

                var importer = new PartsImport(conn, false, _appObject.Config.BraberenConnectionString);

                // Add progress updates:
                importer.ProgressTick += new PartsImport.ProgressTickHandler(UpdateProgressBar);

                labelProgressStage.Text = string.Empty;
                labelProgressStage.Visible = true;
                labelProgressBar.Visible = true;


                progressBar2.Visible = true;
                try
                {
                    importer.Import(FileName);
                    // Forces the bar to full before the Finished message, whatever the last tick
                    // reached.
                    progressBar2.Value = progressBar2.Maximum;
                    MessageBox.Show(this, "Finished", this.Text);
                }
                catch (ApplicationException ex)
                {
                    string message;
                    if (importer.ErrorMessages.Count == 0)
                    {
                        message = ex.Message;
                    }
                    else
                    {
                        message = string.Empty;
                        foreach (var error in importer.ErrorMessages)
                        {
                            message += error + Environment.NewLine;
                        }
                    }

                    ZALDETIABox.Show(message, this.Text, MessageBoxButtons.OK, SystemIcons.Error, true, this);

                }
                catch (Exception ex)
                {
                    ZALDETIABox.Show(ex.Message, this.Text, MessageBoxButtons.OK, SystemIcons.Error, true, this);

                }
                finally
                {
                    progressBar2.Value = progressBar2.Minimum;
                    labelProgressStage.Visible = false;
                    labelProgressBar.Visible = false;

                    progressBar2.Visible = false;
                }
            }
        }
    }
}
