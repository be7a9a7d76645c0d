/*
 * Runs a mass-maintenance form that edits one shared DataSet through a set of tab controls. The
 * DataSet is loaded from TrackPointMaintenanceDataAccess. Pending edits can be parked locally and
 * restored on the next start. They are stored as a DiffGram of the dataset's changes plus five
 * change-list XML files, one each for item masters, item locations, vendor part locations, units
 * of measure and standard costing. Export validates every editable control, saves the dataset to
 * the database, optionally rebuilds the part tree in its own transaction, and then writes
 * inventory history from the change lists. m_dsTrackPoint, the two path fields and the controls'
 * ChangeList objects are the state that save, restore, revert and export all share. The
 * constructor must set m_oConfig before InitData runs.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Xml;

using ZALDETIA.Errorhandler;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.TerminalServer;

namespace TrackPointMaintenance
{
    /// <summary>
    /// This is the Main page for the TrackPoint Maintenance application
    /// </summary>
    public class FormMaintenanceMain : Form
    {
        /// <summary>
        /// Created and wired in the constructor. SetHelpKeyword and SetHelpNavigator attach the
        /// topic below to the form itself, so help opens straight at that page.
        /// </summary>
        private HelpProvider hpHelpProvider = null;

        #region Constants

        /// <summary>
        /// Help file given to HelpProvider.HelpNamespace. It has no directory, so it is looked up
        /// as a relative path.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        /// <summary>
        /// Topic path inside the help file. It is used with HelpNavigator.Topic, so it must match a
        /// page stored in the compiled help file.
        /// </summary>
        private const string HELP_FILE_TOPIC = "CalnoVio/Inventory_Manager/TrackPoint_Mass_Maintenance.htm";

        #endregion Constants

        #region Class Data

        // Scheduler Configuration
        private ZALDETIA.SchedulerNET.SchedulerConfiguration m_oConfig = null;

        // XML file names
        private const string m_sItemMastersFileName = @"\Items.xml";
        /// <summary>
        /// Like the item masters name above, each change-list name starts with a backslash because
        /// it is appended straight onto m_sPath. SaveFile writes these files only when the dataset
        /// has changes. InitData reads them back only when the DiffGram file also exists.
        /// </summary>
        private const string m_sItemLocationsFileName = @"\ItemLocations.xml";
        /// <summary>
        /// Holds the vendor part locations change list. It is saved and restored alongside the
        /// other four.
        /// </summary>
        private const string m_sVendorPartLocationsFileName = @"\VendorPartLocations.xml";
        /// <summary>
        /// Holds the units of measure change list.
        /// </summary>
        private const string m_sUnitsOfMeasureFileName = @"\UnitsOfMeasure.xml";
        /// <summary>
        /// Holds the standard costing change list. It is the last file in both the save and restore
        /// sequences.
        /// </summary>
        private const string m_sStandardCostsFileName = @"\StandardCosting.xml";
        /// <summary>
        /// Full path of the DiffGram file, which is the directory plus \MassMaintenance.xml.
        /// Whether this file exists decides if saved edits are restored at startup and if Revert
        /// does anything.
        /// </summary>
        private string m_sXMLFilePath = "";
        /// <summary>
        /// Directory only, with no trailing separator. It is the shared prefix for the five
        /// change-list files.
        /// </summary>
        private string m_sPath = "";

        // logged in user
        private clsUser m_oUser = null;

        // data store for this page
        private DataSet m_dsTrackPoint = null;

        // Data Access for mass maintenance
        private TrackPointMaintenanceDataAccess m_oDataAccess = null;

        // Error form
        private FormViewErrors m_frmViewErrors = null;

        #endregion Class Data

        #region Designer Controls

        /// <summary>
        /// Container for non-visual components such as the tab image list. Dispose releases it only
        /// when disposing is true.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ToolStripContainer tsContainerMain;
        private System.Windows.Forms.MenuStrip msMain;
        private System.Windows.Forms.ToolStripMenuItem tsmnuFile;
        private System.Windows.Forms.ToolStripMenuItem tsmnuExport;
        private System.Windows.Forms.ToolStripMenuItem tsmnuSaveToFile;
        private System.Windows.Forms.TabControl tabMain;
        private System.Windows.Forms.TabPage tpItemMasters;
        private System.Windows.Forms.TabPage tpBranches;
        private System.Windows.Forms.ImageList ilTabImages;
        private System.Windows.Forms.TabPage tpVendors;
        private ItemMastersControl itemMastersControl1;
        private System.Windows.Forms.TabPage tpParentBranches;
        private System.Windows.Forms.TabPage tpItemGroups;
        private ParentBranchesControl parentBranchesControl1;
        private BranchesControl branchesControl1;
        private VendorControl vendorControl1;
        private ItemGroupsControl itemGroupsControl1;
        private System.Windows.Forms.ToolStrip tsMain;
        private System.Windows.Forms.ToolStripButton tsbtnSave;
        private System.Windows.Forms.ToolStripButton tsbtnExport;
        private System.Windows.Forms.ToolStripButton tsbtnRevertSavedChanges;
        private System.Windows.Forms.ToolStripMenuItem tsmnuRevertSavedChanges;
        private System.Windows.Forms.TabPage tpItemLocations;
        private System.Windows.Forms.ToolStripContainer tsContainerBottom;
        private ItemLocationsControl itemLocationsControl1;
        private System.Windows.Forms.TabPage tpVendorParts;
        private VendorPartLocationsControl vendorPartLocationsControl1;
        private System.Windows.Forms.TabPage tpUnitsOfMeasure;
        private UnitsOfMeasureControl unitsOfMeasureControl1;
        private System.Windows.Forms.TabPage tpStandardCosting;
        private StandardCostingControl standardCostingControl1;
        private System.Windows.Forms.TabPage tpPartTreeInfo;
        /// <summary>
        /// Bound only when the data access reports a part-tree connection; otherwise
        /// InitializeControls never initializes it.
        /// </summary>
        private ParadigmPlusPartsControl paradigmPlusPartsControl1;

        #endregion Designer Controls

        #region Constructors

        /// <summary>
        /// Constructor - sets up the form controls
        /// </summary>
        /// <param name="oConfig">Scheduler configuration to connect to TrackPoint and get data</param>
        /// <param name="AppIcon">Application icon</param>
        /// <param name="currentUser">The current logged in user</param>
        /// <param name="UserHasParadigmPlusPartsAccess">True if the user has access to see part tree info</param>
        /// <param name="oAppConfig">Application configuration settings</param>
        public FormMaintenanceMain(ZALDETIA.SchedulerNET.SchedulerConfiguration oConfig, Icon AppIcon, 
            clsUser currentUser, bool UserHasParadigmPlusPartsAccess, clsApplicationConfiguration oAppConfig)
        {
            // Initializes all visual components on this form
            InitializeComponent();

            // Gives this form help support
            hpHelpProvider = new HelpProvider();
            // Turns on the caption help button. Together with SetShowHelp, both F1 and that button
            // open the topic below.
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // Must be assigned before InitData, which builds the data access from m_oConfig and
            // reads the file-location settings from it.
            m_oConfig = oConfig;
            this.Icon = AppIcon;       

            // Populate the data with the data access class
            InitData(currentUser, UserHasParadigmPlusPartsAccess, oAppConfig);

            // Set only after InitData, which uses the currentUser argument directly. ExportData
            // later reads this field for the history data access.
            m_oUser = currentUser;
        }

        #endregion Constructors

        #region Initialization      

        /// <summary>
        /// Initializes data for calnovio data
        /// </summary>
        /// <param name="currentUser">The current logged in user</param>
        /// <param name="UserHasParadigmPlusPartsAccess">True if the user has access to see part tree info</param>
        /// <param name="oAppConfig">Application configuration settings</param>
        private void InitData(ZALDETIA.User.clsUser currentUser, bool UserHasParadigmPlusPartsAccess, clsApplicationConfiguration oAppConfig)
        {
            // Constructed outside the try block. If this constructor throws, the exception leaves
            // the form's constructor instead of reaching the error dialog below.
            m_oDataAccess = new TrackPointMaintenanceDataAccess(m_oConfig, currentUser, UserHasParadigmPlusPartsAccess);
            try
            {
                // The directory is chosen in order: a configured location wins. Otherwise the
                // terminal server directory is used when the shared-folder flag is on and this is
                // a terminal session. Otherwise the process working directory is used. For
                // example, an empty setting, the flag on and a terminal session gives
                // TerminalServerDatabaseDirectory.
                if (m_oConfig.TrackPointMassMaintenanceFileLocation.Length > 0)
                {
                    m_sXMLFilePath = m_oConfig.TrackPointMassMaintenanceFileLocation;
                }
                else
                {
                    // Both conditions must hold. With the flag on but a local session, the working
                    // directory is used.
                    if ((m_oConfig.SharedAppFolderForTerminalServices) && (TerminalServer.IsTerminalSession()))
                    {
                        m_sXMLFilePath = oAppConfig.TerminalServerDatabaseDirectory;
                    }
                    else
                    {
                        // This is the process's current working directory, so it depends on how
                        // the application was started.
                        m_sXMLFilePath = Environment.CurrentDirectory;
                    }
                }

                // Copied before the file name is appended. For example, with a location of C:\Data
                // the DiffGram path becomes C:\Data\MassMaintenance.xml and the item masters list
                // becomes C:\Data\Items.xml.
                m_sPath = m_sXMLFilePath;
                m_sXMLFilePath += @"\MassMaintenance.xml";

                // Supplies the schema and the current database rows. Any saved DiffGram is layered
                // on top of this instance.
                this.m_dsTrackPoint = m_oDataAccess.GetTrackPointSchemaAndDataSources();

                // Binds the controls to this same DataSet instance before the DiffGram is read.
                // Restored edits then land in rows the grids already show.
                InitializeControls(false);

                // check for temp change file, if it exists, load it up
                if (File.Exists(m_sXMLFilePath))
                {
                    // DiffGram mode applies the saved original and current row versions onto the
                    // loaded rows, so restored edits count as pending changes and HasChanges
                    // returns true. The schema must match for rows to line up.
                    this.m_dsTrackPoint.ReadXml(m_sXMLFilePath, XmlReadMode.DiffGram);
                       
                     // Item Master change list
                    XmlDocument doc = new XmlDocument();

                    // Change lists are read only inside this branch, and each file is optional on
                    // its own. A missing file leaves that control's list as set by
                    // InitializeControls.
                    if (File.Exists(m_sPath + m_sItemMastersFileName))
                    {
                        doc.Load(m_sPath + m_sItemMastersFileName);
                        // A fresh XmlDocument follows each load so the next file is not read into
                        // a document that already holds content.
                        itemMastersControl1.ChangeList.LoadXml(doc);

                        // clear the document for the next 
                        doc = new XmlDocument();
                    }

                    // ItemLocations change list
                    if (File.Exists(m_sPath + m_sItemLocationsFileName))
                    {
                        // Same pattern for the item locations control's change list.
                        doc.Load(m_sPath + m_sItemLocationsFileName);
                        itemLocationsControl1.ChangeList.LoadXml(doc);

                        // clear the document for the next 
                        doc = new XmlDocument();
                    }

                    // VendorPartLocations change list
                    if (File.Exists(m_sPath + m_sVendorPartLocationsFileName))
                    {
                        // Same pattern for the vendor part locations change list.
                        doc.Load(m_sPath + m_sVendorPartLocationsFileName);
                        vendorPartLocationsControl1.ChangeList.LoadXml(doc);

                        // clear the document for the next 
                        doc = new XmlDocument();
                    }

                    // UnitsOfMeasure change list
                    if (File.Exists(m_sPath + m_sUnitsOfMeasureFileName))
                    {
                        // Same pattern for the units of measure change list.
                        doc.Load(m_sPath + m_sUnitsOfMeasureFileName);
                        unitsOfMeasureControl1.ChangeList.LoadXml(doc);

                        // clear the document for the next 
                        doc = new XmlDocument();
                    }

                    // StandardCosting change list
                    if (File.Exists(m_sPath + m_sStandardCostsFileName))
                    {
                        // Last file in the sequence, so the document is not replaced afterwards.
                        doc.Load(m_sPath + m_sStandardCostsFileName);
                        standardCostingControl1.ChangeList.LoadXml(doc);
                    }
                }
                else
                {
                    // With no DiffGram file there is nothing to revert, so both revert commands
                    // start disabled.
                    SetRevertSavedChangesEnabled(false);
                }

                // Subscribed only after everything above succeeds, so an exception earlier in the
                // try leaves this unwired. Dispose removes this handler.
                branchesControl1.AddItemLocations += new AddItemLocationsHandler(branchesControl1_AddItemLocations);
            }
            catch (Exception e)
            {
                // Any failure while resolving paths, loading the schema or restoring files is
                // shown in the error dialog. The constructor then finishes with whatever state was
                // reached.
                ErrorHandler es = new ErrorHandler(e);
                es.ShowDialog();
                es.Dispose();
            }
        }

        /// <summary>
        /// Processes the items to populate the grids
        /// </summary>
        /// <param name="RefreshData">True to load fresh data, false to use current dataset</param>
        private void InitializeControls(bool RefreshData)
        {
            // The refresh path is used after a revert and after an export. The false path only
            // binds the dataset that is already loaded.
            if (RefreshData)
            {
                // Relations are removed first. Child tables are then emptied ahead of the tables
                // they refer to, for example ItemLocations before ItemMasters.
                m_dsTrackPoint.Relations.Clear();
                m_dsTrackPoint.Tables["ItemMasterStandardCosting"].Rows.Clear();
                m_dsTrackPoint.Tables["UnitsOfMeasure"].Rows.Clear();
                m_dsTrackPoint.Tables["VendorPartLocations"].Rows.Clear();
                m_dsTrackPoint.Tables["ItemLocations"].Rows.Clear();
                m_dsTrackPoint.Tables["BranchSubLocations"].Rows.Clear();
                m_dsTrackPoint.Tables["Branches"].Rows.Clear();
                m_dsTrackPoint.Tables["ParentBranches"].Rows.Clear();
                // The part-tree table is present only when that connection exists, so it is
                // cleared only then.
                if (m_oDataAccess.HasParadigmPlusPartsConnection)
                {
                    m_dsTrackPoint.Tables["ParadigmPlusParts_Parts"].Rows.Clear();
                }
                m_dsTrackPoint.Tables["ItemMasters"].Rows.Clear();
                m_dsTrackPoint.Tables["ItemTypes"].Rows.Clear();
                m_dsTrackPoint.Tables["ItemGroups"].Rows.Clear();
                m_dsTrackPoint.Tables["VendorPartLocations"].Rows.Clear();
                m_dsTrackPoint.Tables["Vendors"].Rows.Clear();

                // Replaces the field with a new DataSet, so every control is re-initialized below
                // against the new instance. Any earlier reference to the old dataset no longer
                // tracks the form's data.
                m_dsTrackPoint = m_oDataAccess.GetTrackPointSchemaAndDataSources();                
            }

            // Every control receives the same DataSet, so edits made on one tab appear in the
            // shared tables the others read.
            this.itemMastersControl1.Initialize(m_dsTrackPoint, m_oDataAccess, this.Icon);
            this.parentBranchesControl1.Initialize(m_dsTrackPoint, m_oConfig, Icon);
            this.branchesControl1.Initialize(m_dsTrackPoint, Icon);
            this.vendorControl1.Initialize(m_dsTrackPoint, m_oDataAccess, Icon);
            this.itemGroupsControl1.Initialize(m_dsTrackPoint, m_oDataAccess, Icon);
                        
            // One BindingSource over an ItemMasters view is handed to all the detail controls
            // below, so they share a single current position.
            BindingSource bs = new BindingSource();
            bs.DataSource = new DataView(m_dsTrackPoint.Tables["ItemMasters"]);

            // Receives the scheduler configuration from the data access, unlike the other detail
            // controls.
            itemLocationsControl1.Initialize(m_dsTrackPoint, bs, false, m_oDataAccess.SchedulerConfiguration);
            vendorPartLocationsControl1.Initialize(m_dsTrackPoint, bs, false);
            unitsOfMeasureControl1.Initialize(m_dsTrackPoint, bs, m_oDataAccess, false);
            standardCostingControl1.Initialize(m_dsTrackPoint, bs, false);
            // Guarded the same way as the clearing above. Without the connection the part tree
            // control stays uninitialized.
            if (m_oDataAccess.HasParadigmPlusPartsConnection)
            {
                paradigmPlusPartsControl1.Initialize(m_dsTrackPoint, bs, m_oDataAccess, false);
            }
        }

        /// <summary>
        /// Sets the Revert Saved Changes In Enabled
        /// </summary>
        /// <param name="enabled">True to enable</param>
        private void SetRevertSavedChangesEnabled(bool enabled)
        {
            // The toolbar button and the File menu item are always set together, so they stay in
            // step.
            tsbtnRevertSavedChanges.Enabled = enabled;
            tsmnuRevertSavedChanges.Enabled = enabled;
        }

        #endregion Initialization

        #region Control Events

        #region Form Events

        /// <summary>
        /// Form closing event, ask if they want to save changes, if so, go ahead and save them.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormMaintenanceMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The field is null if InitData failed before the dataset was assigned. In that case
            // the form closes with no prompt.
            if (m_dsTrackPoint != null)
            {
                // Rows restored from the DiffGram also count as changes, so the prompt appears
                // even if nothing was edited in this session.
                if (m_dsTrackPoint.HasChanges())
                {
                    DialogResult result = MessageBox.Show("There are changes that have not been saved. Would you like to save before closing?", "Maintenance",
                        MessageBoxButtons.YesNoCancel);

                    // Yes saves to the local file, not the database, and then lets the close
                    // continue. No closes and drops the unsaved edits.
                    if (result == DialogResult.Yes)
                    {
                        SaveFile();
                    }
                    else if (result == DialogResult.Cancel)
                    {
                        // Cancelling the event keeps the form open with its edits intact.
                        e.Cancel = true;
                    }
                }
            }
        }

        #region File Menu

        /// <summary>
        /// The menu item and the toolbar button both call SaveFile, so the two paths behave the
        /// same.
        /// </summary>
        private void tsmnuSaveToFile_Click(object sender, EventArgs e)
        {
            SaveFile();          
        }

        /// <summary>
        /// Also reachable through the error form's retry event, which is wired to ExportData.
        /// </summary>
        private void tsmnuExport_Click(object sender, EventArgs e)
        {
            ExportData();
        }

        #endregion File Menu

        #endregion Menu

        #region ToolStrip

        /// <summary>
        /// Toolbar counterpart of the Save to File menu item.
        /// </summary>
        private void tsbtnSave_Click(object sender, EventArgs e)
        {
            SaveFile();
        }

        /// <summary>
        /// Toolbar counterpart of the Export to Database menu item.
        /// </summary>
        private void tsbtnExport_Click(object sender, EventArgs e)
        {
            ExportData();
        }

        #region Revert Saved Changes

        /// <summary>
        /// Shared by the toolbar button and the menu item. It deletes the local save files and
        /// reloads everything from the database.
        /// </summary>
        private void RevertSavedChanges(object sender, EventArgs e)
        {
            // Does nothing unless the DiffGram file exists, even if change-list files are still
            // present.
            FileInfo fi=new FileInfo(m_sXMLFilePath);
            if (fi.Exists)
            {

                // Shows the DiffGram's last write time so the user can see which save will be
                // discarded.
                if (MessageBox.Show("Are you sure you want to revert your local saved changes " + Environment.NewLine + "from " + fi.LastWriteTime.ToString() + "?",
                    this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    try
                    {
                        // The DiffGram is deleted first. Each change-list file is deleted, and its
                        // in-memory list cleared, only if that file exists.
                        File.Delete(m_sXMLFilePath);
                        // Any exception from these deletions is caught and ignored, and the reload
                        // below still runs.
                        if (File.Exists(m_sPath + m_sItemMastersFileName))
                        {
                            File.Delete(m_sPath + m_sItemMastersFileName);
                            this.itemMastersControl1.ChangeList.Changes.Clear();
                        }
                        if (File.Exists(m_sPath + m_sItemLocationsFileName))
                        {
                            File.Delete(m_sPath + m_sItemLocationsFileName);
                            this.itemLocationsControl1.ChangeList.Changes.Clear();
                        }
                        if (File.Exists(m_sPath + m_sVendorPartLocationsFileName))
                        {
                            File.Delete(m_sPath + m_sVendorPartLocationsFileName);
                            this.vendorPartLocationsControl1.ChangeList.Changes.Clear();
                        }
                        if (File.Exists(m_sPath + m_sUnitsOfMeasureFileName))
                        {
                            File.Delete(m_sPath + m_sUnitsOfMeasureFileName);
                            this.unitsOfMeasureControl1.ChangeList.Changes.Clear();
                        }
                        if (File.Exists(m_sPath + m_sStandardCostsFileName))
                        {
                            File.Delete(m_sPath + m_sStandardCostsFileName);
                            this.standardCostingControl1.ChangeList.Changes.Clear();
                        }
                    }
                    catch { }

                    // Rebuilds the dataset from the database, which throws away in-memory edits as
                    // well as the saved ones.
                    InitializeControls(true);
                    // The files are gone, so there is nothing left to revert.
                    SetRevertSavedChangesEnabled(false);
                }            
            }
        }

        #endregion Revert Saved Changes

        #endregion ToolStrip

        #region Events with Child Controls

        /// <summary>
        /// Handle the View Export Error From being closed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ViewExportErrors_FormClosed(object sender, FormClosedEventArgs e)
        {
            // The null check allows this handler to run more than once without repeating the
            // cleanup.
            if (m_frmViewErrors != null)
            {
                // Detaching both handlers before Dispose releases the error form. Setting the
                // field to null makes the next failed export create a new one.
                m_frmViewErrors.FormClosed -= new FormClosedEventHandler(ViewExportErrors_FormClosed);
                m_frmViewErrors.RetryExportToDatabase -= new RetryDatabaseExport(ExportData);
                m_frmViewErrors.Dispose();
                m_frmViewErrors = null;
            }
        }

        /// <summary>
        /// Raised by the branches control. It forwards the selected branch IDs so new item
        /// locations are added to the selected item masters.
        /// </summary>
        private void branchesControl1_AddItemLocations(object sender, AddItemLocationsEventArgs e)
        {
            // A null or empty ID list is ignored, so the item masters control is never called with
            // no branches.
            if ((e.BranchIDs != null) && (e.BranchIDs.Count > 0))
            {
                itemMastersControl1.AddNewItemLocationsToSelectedItemMasters(e.BranchIDs);
            }
        }

        #endregion

        #region Other Events

        /// <summary>
        /// Switching to one of these tabs re-applies that control's filters, so its view reflects
        /// edits made on other tabs. Any other tab needs no refresh.
        /// </summary>
        private void tabMain_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (tabMain.SelectedTab != null)
            {
                // The item locations control is checked for null before its filters are applied.
                if (tabMain.SelectedTab == this.tpItemLocations)
                {
                    if (itemLocationsControl1 != null)
                    {
                        itemLocationsControl1.ApplyCurrentFilters();
                    }
                }
                else if (tabMain.SelectedTab == tpUnitsOfMeasure)
                {
                    if (unitsOfMeasureControl1 != null)
                    {
                        unitsOfMeasureControl1.SetUnitsOfMeasureFilters();
                    }
                }
                else if (tabMain.SelectedTab == tpStandardCosting)
                {
                    if (standardCostingControl1 != null)
                    {
                        standardCostingControl1.SetStandardCostingFilters();
                    }
                }
                else if (tabMain.SelectedTab == tpVendorParts)
                {
                    if (vendorPartLocationsControl1 != null)
                    {
                        vendorPartLocationsControl1.SetVendorPartLocationFilters();
                    }
                }
                else if (tabMain.SelectedTab == tpPartTreeInfo)
                {
                    if (paradigmPlusPartsControl1 != null)
                    {
                        paradigmPlusPartsControl1.SetParadigmPlusPartsFilters();
                    }
                }
            }
        }

        #endregion

        #endregion Control Events

        #region Private Methods

        #region Saving/Exporting

        #region Save File

        /// <summary>
        /// Saves changes to local file
        /// </summary>
        private void SaveFile()
        {
            // delete the old file here
            if (File.Exists(m_sXMLFilePath))
            {
                // The old DiffGram is always deleted. If there are no pending changes below, no
                // new one is written and Revert is disabled, so saving with nothing pending
                // discards the previous local save. The change-list files are left alone here.
                File.Delete(m_sXMLFilePath);
            }

            // call to commit any changes from active cells
            itemMastersControl1.CommitCurrentChanges();
            // Pushes any in-progress cell edits into the dataset so HasChanges and GetChanges
            // below see them.
            vendorPartLocationsControl1.CommitCurrentChanges();
            branchesControl1.CommitCurrentChanges();
            parentBranchesControl1.CommitCurrentChanges();
            vendorControl1.CommitCurrentChanges();
            itemGroupsControl1.CommitCurrentChanges();

            // Only pending row changes are saved. An unchanged dataset produces no files.
            if (m_dsTrackPoint.HasChanges())
            {
                // set a wait cursor
                this.Cursor = Cursors.WaitCursor;

                // check to see if the file exists first, if not, create it
                if (!File.Exists(m_sXMLFilePath))
                {
                    // Creates an empty file and releases the handle at once, so WriteXml can open
                    // it next.
                    FileStream fs = File.Create(m_sXMLFilePath);
                    fs.Flush();
                    fs.Close();
                }

                // create a new dataset and copy the changes from the current dataset to 
                // the one we just created (this way we can just save that data)
                this.m_dsTrackPoint.GetChanges().WriteXml(m_sXMLFilePath, XmlWriteMode.DiffGram);

                // GetChanges copies only the added, modified and deleted rows, so the DiffGram
                // just written holds pending edits only. InitData later reads it back over fresh
                // database rows.
                MessageBox.Show("Changes (rows highlighted in blue) saved to the temporary file.", "TrackPoint Maintenance");

                // change list to save
                string s = itemMastersControl1.ChangeList.GetXml();
                // Each change list's XML text is parsed and then saved. Text that is not
                // well-formed makes LoadXml throw before the file is written.
                XmlDocument xml = new XmlDocument();
                xml.LoadXml(s);
                xml.Save(m_sPath + m_sItemMastersFileName);
                
                // Same round trip for item locations.
                s = itemLocationsControl1.ChangeList.GetXml();
                xml = new XmlDocument();
                xml.LoadXml(s);
                xml.Save(m_sPath + m_sItemLocationsFileName);

                // Same round trip for vendor part locations.
                s = vendorPartLocationsControl1.ChangeList.GetXml();
                xml = new XmlDocument();
                xml.LoadXml(s);
                xml.Save(m_sPath + m_sVendorPartLocationsFileName);

                // Same round trip for units of measure.
                s = unitsOfMeasureControl1.ChangeList.GetXml();
                xml = new XmlDocument();
                xml.LoadXml(s);
                xml.Save(m_sPath + m_sUnitsOfMeasureFileName);

                // Last of the five change lists, matching the restore order in InitData.
                s = standardCostingControl1.ChangeList.GetXml();
                xml = new XmlDocument();
                xml.LoadXml(s);
                xml.Save(m_sPath + m_sStandardCostsFileName);                   

                // The cursor is restored only on this branch. The else branch never set the wait
                // cursor.
                this.Cursor = Cursors.Default;
                // A DiffGram now exists, so revert becomes available.
                SetRevertSavedChangesEnabled(true);
            }
            else
            {
                // No file was written, and the old one was deleted above.
                SetRevertSavedChangesEnabled(false);
            }

        }

        #endregion Save File

        #region Export Data

        /// <summary>
        /// Saves the inventory reasons in the given changelist
        /// </summary>
        /// <param name="changes">The changelist containing changes</param>
        /// <param name="oDA">The data access class</param>
        private void SaveHistory(InventoryChangeList changes, BaseDataAccess oDA)
        {
            // Keys are expected to be numeric part IDs in string form. For example, "1234" is
            // written to history, while "0", "-5" or a non-numeric key is skipped.
            foreach (string sKey in changes.Changes.Keys)
            {
                int nPartID = 0;

                // TryParse leaves nPartID at 0 on failure, so the > 0 test also rejects unparsable
                // keys.
                if ((int.TryParse(sKey, out nPartID)) && (nPartID > 0))
                {
                    // save it to items history
                    oDA.SaveInventoryTransactionReason(nPartID, changes.Changes[sKey].GetListOfChanges());
                }
            }
        }

        /// <summary>
        /// Exports data for all items
        /// </summary>
        private void ExportData()
        {
            // set a wait cursor
            Cursor = Cursors.WaitCursor;

            // All six validations run even after one fails, so every error table is filled before
            // the error form is shown.
            bool bContinueExport = true;
            DataTable dtItemMasterErrors = null;
            DataTable dtParentBranchErrors = null;
            DataTable dtBranchErrors = null;
            DataTable dtVendorErrors = null;
            DataTable dtItemGroupErrors = null;
            DataTable dtVendorPartErrors = null;

            // stop edit on anything new so we can validate everything and continue
            // anything new that fails validation

            // ItemMasters
            if (!ValidateItemMasters(out dtItemMasterErrors))
            {
                // Only the flag is changed here. The remaining validations still run.
                bContinueExport = false;                    
            }

            // ParentBranches
            if (!ValidateParentBranches(out dtParentBranchErrors))
            {
                bContinueExport = false;
            }

            // Branches
            if (!ValidateBranches(out dtBranchErrors))
            {
                bContinueExport = false;
            }

            // Vendors
            if (!ValidateVendors(out dtVendorErrors))
            {
                bContinueExport = false;
            }

            // Item Groups
            if (!ValidateItemGroups(out dtItemGroupErrors))
            {
                bContinueExport = false;
            }

            // VendorPartLocations
            if (!ValidateVendorParts(out dtVendorPartErrors))
            {
                bContinueExport = false;
            }

            // Export runs only if every validator passed. Otherwise the collected error tables are
            // shown instead.
            if (bContinueExport)
            {
                // refresh the dataset to fill the rows with new data
                // The rebind starts each control on a new change list, so the edits' lists are
                // kept across it for the history written after the save.
                InventoryChangeList[] changes = { itemMastersControl1.ChangeList, itemLocationsControl1.ChangeList,
                    vendorPartLocationsControl1.ChangeList, unitsOfMeasureControl1.ChangeList, standardCostingControl1.ChangeList };
                // If re-binding fails, the cursor is reset and the export stops with no message.
                try
                {
                    InitializeControls(false);
                }
                catch (Exception)
                {
                    Cursor = Cursors.Default;
                    return;
                }
                // Reattached by index, so this order must match the array built above.
                itemMastersControl1.ChangeList = changes[0];
                itemLocationsControl1.ChangeList = changes[1];
                vendorPartLocationsControl1.ChangeList = changes[2];
                unitsOfMeasureControl1.ChangeList = changes[3];
                standardCostingControl1.ChangeList = changes[4];

                try
                {
                    // SaveTrackPoint sets this by reference to ask for a part tree rebuild.
                    bool rebuildPartTree = false;

                    // Export ALL data        
                    m_oDataAccess.SaveTrackPoint(m_dsTrackPoint, ref rebuildPartTree);

                    // Once the changes are saved to the database, delete the changes file
                    SaveFile();

                    // The rebuild prompt appears only when the save asked for it. Answering No
                    // skips the rebuild but still writes history.
                    if (rebuildPartTree &&
                        DialogResult.Yes ==
                        MessageBox.Show("The tree needs to be rebuilt before some of your changes take affect. Rebuild the tree now?",
                        "Edit Parts", MessageBoxButtons.YesNo))
                    {
                        // The using block closes the connection whether the rebuild commits or
                        // throws.
                        using (SqlConnection cnn = new SqlConnection(
                            m_oDataAccess.SchedulerConfiguration.ParadigmPlusPartsConnectionString))
                        {
                            cnn.Open();
                            // Runs the whole rebuild inside one named ReadCommitted transaction,
                            // so it either commits fully or rolls back.
                            SqlTransaction trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "RebuildPartTree");
                            try
                            {
                                PartTreeBuilder treeBuilder = new PartTreeBuilder(cnn, trans, false);
                                treeBuilder.RebuildTree();
                                // Commit is reached only if RebuildTree returns without throwing.
                                trans.Commit();
                            }
                            catch
                            {
                                try
                                {
                                    // A failed rollback is ignored so that throw below rethrows
                                    // the rebuild's own exception. The outer catch then shows it,
                                    // and the history calls are skipped.
                                    trans.Rollback();
                                }
                                catch { }
                                throw;
                            }
                        }
                    }

                    // History is written through a separate data access built from the config and
                    // the user stored by the constructor.
                    BaseDataAccess trpDA = new BaseDataAccess();
                    trpDA.Initialize(m_oConfig, this.m_oUser);
                    trpDA.PropagateExceptions = true;

                    // Runs only after the database save and any rebuild succeed. It uses the
                    // change lists reattached above.
                    SaveHistory(itemMastersControl1.ChangeList, trpDA);
                    SaveHistory(itemLocationsControl1.ChangeList, trpDA);
                    SaveHistory(unitsOfMeasureControl1.ChangeList, trpDA);
                    SaveHistory(vendorPartLocationsControl1.ChangeList, trpDA);
                    SaveHistory(standardCostingControl1.ChangeList, trpDA); 
                    // Reloads fresh database rows. This also runs InitializeControls again after
                    // the history is written.
                    InitializeControls(true);
                }
                catch (Exception ex)
                {
                    // Errors from the save, the rebuild or the history writes end up here. The
                    // form stays open.
                    ErrorHandler es = new ErrorHandler(ex);
                    es.ShowDialog();
                    es.Dispose();
                }

                // After a successful export the open error form is closed, and its FormClosed
                // handler releases the field.
                if (m_frmViewErrors != null)
                {
                    // This runs even when the save threw and the error dialog was shown.
                    m_frmViewErrors.Close();
                }
            }
            else // we have errors, view them
            {
                // bDisplay stays true when an error form already exists. That form only gets its
                // tables refreshed and is brought to the front.
                bool bDisplay = true;
                if (m_frmViewErrors == null)
                {
                    // The constructor argument's meaning is not shown here. Retry calls ExportData
                    // again, and FormClosed releases the field.
                    m_frmViewErrors = new FormViewErrors(true);
                    m_frmViewErrors.RetryExportToDatabase += new RetryDatabaseExport(ExportData);
                    m_frmViewErrors.FormClosed += new FormClosedEventHandler(ViewExportErrors_FormClosed);
                    bDisplay = false;                        
                }

                // Null is passed for the error categories this form does not validate.
                m_frmViewErrors.Initialize(Icon, "Export Errors", dtItemMasterErrors, dtParentBranchErrors, dtBranchErrors,
                    dtVendorErrors, dtItemGroupErrors, null, dtVendorPartErrors, null, null, null);

                if (!bDisplay)
                {
                    // A new form is shown as a modeless window owned by this form. The main form
                    // stays usable, so the user can fix rows and retry.
                    m_frmViewErrors.Show(this);
                }
                m_frmViewErrors.Activate();
            }

            // Reached on both branches, except when the early return after a failed re-bind has
            // already reset the cursor.
            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Validates the Item Masters
        /// </summary>
        /// <param name="itemMasterErrors">Invalid item master errors if any exist</param>
        /// <returns>True if there are no errors</returns>
        private bool ValidateItemMasters(out DataTable itemMasterErrors)
        {
            // Each validator follows the same pattern: commit the active cell edits, then ask the
            // control to validate. The out table is whatever the control returns.
            bool bRet = true;

            // call to commit any changes from active cells
            itemMastersControl1.CommitCurrentChanges();

            // A failed check makes bRet false, and the caller then stops the export.
            if (!itemMastersControl1.ValidateData(out itemMasterErrors))
            {
                // don't continue on validation errors
                bRet = false;                
            }

            return bRet;
        }

        /// <summary>
        /// Validates vendor parts
        /// </summary>
        /// <param name="vendorPartErrors">Any errors encountered</param>
        /// <returns>True if there are no errors</returns>
        private bool ValidateVendorParts(out DataTable vendorPartErrors)
        {
            // Same pattern for the vendor parts control.
            bool bRet = true;

            // call to commit any changes from active cells
            vendorPartLocationsControl1.CommitCurrentChanges();

            if (!vendorPartLocationsControl1.ValidateData(out vendorPartErrors))
            {
                // don't continue on validation errors
                bRet = false;
            }

            return bRet;
        }

        /// <summary>
        /// Validates parent branches
        /// </summary>
        /// <param name="parentBranchErrors">Invalid parent branch list</param>
        /// <returns>True if there are no errors</returns>
        private bool ValidateParentBranches(out DataTable parentBranchErrors)
        {
            // Same pattern, using the parent branches control's own validity check.
            bool bRet = true;

            // call to commit any changes from active cells
            parentBranchesControl1.CommitCurrentChanges();

            if (!parentBranchesControl1.AllParentBranchesValid(out parentBranchErrors))
            {
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Validates branches
        /// </summary>
        /// <param name="branchErrors">Invalid branch list</param>
        /// <returns>True if there are no errors</returns>
        private bool ValidateBranches(out DataTable branchErrors)
        {
            // Same pattern for branches.
            bool bRet = true;

            // call to commit any changes from active cells
            branchesControl1.CommitCurrentChanges();

            if (!branchesControl1.AllBranchesValid(out branchErrors))
            {
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Validates vendors
        /// </summary>
        /// <param name="vendorErrors">Invalid vendors list</param>
        /// <returns>True if there are no errors</returns>
        private bool ValidateVendors(out DataTable vendorErrors)
        {
            // Same pattern for vendors.
            bool bRet = true;

            // call to commit any changes from active cells
            vendorControl1.CommitCurrentChanges();

            if (!vendorControl1.AllVendorsValid(out vendorErrors))
            {
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Validate Item Groups and properties
        /// </summary>
        /// <param name="itemGroupErrors">Item group errors, if any</param>
        /// <returns>True if there are no errors</returns>
        private bool ValidateItemGroups(out DataTable itemGroupErrors)
        {
            // Same pattern for item groups.
            bool bRet = true;

            // call to commit any changes from active cells
            itemGroupsControl1.CommitCurrentChanges();

            if (!itemGroupsControl1.AllItemGroupsAreValid(out itemGroupErrors))
            {
                bRet = false;
            }

            return bRet;
        }

        #endregion Export Data

        #endregion Saving/Exporting

        #endregion Private Methods

        #region Clean Up

        /// <summary>
        /// Cleans up objects for proper garbage collection
        /// </summary>
        /// <param name="disposing">disposing?</param>
        protected override void Dispose(bool disposing)
        {
            // Removes the handler InitData added. If InitData stopped before subscribing, removing
            // an unsubscribed handler has no effect.
            if (branchesControl1 != null)
            {
                branchesControl1.AddItemLocations -= new AddItemLocationsHandler(branchesControl1_AddItemLocations);
            }

            // Designer components are released only on an explicit dispose.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            // The data access is disposed whenever Dispose runs, whatever the value of disposing.
            if (m_oDataAccess != null)
            {
                m_oDataAccess.Dispose();
            }

            // The base Form releases its own resources last.
            base.Dispose(disposing);
        }

        #endregion Clean Up

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMaintenanceMain));
            this.ilTabImages = new System.Windows.Forms.ImageList(this.components);
            this.tsContainerMain = new System.Windows.Forms.ToolStripContainer();
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tpItemMasters = new System.Windows.Forms.TabPage();
            this.itemMastersControl1 = new ItemMastersControl();
            this.tpItemLocations = new System.Windows.Forms.TabPage();
            this.tsContainerBottom = new System.Windows.Forms.ToolStripContainer();
            this.itemLocationsControl1 = new ItemLocationsControl();
            this.tpVendorParts = new System.Windows.Forms.TabPage();
            this.vendorPartLocationsControl1 = new VendorPartLocationsControl();
            this.tpUnitsOfMeasure = new System.Windows.Forms.TabPage();
            this.unitsOfMeasureControl1 = new UnitsOfMeasureControl();
            this.tpStandardCosting = new System.Windows.Forms.TabPage();
            this.standardCostingControl1 = new StandardCostingControl();
            this.tpPartTreeInfo = new System.Windows.Forms.TabPage();
            this.paradigmPlusPartsControl1 = new ParadigmPlusPartsControl();
            this.tpParentBranches = new System.Windows.Forms.TabPage();
            this.parentBranchesControl1 = new ParentBranchesControl();
            this.tpBranches = new System.Windows.Forms.TabPage();
            this.branchesControl1 = new BranchesControl();
            this.tpVendors = new System.Windows.Forms.TabPage();
            this.vendorControl1 = new VendorControl();
            this.tpItemGroups = new System.Windows.Forms.TabPage();
            this.itemGroupsControl1 = new ItemGroupsControl();
            this.msMain = new System.Windows.Forms.MenuStrip();
            this.tsmnuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuSaveToFile = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuExport = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuRevertSavedChanges = new System.Windows.Forms.ToolStripMenuItem();
            this.tsMain = new System.Windows.Forms.ToolStrip();
            this.tsbtnSave = new System.Windows.Forms.ToolStripButton();
            this.tsbtnExport = new System.Windows.Forms.ToolStripButton();
            this.tsbtnRevertSavedChanges = new System.Windows.Forms.ToolStripButton();
            this.tsContainerMain.ContentPanel.SuspendLayout();
            this.tsContainerMain.TopToolStripPanel.SuspendLayout();
            this.tsContainerMain.SuspendLayout();
            this.tabMain.SuspendLayout();
            this.tpItemMasters.SuspendLayout();
            this.tpItemLocations.SuspendLayout();
            this.tsContainerBottom.ContentPanel.SuspendLayout();
            this.tsContainerBottom.SuspendLayout();
            this.tpVendorParts.SuspendLayout();
            this.tpUnitsOfMeasure.SuspendLayout();
            this.tpStandardCosting.SuspendLayout();
            this.tpPartTreeInfo.SuspendLayout();
            this.tpParentBranches.SuspendLayout();
            this.tpBranches.SuspendLayout();
            this.tpVendors.SuspendLayout();
            this.tpItemGroups.SuspendLayout();
            this.msMain.SuspendLayout();
            this.tsMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // ilTabImages
            // 
            this.ilTabImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilTabImages.ImageStream")));
            this.ilTabImages.TransparentColor = System.Drawing.Color.Transparent;
            this.ilTabImages.Images.SetKeyName(0, "XPInventory.ico");
            this.ilTabImages.Images.SetKeyName(1, "XPFacility.ico");
            this.ilTabImages.Images.SetKeyName(2, "XPPurchasing.ico");
            this.ilTabImages.Images.SetKeyName(3, "XPWip.ico");
            this.ilTabImages.Images.SetKeyName(4, "XPPricing.ico");
            this.ilTabImages.Images.SetKeyName(5, "icon.ico");
            // 
            // tsContainerMain
            // 
            this.tsContainerMain.ContentPanel.Controls.Add(this.tabMain);
            this.tsContainerMain.ContentPanel.Size = new System.Drawing.Size(1008, 618);
            this.tsContainerMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerMain.Location = new System.Drawing.Point(0, 0);
            this.tsContainerMain.Name = "tsContainerMain";
            this.tsContainerMain.Size = new System.Drawing.Size(1008, 667);
            this.tsContainerMain.TabIndex = 0;
            this.tsContainerMain.Text = "toolStripContainer1";
            this.tsContainerMain.TopToolStripPanel.Controls.Add(this.msMain);
            this.tsContainerMain.TopToolStripPanel.Controls.Add(this.tsMain);
            // 
            // tabMain
            // 
            this.tabMain.Controls.Add(this.tpItemMasters);
            this.tabMain.Controls.Add(this.tpItemLocations);
            this.tabMain.Controls.Add(this.tpVendorParts);
            this.tabMain.Controls.Add(this.tpUnitsOfMeasure);
            this.tabMain.Controls.Add(this.tpStandardCosting);
            this.tabMain.Controls.Add(this.tpPartTreeInfo);
            this.tabMain.Controls.Add(this.tpParentBranches);
            this.tabMain.Controls.Add(this.tpBranches);
            this.tabMain.Controls.Add(this.tpVendors);
            this.tabMain.Controls.Add(this.tpItemGroups);
            this.tabMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabMain.ImageList = this.ilTabImages;
            this.tabMain.Location = new System.Drawing.Point(0, 0);
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            this.tabMain.Size = new System.Drawing.Size(1008, 618);
            this.tabMain.TabIndex = 0;
            this.tabMain.SelectedIndexChanged += new System.EventHandler(this.tabMain_SelectedIndexChanged);
            // 
            // tpItemMasters
            // 
            this.tpItemMasters.Controls.Add(this.itemMastersControl1);
            this.tpItemMasters.ImageKey = "XPInventory.ico";
            this.tpItemMasters.Location = new System.Drawing.Point(4, 23);
            this.tpItemMasters.Name = "tpItemMasters";
            this.tpItemMasters.Padding = new System.Windows.Forms.Padding(3);
            this.tpItemMasters.Size = new System.Drawing.Size(1000, 591);
            this.tpItemMasters.TabIndex = 0;
            this.tpItemMasters.Text = "Item Masters";
            this.tpItemMasters.UseVisualStyleBackColor = true;
            // 
            // itemMastersControl1
            // 
            this.itemMastersControl1.ChangeList = null;
            this.itemMastersControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.itemMastersControl1.Location = new System.Drawing.Point(3, 3);
            this.itemMastersControl1.Name = "itemMastersControl1";
            this.itemMastersControl1.Size = new System.Drawing.Size(994, 585);
            this.itemMastersControl1.TabIndex = 0;
            this.itemMastersControl1.ValidationCancel = false;
            // 
            // tpItemLocations
            // 
            this.tpItemLocations.Controls.Add(this.tsContainerBottom);
            this.tpItemLocations.ImageKey = "XPFacility.ico";
            this.tpItemLocations.Location = new System.Drawing.Point(4, 23);
            this.tpItemLocations.Name = "tpItemLocations";
            this.tpItemLocations.Padding = new System.Windows.Forms.Padding(3);
            this.tpItemLocations.Size = new System.Drawing.Size(1000, 591);
            this.tpItemLocations.TabIndex = 5;
            this.tpItemLocations.Text = "Item Locations";
            this.tpItemLocations.UseVisualStyleBackColor = true;
            // 
            // tsContainerBottom
            // 
            this.tsContainerBottom.ContentPanel.Controls.Add(this.itemLocationsControl1);
            this.tsContainerBottom.ContentPanel.Size = new System.Drawing.Size(994, 585);
            this.tsContainerBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerBottom.Location = new System.Drawing.Point(3, 3);
            this.tsContainerBottom.Name = "tsContainerBottom";
            this.tsContainerBottom.Size = new System.Drawing.Size(994, 585);
            this.tsContainerBottom.TabIndex = 3;
            this.tsContainerBottom.Text = "toolStripContainer1";
            this.tsContainerBottom.TopToolStripPanelVisible = false;
            // 
            // itemLocationsControl1
            // 
            this.itemLocationsControl1.ChangeList = null;
            this.itemLocationsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.itemLocationsControl1.Location = new System.Drawing.Point(0, 0);
            this.itemLocationsControl1.Name = "itemLocationsControl1";
            this.itemLocationsControl1.Size = new System.Drawing.Size(994, 585);
            this.itemLocationsControl1.TabIndex = 1;
            this.itemLocationsControl1.ValidationCancel = false;
            // 
            // tpVendorParts
            // 
            this.tpVendorParts.Controls.Add(this.vendorPartLocationsControl1);
            this.tpVendorParts.ImageKey = "XPPurchasing.ico";
            this.tpVendorParts.Location = new System.Drawing.Point(4, 23);
            this.tpVendorParts.Name = "tpVendorParts";
            this.tpVendorParts.Size = new System.Drawing.Size(1000, 591);
            this.tpVendorParts.TabIndex = 6;
            this.tpVendorParts.Text = "Vendor Parts";
            this.tpVendorParts.UseVisualStyleBackColor = true;
            // 
            // vendorPartLocationsControl1
            // 
            this.vendorPartLocationsControl1.ChangeList = null;
            this.vendorPartLocationsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.vendorPartLocationsControl1.Location = new System.Drawing.Point(0, 0);
            this.vendorPartLocationsControl1.Name = "vendorPartLocationsControl1";
            this.vendorPartLocationsControl1.Size = new System.Drawing.Size(1000, 591);
            this.vendorPartLocationsControl1.TabIndex = 0;
            this.vendorPartLocationsControl1.ValidationCancel = false;
            // 
            // tpUnitsOfMeasure
            // 
            this.tpUnitsOfMeasure.Controls.Add(this.unitsOfMeasureControl1);
            this.tpUnitsOfMeasure.ImageKey = "XPWip.ico";
            this.tpUnitsOfMeasure.Location = new System.Drawing.Point(4, 23);
            this.tpUnitsOfMeasure.Name = "tpUnitsOfMeasure";
            this.tpUnitsOfMeasure.Size = new System.Drawing.Size(1000, 591);
            this.tpUnitsOfMeasure.TabIndex = 7;
            this.tpUnitsOfMeasure.Text = "Units of Measure";
            this.tpUnitsOfMeasure.UseVisualStyleBackColor = true;
            // 
            // unitsOfMeasureControl1
            // 
            this.unitsOfMeasureControl1.ChangeList = null;
            this.unitsOfMeasureControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.unitsOfMeasureControl1.Location = new System.Drawing.Point(0, 0);
            this.unitsOfMeasureControl1.Name = "unitsOfMeasureControl1";
            this.unitsOfMeasureControl1.Size = new System.Drawing.Size(1000, 591);
            this.unitsOfMeasureControl1.TabIndex = 0;
            this.unitsOfMeasureControl1.ValidationCancel = false;
            // 
            // tpStandardCosting
            // 
            this.tpStandardCosting.Controls.Add(this.standardCostingControl1);
            this.tpStandardCosting.ImageKey = "XPPricing.ico";
            this.tpStandardCosting.Location = new System.Drawing.Point(4, 23);
            this.tpStandardCosting.Name = "tpStandardCosting";
            this.tpStandardCosting.Size = new System.Drawing.Size(1000, 591);
            this.tpStandardCosting.TabIndex = 8;
            this.tpStandardCosting.Text = "Standard Costing";
            this.tpStandardCosting.UseVisualStyleBackColor = true;
            // 
            // standardCostingControl1
            // 
            this.standardCostingControl1.ChangeList = null;
            this.standardCostingControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.standardCostingControl1.Location = new System.Drawing.Point(0, 0);
            this.standardCostingControl1.Name = "standardCostingControl1";
            this.standardCostingControl1.Size = new System.Drawing.Size(1000, 591);
            this.standardCostingControl1.TabIndex = 0;
            this.standardCostingControl1.ValidationCancel = false;
            // 
            // tpPartTreeInfo
            // 
            this.tpPartTreeInfo.Controls.Add(this.paradigmPlusPartsControl1);
            this.tpPartTreeInfo.ImageKey = "icon.ico";
            this.tpPartTreeInfo.Location = new System.Drawing.Point(4, 23);
            this.tpPartTreeInfo.Name = "tpPartTreeInfo";
            this.tpPartTreeInfo.Size = new System.Drawing.Size(1000, 591);
            this.tpPartTreeInfo.TabIndex = 9;
            this.tpPartTreeInfo.Text = "Part Tree Info";
            this.tpPartTreeInfo.UseVisualStyleBackColor = true;
            // 
            // paradigmPlusPartsControl1
            // 
            this.paradigmPlusPartsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.paradigmPlusPartsControl1.Location = new System.Drawing.Point(0, 0);
            this.paradigmPlusPartsControl1.Name = "paradigmPlusPartsControl1";
            this.paradigmPlusPartsControl1.Size = new System.Drawing.Size(1000, 591);
            this.paradigmPlusPartsControl1.TabIndex = 0;
            // 
            // tpParentBranches
            // 
            this.tpParentBranches.Controls.Add(this.parentBranchesControl1);
            this.tpParentBranches.ImageKey = "XPFacility.ico";
            this.tpParentBranches.Location = new System.Drawing.Point(4, 23);
            this.tpParentBranches.Name = "tpParentBranches";
            this.tpParentBranches.Padding = new System.Windows.Forms.Padding(3);
            this.tpParentBranches.Size = new System.Drawing.Size(1000, 591);
            this.tpParentBranches.TabIndex = 3;
            this.tpParentBranches.Text = "Branches";
            this.tpParentBranches.UseVisualStyleBackColor = true;
            // 
            // parentBranchesControl1
            // 
            this.parentBranchesControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.parentBranchesControl1.Location = new System.Drawing.Point(3, 3);
            this.parentBranchesControl1.Name = "parentBranchesControl1";
            this.parentBranchesControl1.Size = new System.Drawing.Size(994, 585);
            this.parentBranchesControl1.TabIndex = 0;
            // 
            // tpBranches
            // 
            this.tpBranches.Controls.Add(this.branchesControl1);
            this.tpBranches.ImageKey = "XPFacility.ico";
            this.tpBranches.Location = new System.Drawing.Point(4, 23);
            this.tpBranches.Name = "tpBranches";
            this.tpBranches.Padding = new System.Windows.Forms.Padding(3);
            this.tpBranches.Size = new System.Drawing.Size(1000, 591);
            this.tpBranches.TabIndex = 1;
            this.tpBranches.Text = "Locations";
            this.tpBranches.UseVisualStyleBackColor = true;
            // 
            // branchesControl1
            // 
            this.branchesControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.branchesControl1.Location = new System.Drawing.Point(3, 3);
            this.branchesControl1.Name = "branchesControl1";
            this.branchesControl1.Size = new System.Drawing.Size(994, 585);
            this.branchesControl1.TabIndex = 0;
            // 
            // tpVendors
            // 
            this.tpVendors.Controls.Add(this.vendorControl1);
            this.tpVendors.ImageKey = "XPPurchasing.ico";
            this.tpVendors.Location = new System.Drawing.Point(4, 23);
            this.tpVendors.Name = "tpVendors";
            this.tpVendors.Padding = new System.Windows.Forms.Padding(3);
            this.tpVendors.Size = new System.Drawing.Size(1000, 591);
            this.tpVendors.TabIndex = 2;
            this.tpVendors.Text = "Vendors";
            this.tpVendors.UseVisualStyleBackColor = true;
            // 
            // vendorControl1
            // 
            this.vendorControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.vendorControl1.Location = new System.Drawing.Point(3, 3);
            this.vendorControl1.Name = "vendorControl1";
            this.vendorControl1.Size = new System.Drawing.Size(994, 585);
            this.vendorControl1.TabIndex = 0;
            this.vendorControl1.ValidationCancel = false;
            // 
            // tpItemGroups
            // 
            this.tpItemGroups.Controls.Add(this.itemGroupsControl1);
            this.tpItemGroups.ImageKey = "XPInventory.ico";
            this.tpItemGroups.Location = new System.Drawing.Point(4, 23);
            this.tpItemGroups.Name = "tpItemGroups";
            this.tpItemGroups.Padding = new System.Windows.Forms.Padding(3);
            this.tpItemGroups.Size = new System.Drawing.Size(1000, 591);
            this.tpItemGroups.TabIndex = 4;
            this.tpItemGroups.Text = "Item Groups";
            this.tpItemGroups.UseVisualStyleBackColor = true;
            // 
            // itemGroupsControl1
            // 
            this.itemGroupsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.itemGroupsControl1.Location = new System.Drawing.Point(3, 3);
            this.itemGroupsControl1.Name = "itemGroupsControl1";
            this.itemGroupsControl1.Size = new System.Drawing.Size(994, 585);
            this.itemGroupsControl1.TabIndex = 0;
            // 
            // msMain
            // 
            this.msMain.Dock = System.Windows.Forms.DockStyle.None;
            this.msMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuFile});
            this.msMain.Location = new System.Drawing.Point(0, 0);
            this.msMain.Name = "msMain";
            this.msMain.Size = new System.Drawing.Size(1008, 24);
            this.msMain.TabIndex = 1;
            this.msMain.Text = "menuStrip1";
            // 
            // tsmnuFile
            // 
            this.tsmnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuSaveToFile,
            this.tsmnuExport,
            this.tsmnuRevertSavedChanges});
            this.tsmnuFile.Name = "tsmnuFile";
            this.tsmnuFile.Size = new System.Drawing.Size(37, 20);
            this.tsmnuFile.Text = "&File";
            // 
            // tsmnuSaveToFile
            // 
            this.tsmnuSaveToFile.Image = global::TrackPointMaintenance.Properties.Resources.XPSave;
            this.tsmnuSaveToFile.Name = "tsmnuSaveToFile";
            this.tsmnuSaveToFile.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.S)));
            this.tsmnuSaveToFile.Size = new System.Drawing.Size(190, 22);
            this.tsmnuSaveToFile.Text = "Save to File";
            this.tsmnuSaveToFile.ToolTipText = "Save the current data to the temporary file";
            this.tsmnuSaveToFile.Click += new System.EventHandler(this.tsmnuSaveToFile_Click);
            // 
            // tsmnuExport
            // 
            this.tsmnuExport.Image = global::TrackPointMaintenance.Properties.Resources.XPExportData;
            this.tsmnuExport.Name = "tsmnuExport";
            this.tsmnuExport.Size = new System.Drawing.Size(190, 22);
            this.tsmnuExport.Text = "Export to Database";
            this.tsmnuExport.Click += new System.EventHandler(this.tsmnuExport_Click);
            // 
            // tsmnuRevertSavedChanges
            // 
            this.tsmnuRevertSavedChanges.Image = global::TrackPointMaintenance.Properties.Resources.undo2;
            this.tsmnuRevertSavedChanges.Name = "tsmnuRevertSavedChanges";
            this.tsmnuRevertSavedChanges.Size = new System.Drawing.Size(190, 22);
            this.tsmnuRevertSavedChanges.Text = "Revert Saved Changes";
            this.tsmnuRevertSavedChanges.Click += new System.EventHandler(this.RevertSavedChanges);
            // 
            // tsMain
            // 
            this.tsMain.Dock = System.Windows.Forms.DockStyle.None;
            this.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnSave,
            this.tsbtnExport,
            this.tsbtnRevertSavedChanges});
            this.tsMain.Location = new System.Drawing.Point(0, 24);
            this.tsMain.Name = "tsMain";
            this.tsMain.Size = new System.Drawing.Size(1008, 25);
            this.tsMain.Stretch = true;
            this.tsMain.TabIndex = 2;
            // 
            // tsbtnSave
            // 
            this.tsbtnSave.Image = global::TrackPointMaintenance.Properties.Resources.XPSave;
            this.tsbtnSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSave.Name = "tsbtnSave";
            this.tsbtnSave.Size = new System.Drawing.Size(86, 22);
            this.tsbtnSave.Text = "Save to File";
            this.tsbtnSave.Click += new System.EventHandler(this.tsbtnSave_Click);
            // 
            // tsbtnExport
            // 
            this.tsbtnExport.Image = global::TrackPointMaintenance.Properties.Resources.XPExportData;
            this.tsbtnExport.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnExport.Name = "tsbtnExport";
            this.tsbtnExport.Size = new System.Drawing.Size(125, 22);
            this.tsbtnExport.Text = "Export to Database";
            this.tsbtnExport.Click += new System.EventHandler(this.tsbtnExport_Click);
            // 
            // tsbtnRevertSavedChanges
            // 
            this.tsbtnRevertSavedChanges.Image = global::TrackPointMaintenance.Properties.Resources.undo2;
            this.tsbtnRevertSavedChanges.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnRevertSavedChanges.Name = "tsbtnRevertSavedChanges";
            this.tsbtnRevertSavedChanges.Size = new System.Drawing.Size(143, 22);
            this.tsbtnRevertSavedChanges.Text = "Revert Saved Changes";
            this.tsbtnRevertSavedChanges.Click += new System.EventHandler(this.RevertSavedChanges);
            // 
            // FormMaintenanceMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1008, 667);
            this.Controls.Add(this.tsContainerMain);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.msMain;
            this.MinimumSize = new System.Drawing.Size(893, 703);
            this.Name = "FormMaintenanceMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "TrackPoint Maintenance";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMaintenanceMain_FormClosing);
            this.tsContainerMain.ContentPanel.ResumeLayout(false);
            this.tsContainerMain.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerMain.TopToolStripPanel.PerformLayout();
            this.tsContainerMain.ResumeLayout(false);
            this.tsContainerMain.PerformLayout();
            this.tabMain.ResumeLayout(false);
            this.tpItemMasters.ResumeLayout(false);
            this.tpItemLocations.ResumeLayout(false);
            this.tsContainerBottom.ContentPanel.ResumeLayout(false);
            this.tsContainerBottom.ResumeLayout(false);
            this.tsContainerBottom.PerformLayout();
            this.tpVendorParts.ResumeLayout(false);
            this.tpUnitsOfMeasure.ResumeLayout(false);
            this.tpStandardCosting.ResumeLayout(false);
            this.tpPartTreeInfo.ResumeLayout(false);
            this.tpParentBranches.ResumeLayout(false);
            this.tpBranches.ResumeLayout(false);
            this.tpVendors.ResumeLayout(false);
            this.tpItemGroups.ResumeLayout(false);
            this.msMain.ResumeLayout(false);
            this.msMain.PerformLayout();
            this.tsMain.ResumeLayout(false);
            this.tsMain.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion Windows Form Designer generated code
    }
}
