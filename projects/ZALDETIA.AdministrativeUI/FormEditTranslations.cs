/*
 * Lets a user view and edit one translation table's text for one culture in a grid and save the
 * edited rows through the remote data access layer. On load, the culture and table lists are
 * filled from configuration and the translator. LoadData then fills the grid and appends a
 * read-only check-box column that flags edited rows. The cell edit handlers keep each changed
 * cell's earlier text in its Tag, colour the cell and flag its row, and SaveData sends only
 * flagged rows. Changing table or culture, or closing, while rows are flagged first asks whether
 * to save.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;
using WeltaRia;
using TranslationTables = WeltaRia.TranslationTables;

namespace ZALDETIA.AdministrativeUI
{
	/// <summary>
	/// Form for editing the translations of the translation tables
	/// </summary>
	public class FormEditTranslations : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ComboBox cboTable;
		private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Label lblTable;
        private System.Windows.Forms.ComboBox cboCulture;
        private System.Windows.Forms.GroupBox gbxTranslations;
        private System.Windows.Forms.DataGridView dgvTranslation;
        private System.Windows.Forms.Label lblCulture;

        //these constants were added for contextual help
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        /// <summary>
        /// Help file and topic opened by this form's help provider.
        /// </summary>
        private const String HELP_FILE_NAME = "CalnoVio.chm";
        private const String HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";

        private const string LCID_COLUMN = "LCID";
        /// <summary>
        /// Name of the DataTable, inside the loaded DataSet, that holds the grid rows; SaveData
        /// clones its schema for the change table.
        /// </summary>
        private const string TRANSLATION_TABLE = "TranslationEdit";
        private const string TRANSLATION_SUFFIX = "Translations";
        /// <summary>
        /// Prefix of the read-only columns that hold each translation column's default text, such
        /// as DefaultDescription beside Description.
        /// </summary>
        private const string DEFAULT_PREFIX = "Default";
                
        /// <summary>
        /// True while Initialize binds the combo boxes, so their change handlers neither load data
        /// nor prompt during setup.
        /// </summary>
        private bool m_bLoading;
        /// <summary>
        /// Key columns of the current table. They are kept in the grid as hidden, read-only columns
        /// and passed to the load and save calls.
        /// </summary>
        private List<string> m_lKeyColumn;
        /// <summary>
        /// Cell text as it was when the current edit began; CellEndEdit compares against it to tell
        /// whether the edit changed anything.
        /// </summary>
        private string m_sOriginalCellValue;        
        /// <summary>
        /// Names of the translation columns of the current table. Each has a matching
        /// DEFAULT_PREFIX column in the loaded data.
        /// </summary>
        private List<string> m_lTranslationColumns;
        private DataGridViewCellStyle m_oStyleEdit;
        /// <summary>
        /// Check-box column that flags edited rows. It is recreated on every grid load and is
        /// always the last grid column, which SaveData relies on.
        /// </summary>
        private DataGridViewColumn m_colDirty;
        private System.Windows.Forms.Button btnClose;
        private Button btnExport;
        private Button btnImport;

        /// <summary>
        /// Culture and table of the data now in the grid, set only by LoadData. The combo handlers
        /// compare the new selection with these to detect a real change.
        /// </summary>
        private CultureInfo m_eCultureInfo;
        private TranslationTables m_eCurrentTable;
        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// DataSet returned by the last LoadTranslationData call; SaveData uses its translation
        /// table only for its schema.
        /// </summary>
        private DataSet m_dsResults;
        /// <summary>
        /// Set by SaveData when the save throws, so callers can keep the user's place instead of
        /// reloading or closing.
        /// </summary>
        private bool m_bSaveFailed;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Initializes the translations form
        /// </summary>
        /// <param name="icon">the icon of the form</param>
        /// <param name="appObject">the application object</param>
		public FormEditTranslations(System.Drawing.Icon icon, clsApplicationObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            //code added for context sensitive help
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            this.Icon = icon;

			m_oAppObject = appObject;

            //style to use when the cell is edited
            m_oStyleEdit = new DataGridViewCellStyle();
            m_oStyleEdit.BackColor = Color.LightSalmon;
		}		

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEditTranslations));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.cboTable = new System.Windows.Forms.ComboBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.lblTable = new System.Windows.Forms.Label();
            this.cboCulture = new System.Windows.Forms.ComboBox();
            this.gbxTranslations = new System.Windows.Forms.GroupBox();
            this.dgvTranslation = new System.Windows.Forms.DataGridView();
            this.lblCulture = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnExport = new System.Windows.Forms.Button();
            this.btnImport = new System.Windows.Forms.Button();
            this.gbxTranslations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTranslation)).BeginInit();
            this.SuspendLayout();
            // 
            // cboTable
            // 
            resources.ApplyResources(this.cboTable, "cboTable");
            this.cboTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTable.FormattingEnabled = true;
            this.cboTable.Name = "cboTable";
            this.cboTable.SelectedIndexChanged += new System.EventHandler(this.cboTable_SelectedIndexChanged);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblTable
            // 
            resources.ApplyResources(this.lblTable, "lblTable");
            this.lblTable.Name = "lblTable";
            // 
            // cboCulture
            // 
            resources.ApplyResources(this.cboCulture, "cboCulture");
            this.cboCulture.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCulture.FormattingEnabled = true;
            this.cboCulture.Name = "cboCulture";
            this.cboCulture.SelectedIndexChanged += new System.EventHandler(this.cboCulture_SelectedIndexChanged);
            // 
            // gbxTranslations
            // 
            resources.ApplyResources(this.gbxTranslations, "gbxTranslations");
            this.gbxTranslations.Controls.Add(this.dgvTranslation);
            this.gbxTranslations.Name = "gbxTranslations";
            this.gbxTranslations.TabStop = false;
            // 
            // dgvTranslation
            // 
            this.dgvTranslation.AllowUserToAddRows = false;
            this.dgvTranslation.AllowUserToDeleteRows = false;
            this.dgvTranslation.AllowUserToOrderColumns = true;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(225)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            this.dgvTranslation.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvTranslation.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvTranslation.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dgvTranslation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvTranslation.DefaultCellStyle = dataGridViewCellStyle2;
            resources.ApplyResources(this.dgvTranslation, "dgvTranslation");
            this.dgvTranslation.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvTranslation.MultiSelect = false;
            this.dgvTranslation.Name = "dgvTranslation";
            this.dgvTranslation.RowHeadersVisible = false;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvTranslation.RowsDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvTranslation.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvTranslation_CellBeginEdit);
            this.dgvTranslation.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTranslation_CellEndEdit);
            // 
            // lblCulture
            // 
            resources.ApplyResources(this.lblCulture, "lblCulture");
            this.lblCulture.Name = "lblCulture";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.MinimumSize = new System.Drawing.Size(75, 23);
            this.btnClose.Name = "btnClose";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnExport
            // 
            resources.ApplyResources(this.btnExport, "btnExport");
            this.btnExport.Name = "btnExport";
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // btnImport
            // 
            resources.ApplyResources(this.btnImport, "btnImport");
            this.btnImport.Name = "btnImport";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // FormEditTranslations
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.Controls.Add(this.btnImport);
            this.Controls.Add(this.btnExport);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.cboTable);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.lblTable);
            this.Controls.Add(this.cboCulture);
            this.Controls.Add(this.gbxTranslations);
            this.Controls.Add(this.lblCulture);
            this.Name = "FormEditTranslations";
            this.Load += new System.EventHandler(this.FormEditTranslations_Load);
            this.gbxTranslations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTranslation)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        #region Private Methods

        #region Initializing, Loading, and Saving Data

        /// <summary>
        /// Initializes the combo boxes and makes the correct selections
        /// </summary>
        private void Initialize()
        {            
            //Get list of supported cultures from both a string and int
            List<CultureInfo> lSupportedCI = new List<CultureInfo>();
            // An entry may be a numeric LCID or a culture name. Entries that do not give a valid
            // culture are dropped by the empty catch blocks, and duplicates by CultureInfo
            // equality are added once.
            foreach (string scultureName in m_oAppObject.AppConfig.TranslatorCultures)
            {
                int lcID;
                if (Int32.TryParse(scultureName, out lcID))
                {
                    try { CultureInfo oCI = new CultureInfo(lcID); if (!lSupportedCI.Contains(oCI)) lSupportedCI.Add(oCI); } catch { }
                }
                else
                {
                    try { CultureInfo oCI = new CultureInfo(scultureName); if (!lSupportedCI.Contains(oCI)) lSupportedCI.Add(oCI); } catch { }
                }
            }
            // Binding a non-empty list selects its first item and raises SelectedIndexChanged,
            // which m_bLoading suppresses here.
            lSupportedCI.Sort(new CultureComparer());
            cboCulture.DataSource = lSupportedCI;                

            //Get default culture from config and set in culture combobox
            CultureInfo oDefaultCI = CultureInfo.CurrentCulture;
            int ilcID;
            // The configured default is parsed the same way; if parsing fails, the current culture
            // is kept.
            if (Int32.TryParse(m_oAppObject.AppConfig.TranslatorDefaultCulture, out ilcID))
            {
                try { oDefaultCI = new CultureInfo(ilcID); } catch { }
            }
            else
            {
                try { oDefaultCI = new CultureInfo(m_oAppObject.AppConfig.TranslatorDefaultCulture); } catch { }
            }            

            // The default is used only if it is in the supported list; otherwise the first culture
            // is chosen. With an empty list nothing is selected, and the Load handler reports
            // that.
            if (cboCulture.Items.Contains(oDefaultCI))
            {
                cboCulture.SelectedItem = oDefaultCI;
            }
            else if(cboCulture.Items.Count > 0)
            {
                cboCulture.SelectedIndex = 0;
            }
            
            // The import and export handlers cast this DataSource to List<TranslationTables>, so
            // it has to stay a list of that type.
            cboTable.DataSource = Translator.GetTranslationTables();
        }

        /// <summary>
        /// Loads the data from the database
        /// </summary>
        private void LoadData()
        {
            this.Cursor = Cursors.WaitCursor;

            // These two fields record what the grid now shows. The combo handlers compare against
            // them, and SaveData uses them to target the save.
            m_eCurrentTable = (TranslationTables)cboTable.SelectedItem;
            m_eCultureInfo = (System.Globalization.CultureInfo)cboCulture.SelectedItem;
            string sTableName = m_eCurrentTable.ToString();

            m_lKeyColumn = Translator.GetKeyColumnForTranslationTable(m_eCurrentTable);
            m_lTranslationColumns = Translator.GetTranslationColumnsForTable(m_eCurrentTable);

            // Fetches the rows for this table and culture; the grid is built from the
            // TRANSLATION_TABLE table of the returned set.
            m_dsResults = m_oAppObject.RemoteDataAccessSQL.LoadTranslationData(sTableName, m_lKeyColumn, m_lTranslationColumns, m_eCultureInfo);
            
            //Set the group box title
            gbxTranslations.Text = String.Format(AdministrativeUIresources.Strings.TranslationsForTableNameInLocaleCultureInfo, sTableName, m_eCultureInfo.DisplayName);

            LoadDataGridView(m_dsResults.Tables[TRANSLATION_TABLE]);

            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Loads the data grid view with the passed in translation DataTable
        /// </summary>
        private void LoadDataGridView(DataTable dtTranslationTable)
        {
            // The grid is rebuilt from scratch on every load, so columns, styles, Tags and sort
            // state from the previous load are discarded.
            dgvTranslation.DataSource = null;
            dgvTranslation.Columns.Clear();

            // Creates one text column per data column, in the same order, so grid column j matches
            // data column j; SaveData copies values back by that position.
            foreach (DataColumn column in dtTranslationTable.Columns)
            {
                DataGridViewTextBoxColumn dgvColumn = new DataGridViewTextBoxColumn();
                dgvColumn.Name = column.ColumnName;
                dgvColumn.HeaderText = GetColumnDisplayName(column.ColumnName);
                dgvColumn.SortMode = DataGridViewColumnSortMode.Automatic;
                // MaxLength is -1 when the data column has no limit, so only a positive limit is
                // applied to input.
                if (column.MaxLength > 0)
                {
                    dgvColumn.MaxInputLength = column.MaxLength;
                }
                dgvTranslation.Columns.Add(dgvColumn);
            }

            //This is column that indicates that if a record has been edited
            m_colDirty = new DataGridViewCheckBoxColumn();
            m_colDirty.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;
            m_colDirty.HeaderText = AdministrativeUIresources.Strings.Edited;
            m_colDirty.Name = "Dirty";
            m_colDirty.ReadOnly = true;
            m_colDirty.Resizable = DataGridViewTriState.False;
            m_colDirty.SortMode = DataGridViewColumnSortMode.Automatic;
            // Added after all data columns, which makes it the last grid column; SaveData's copy
            // loop stops one short of it.
            dgvTranslation.Columns.Add(m_colDirty);

            //make the columns for entering the default read only
            foreach (string sDefaultColumns in m_lTranslationColumns)
            {
                // Lookup by name expects the loaded data to contain a DEFAULT_PREFIX column for
                // every translation column.
                dgvTranslation.Columns[DEFAULT_PREFIX + sDefaultColumns].ReadOnly = true;
            }

            //Make the key columns read only and invisible
            foreach (string sKeyColumn in m_lKeyColumn)
            {
                // Keys stay in the grid, hidden, so each row carries the values that identify it
                // when saved.
                dgvTranslation.Columns[sKeyColumn].ReadOnly = true;
                dgvTranslation.Columns[sKeyColumn].Visible = false;
            }

            //add the records to the table
            foreach (DataRow dr in dtTranslationTable.Rows)
            {
                object[] values = new object[dgvTranslation.Columns.Count];

                int i = 0;
                foreach (DataGridViewColumn dgvColumn in dgvTranslation.Columns)
                {
                    if (dgvColumn.Name != m_colDirty.Name)
                    {
                        // Values are placed in grid column order. DBNull becomes an empty string,
                        // so a missing translation in a flagged row is saved back as an empty
                        // string.
                        values[i] = dr[dgvColumn.Name] != DBNull.Value ? dr[dgvColumn.Name] : string.Empty;
                    }
                    else
                    {
                        // Every row starts unflagged.
                        values[i] = false;
                    }
                    i++;
                }

                dgvTranslation.Rows.Add(values);
            }
        }

        /// <summary>
        /// Gets the translated column name for display
        /// </summary>
        /// <param name="sCurrentColumnName"></param>
        /// <returns></returns>
        private string GetColumnDisplayName(string sCurrentColumnName)
        {
            bool bDefault = false;

            string sColumnName = sCurrentColumnName;
            // A leading DEFAULT_PREFIX is stripped and remembered, so the base name can be matched
            // against the translation columns.
            if (sColumnName.StartsWith(DEFAULT_PREFIX))
            {
                sColumnName = sColumnName.Remove(0, DEFAULT_PREFIX.Length);
                bDefault = true;
            }

            // Key columns and any other non-translation columns keep their raw names.
            if (!m_lTranslationColumns.Contains(sColumnName))
            {
                return sCurrentColumnName;
            }

            // Only DESCRIPTION is mapped to a resource string; every other translation column
            // keeps its own name.
            switch (sColumnName.ToUpper()) // Don't translate
            {
                case "DESCRIPTION": //Used in various tables
                    sColumnName = AdministrativeUIresources.Strings.CustomerPriceItems;
                    break;
            }

            // Example with translation columns [Description] and culture fr-FR: DefaultDescription
            // becomes the CustomerPriceItems text followed by the Default text in parentheses, and
            // Description becomes the same text followed by (fr-FR).
            if (bDefault)
            {
                sColumnName = string.Format("{0} ({1})", sColumnName, AdministrativeUIresources.Strings.Default);
            }
            else if (cboCulture.SelectedItem != null)
            {
                // Reads the combo box, which at load time holds the same culture that LoadData
                // just stored.
                string sColumHeaderDisplay = ((CultureInfo)cboCulture.SelectedItem).Name;
                sColumnName = string.Format("{0} ({1})", sColumnName, sColumHeaderDisplay);
            }

            return sColumnName;
        }

        /// <summary>
        /// Saves the data back to the database
        /// </summary>
        private void SaveData()
        {
            // Reset first so that an earlier failure does not block the caller's reload.
            m_bSaveFailed = false;
            try
            {
                // Clone copies only the schema, giving an empty table with the same columns in the
                // same order.
                DataTable dtChanges = m_dsResults.Tables[TRANSLATION_TABLE].Clone();

                for (int i = 0; i < dgvTranslation.Rows.Count; i++)
                {
                    DataGridViewRow row = dgvTranslation.Rows[i];

                    // Only flagged rows are copied. If none are flagged, an empty change table is
                    // still passed to SaveTranslationData.
                    if (Convert.ToBoolean(row.Cells[m_colDirty.Name].Value))
                    {
                        DataRow dr = dtChanges.NewRow();
                        
                        // Copies every column except the last (the flag) by position, including
                        // hidden keys and read-only defaults, each converted to a string.
                        for (int j = 0; j < dgvTranslation.Columns.Count - 1; j++)
                        {
                            dr[j] = Convert.ToString(row.Cells[j].Value);
                        }
                        
                        dtChanges.Rows.Add(dr);                                             
                    }
                }

                m_oAppObject.RemoteDataAccessSQL.SaveTranslationData(m_eCurrentTable.ToString(), dtChanges, m_lKeyColumn, m_lTranslationColumns, m_eCultureInfo);
            }
            catch (Exception eException)
            {
                // Errors are reported here and not rethrown; callers check m_bSaveFailed before
                // reloading.
                m_bSaveFailed = true;
                ZALDETIABox.Show(AdministrativeUIresources.Strings.ThereWasAnErrorSavingToTheDatabase + Environment.NewLine + eException.Message, AdministrativeUIresources.Strings.SaveError);
            }
        }

        /// <summary>
        /// Tests against all the rows for any EDITED data
        /// </summary>
        /// <returns></returns>
        private bool DirtyDataExists()
        {
            // Checks the flag column of every row; with no rows it returns false.
            foreach (DataGridViewRow dgvr in dgvTranslation.Rows)
            {
                if (Convert.ToBoolean(dgvr.Cells[m_colDirty.Name].Value))
                    return true;
            }

            return false;
        }
        #endregion
        #region Event Handling Methods

        //the selected index changed event on the tables combobox
        private void cboTable_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Comparing with the loaded table makes this a no-op when the code below puts the
            // selection back to m_eCurrentTable and the event fires again.
            if (!m_bLoading && m_eCurrentTable != (TranslationTables)cboTable.SelectedItem)
            {
                if (DirtyDataExists())
                {
                    //ask the user what to do if dirty data exists
                    switch (ZALDETIABox.Show(AdministrativeUIresources.Strings.DoYouWantToSaveYourCurrentChanges, AdministrativeUIresources.Strings.DirtyData, MessageBoxButtons.YesNoCancel))
                    {
                        case System.Windows.Forms.DialogResult.Yes: //save and load data
                            {
                                SaveData();
                                // After a failed save the edits stay in the grid, and the list
                                // goes back to the table they belong to.
                                if (!m_bSaveFailed)
                                    LoadData();
                                else
                                    cboTable.SelectedItem = m_eCurrentTable;
                            }
                            break;
                        // Choosing No discards the edits by loading the newly selected table.
                        case System.Windows.Forms.DialogResult.No: //just load data
                            {
                                LoadData();
                            }
                            break;
                        case System.Windows.Forms.DialogResult.Cancel: //put the combo box back
                            {
                                cboTable.SelectedItem = m_eCurrentTable;
                            }
                            break;
                    }
                }
                else
                {
                    //go on and load the data
                    LoadData();
                }
            }
        }

        //the selected indexed changed event on the culture combobox
        private void cboCulture_SelectedIndexChanged(object sender, EventArgs e)
        {
            // CultureInfo does not overload ==, so this compares references. That works because
            // both values come from the same bound list.
            if (!m_bLoading && m_eCultureInfo != (CultureInfo)cboCulture.SelectedItem)
            {
                if (DirtyDataExists())
                {
                    //ask the user what to do if dirty data exists
                    switch (ZALDETIABox.Show(AdministrativeUIresources.Strings.DoYouWantToSaveYourCurrentChanges, AdministrativeUIresources.Strings.DirtyData, MessageBoxButtons.YesNoCancel))
                    {
                        case System.Windows.Forms.DialogResult.Yes: //save and load data
                            {
                                SaveData();
                                if (!m_bSaveFailed)
                                    LoadData();
                                else
                                    cboCulture.SelectedItem = m_eCultureInfo;
                            }
                            break;
                        case System.Windows.Forms.DialogResult.No: //just load data
                            {
                                LoadData();
                            }
                            break;
                        case System.Windows.Forms.DialogResult.Cancel: //put the combo box back
                            {
                                cboCulture.SelectedItem = m_eCultureInfo;
                            }
                            break;                           
                    }
                }
                else
                {
                    //go on and load the data
                    LoadData();
                }
            }
        }

        //the click event for the close button
        private void btnClose_Click(object sender, EventArgs e)
        {
            // btnClose has DialogResult Cancel and is the form's CancelButton, so the Escape key
            // also reaches this handler. The dialog closes after this handler unless DialogResult
            // is set to None.
            if (DirtyDataExists())
            {
                //ask the user what to do if dirty data exists
                switch (ZALDETIABox.Show(AdministrativeUIresources.Strings.DoYouWantToSaveYourCurrentChangesBeforeExiting, AdministrativeUIresources.Strings.DirtyData, MessageBoxButtons.YesNoCancel))
                {
                    case System.Windows.Forms.DialogResult.Yes: //save the data
                        {
                            SaveData();
                            // Keeps the form open after a failed save so the edits stay in the
                            // grid.
                            if (m_bSaveFailed)
                                this.DialogResult = System.Windows.Forms.DialogResult.None;
                        }
                        break;
                    case System.Windows.Forms.DialogResult.No: //close without saving
                        {
                        }
                        break;
                    case System.Windows.Forms.DialogResult.Cancel: //stay on the form
                        {
                            this.DialogResult = System.Windows.Forms.DialogResult.None; //this is needed to keep the dialog open.
                        }
                        break;                   
                }
            }
        }

        //the click event of the save button
        private void btnSave_Click(object sender, EventArgs e)
        {
            // The sort is captured before saving because LoadData rebuilds the columns and drops
            // it. It is reapplied by name, since the rebuilt columns keep the same names.
            string sSortedColName = string.Empty;
            SortOrder eSortOrder = dgvTranslation.SortOrder;

            if (dgvTranslation.SortedColumn != null)
                sSortedColName = dgvTranslation.SortedColumn.Name;

            //save the data
            SaveData();
            // On failure, the grid keeps its edits and sort untouched.
            if (m_bSaveFailed)
                return;

            //reload the data
            LoadData();

            //sort by the orginal sorted column specified
            switch (eSortOrder)
            {
                // SortOrder.None, the state when no column was sorted, matches no case and skips
                // re-sorting.
                case SortOrder.Ascending:
                    if (dgvTranslation.Columns.Contains(sSortedColName))
                        dgvTranslation.Sort(dgvTranslation.Columns[sSortedColName], ListSortDirection.Ascending);
                    break;
                case SortOrder.Descending:
                    if (dgvTranslation.Columns.Contains(sSortedColName))
                        dgvTranslation.Sort(dgvTranslation.Columns[sSortedColName], ListSortDirection.Descending);
                    break;
            }
        }        

        //the begining of the edit for the cell event
        private void dgvTranslation_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // With EditOnEnter, an edit starts as soon as a cell is entered, so this runs for
            // every visited cell; a null value is recorded as an empty string.
            m_sOriginalCellValue = dgvTranslation[e.ColumnIndex, e.RowIndex].Value != null ? dgvTranslation[e.ColumnIndex, e.RowIndex].Value.ToString() : string.Empty;
        }

        //The end of the edit for the cell event
        private void dgvTranslation_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            string sCurrentCellValue = dgvTranslation[e.ColumnIndex, e.RowIndex].Value != null ? dgvTranslation[e.ColumnIndex, e.RowIndex].Value.ToString() : string.Empty;

            // CellEndEdit also fires for unchanged cells. Example: editing Bonjour to Salut stores
            // Bonjour in the Tag, colours the cell and flags the row. Editing it back to Bonjour
            // clears the Tag and style, and the row stays flagged only if another translation cell
            // still has a Tag.
            if (m_sOriginalCellValue != sCurrentCellValue)
            {
                if (dgvTranslation[e.ColumnIndex, e.RowIndex].Tag != null)
                {
                    // A further change to any other value leaves the cell tagged and the row
                    // flagged.
                    if (sCurrentCellValue == dgvTranslation[e.ColumnIndex, e.RowIndex].Tag.ToString()) //if the cell value has been changed back the the original change
                    {
                        dgvTranslation[e.ColumnIndex, e.RowIndex].Tag = null;

                        dgvTranslation[e.ColumnIndex, e.RowIndex].Style = dgvTranslation.Rows[e.RowIndex].DefaultCellStyle;

                        dgvTranslation[m_colDirty.Name, e.RowIndex].Value = false;  //reset the dirty flag

                        // The row flag is recomputed from the Tags of this row's translation
                        // columns.
                        foreach (string sColumn in m_lTranslationColumns)
                        {
                            if (dgvTranslation[sColumn, e.RowIndex].Tag != null) //found a modified cell in row, then quit
                            {
                                dgvTranslation[m_colDirty.Name, e.RowIndex].Value = true;
                                break;
                            }
                        }
                    }                    
                }
                else //not previously modified so set the tag and style
                {
                    dgvTranslation[e.ColumnIndex, e.RowIndex].Tag = m_sOriginalCellValue;

                    dgvTranslation[e.ColumnIndex, e.RowIndex].Style = m_oStyleEdit;

                    dgvTranslation[m_colDirty.Name, e.RowIndex].Value = true;  //set the dirty flag
                }
            }            
        }

        private void btnImport_Click(object sender, EventArgs e)
        {
            // The same dialog is used for export; only the boolean argument differs, and it is
            // true here. It receives the bound table and culture lists.
            FormTranslationsImportExport frmImport = new FormTranslationsImportExport((List<TranslationTables>)cboTable.DataSource, (List<CultureInfo>)cboCulture.DataSource, true, this.Icon, m_oAppObject);
            frmImport.ShowDialog();
            frmImport.Dispose();
            // Reloads so imported data appears, which replaces any unsaved grid edits; skipped
            // when either list has no selection.
            if (cboCulture.SelectedItem != null && cboTable.SelectedItem != null)
                LoadData();
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            FormTranslationsImportExport frmExport = new FormTranslationsImportExport((List<TranslationTables>)cboTable.DataSource, (List<CultureInfo>)cboCulture.DataSource, false, this.Icon, m_oAppObject);
            frmExport.ShowDialog();
            // No reload follows an export.
            frmExport.Dispose();
        }

        // the FormLoad event for this form
        private void FormEditTranslations_Load(object sender, EventArgs e)
        {
            // m_bLoading brackets Initialize so the change events raised during binding and
            // selection do not load data; one explicit LoadData follows.
            m_bLoading = true;

            Initialize();            

            m_bLoading = false;

            // With no culture or no table available, the grid stays empty and saving is disabled.
            if(cboCulture.SelectedItem == null || cboTable.SelectedItem == null)
            {
                ZALDETIABox.Show(AdministrativeUIresources.Strings.TheAreCurrentlyNoLocalesAvailableForTranslation, AdministrativeUIresources.Strings.InvalidCriteria);
                btnSave.Enabled = false;
                return;
            }

            //go get the data
            LoadData();
        }
        #endregion

        #endregion                     
    }
}
