using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using FENMEROConnectivityTestsResources;

namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// Implements the form that performs loading tests on all applicable binaries in the current AppDomain.
    /// This test is to make sure that all application binaries are natively loaded and therefore have that speed
    /// boost that native image loading provides.
    /// </summary>
    public partial class FormNativeImageLoadingTest : Form
    {
        /// <summary>
        /// Provider for this form's help system
        /// </summary>
        HelpProvider hpHelpProvider;

        #region Constants
        /// <summary>
        /// Constant for the help chm file
        /// </summary>
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        /// <summary>
        /// Constant for the relevant help topic that this form will provide help for
        /// </summary>
        private const string HELP_FILE_TOPIC = "BrabeRen/The_Help_Menu/About.htm";
        /// <summary>
        /// The PK DLL type constant for window
        /// </summary>
        private const int PKDLLTYPE_WINDOW = 0;
        /// <summary>
        /// The PK DLL type constant for common
        /// </summary>
        private const int PKDLLTYPE_COMMON = 2;
        /// <summary>
        /// The PK DLL type constant for library
        /// </summary>
        private const int PKDLLTYPE_LIBRARY = 5;
        /// <summary>
        /// The PK DLL type constant for pk library
        /// </summary>
        private const int PKDLLTYPE_PKLIBRARY = 9;

        #endregion

        #region Private Instance Variables
        /// <summary>
        /// List of the PKDLLInfo elements contained in the custom XML that comprises the encrypted string
        /// </summary>
        private string m_sPKDLLList;
        /// <summary>
        /// The dictionary containing BrandIDs as keys and associated BrandDisplayNames
        /// </summary>
        private Dictionary<int, string> m_dctBrandMapping;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes our form object instance and instantiates our groups that the form will have to use.
        /// </summary>
        public FormNativeImageLoadingTest()
        {
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            //add groups for DLLs based on their origin
            lvMainResults.Groups.Add("CP", Strings.CPDLLGroupName);
            // The keys CP, Config and PK must match the Groups["..."] lookups used when results
            // are placed and when the PK button is enabled. An unknown key returns no group, so
            // the item would show ungrouped.
            lvMainResults.Groups.Add("Config", Strings.ConfigDLLGroupName);
            lvMainResults.Groups.Add("PK", Strings.PKDLLGroupName);
            //Initialize variables that serve as input if the user wants to test PK DLLs
            m_sPKDLLList = null;
            // With both left null, a PK run finds no PK DLLs and returns an empty list, so only
            // the application DLLs are checked.
            m_dctBrandMapping = null;
        }
        /// <summary>
        /// Initializes the form object instance and assigns the PKDLL list input so that the PK DLLs can be tested as part of the native load test.
        /// </summary>
        /// <param name="DLLList">The string containing the decrypted XML data of the PKDLLs</param>
        /// <param name="BrandMap">The dictionary of brand IDs and their display names</param>
        public FormNativeImageLoadingTest(string DLLList, Dictionary<int,string> BrandMap) : this()
        {
            // DLLList is the XML text with a PKDLLInfoList root. BrandMap must be non-null
            // whenever that XML contains a BrandID element, because it is looked up without a null
            // check.
            m_sPKDLLList = DLLList;
            m_dctBrandMapping = BrandMap;
        }
        #endregion

        /// <summary>
        /// Initiates the native image load test through a background worker thread so that the UI is available while the test runs.
        /// </summary>
        /// <param name="RunPKTests">Determines if the test should include running the PKDLL tests</param>
        public void RunNativeImageTest(bool RunPKTests)
        {
            //create a background worker so that the UI can be available while the test runs
            BackgroundWorker oBW = new BackgroundWorker(){WorkerReportsProgress = true};
            // WorkerReportsProgress must stay true. Otherwise the ReportProgress calls made while
            // loading PK DLLs throw InvalidOperationException.
            oBW.ProgressChanged += new ProgressChangedEventHandler(oBW_ProgressChanged);
            oBW.DoWork += new DoWorkEventHandler(oBW_DoWork);
            oBW.RunWorkerCompleted += new RunWorkerCompletedEventHandler(oBW_RunWorkerCompleted);
            pbPKLoad.Enabled = true;
            lblLoadProgress.Enabled = true;
            // The run button stays disabled until RunWorkerCompleted, so only one worker runs
            // against the list view and progress bar at a time.
            btnRunPKTest.Enabled = false;
            // The flag travels as the boxed DoWork argument and is unboxed there as a bool.
            oBW.RunWorkerAsync(RunPKTests);
        }

        /// <summary>
        /// Once the background worker has completed its work, it will raise a RunWorkerCompleted event that will invoke this function.
        /// The purpose of this function is populate the List view with the results.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void oBW_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            //clear the contents of the list view before populating it with the results
            lvMainResults.Items.Clear();

            // Every entry in this list has already had Unchecked replaced by a final status in
            // DoWork.
            foreach (NativeInstalledDLL oDLL in (e.Error == null ? (List<NativeInstalledDLL>)e.Result : new List<NativeInstalledDLL>()))
            {
                if (oDLL.Category == DLLCategory.PK)
                {
                    //iterate through the list items and see if there is already a list item and group PKDLL object for the brand of this DLL
                    PKDLLGroup oPKDLLsForBrand = null;
                    // PK rows are found by comparing their text with the brand name, so all DLLs
                    // of one brand collect in one PKDLLGroup held in the row's Tag.
                    foreach (ListViewItem lvi in lvMainResults.Items)
                    {
                        if (lvi.Text == oDLL.BrandName)
                        {
                            //if there is a PKDLL Group already created, then use that for new additions
                            oPKDLLsForBrand = (PKDLLGroup)lvi.Tag;
                            break;
                        }
                    }
                    if (oPKDLLsForBrand != null)
                    {
                        //there was an existing PKDLL group, so add to it
                        oPKDLLsForBrand.PKDLLs.Add(oDLL);
                    }
                    else
                    {
                        //there wasn't an existing PKDLL group, create one and store it in the list item's tag
                        ListViewItem lviForPK = new ListViewItem(oDLL.BrandName);
                        oPKDLLsForBrand = new PKDLLGroup(oDLL.BrandName);
                        oPKDLLsForBrand.PKDLLs.Add(oDLL);
                        lviForPK.Tag = oPKDLLsForBrand;
                        lviForPK.Group = lvMainResults.Groups["PK"];
                        // Without this, the row style overrides the sub-item BackColor and the
                        // status colour is not shown.
                        lviForPK.UseItemStyleForSubItems = false;
                        lvMainResults.Items.Add(lviForPK);
                    }
                }
                else
                {
                    //not a pk DLL, so just add to list view
                    ListViewItem lviToAdd = new ListViewItem(oDLL.BaseName);
                    lviToAdd.SubItems.Add(oDLL.Status.ToString());
                    // Green means Passed, red means Failed, and yellow means MultipleCopies or
                    // PartiallyPassed. NotLoaded gets no colour.
                    switch (oDLL.Status)
                    {
                        case NativeImageStatus.Passed:
                            lviToAdd.SubItems[1].BackColor = System.Drawing.Color.Green;
                            break;
                        case NativeImageStatus.Failed:
                            lviToAdd.SubItems[1].BackColor = System.Drawing.Color.Red;
                            break;
                        case NativeImageStatus.MultipleCopies:
                        case NativeImageStatus.PartiallyPassed:
                            lviToAdd.SubItems[1].BackColor = System.Drawing.Color.Yellow;
                            break;
                    }                     
                    switch (oDLL.Category)
                    {
                        case DLLCategory.BrabeRen:                        
                            lviToAdd.Group = lvMainResults.Groups["CP"];
                            break;
                        case DLLCategory.Configurator:                       
                            lviToAdd.Group = lvMainResults.Groups["Config"];
                            break;
                        // Only BrabeRen and Configurator DLLs are grouped here. A DLL with
                        // Unknown category is added without a group.
                        default:
                            break;
                    }
                    lviToAdd.UseItemStyleForSubItems = false;
                    lvMainResults.Items.Add(lviToAdd);
                }
            }
            //loop through the PKDLL groups and add a subitem now that we have results for all of the groups
            foreach (ListViewItem lvi in lvMainResults.Items)
            {
                // The status column for a brand is filled only after every DLL is in its group,
                // because OverallStatus depends on all members.
                if (lvi.Group == lvMainResults.Groups["PK"])
                {
                    //this is a pk dll group, add the subitem with overall status
                    lvi.SubItems.Add(((PKDLLGroup)lvi.Tag).OverallStatus.ToString());                    
                    switch (((PKDLLGroup)lvi.Tag).OverallStatus)
                    {
                        case NativeImageStatus.Passed:
                            lvi.SubItems[1].BackColor = System.Drawing.Color.Green;
                            break;
                        case NativeImageStatus.Failed:
                            lvi.SubItems[1].BackColor = System.Drawing.Color.Red;
                            break;
                        case NativeImageStatus.MultipleCopies:
                        case NativeImageStatus.PartiallyPassed:
                            lvi.SubItems[1].BackColor = System.Drawing.Color.Yellow;
                            break;
                    }              
                }
            }
            //reset the pk load status controls to its beginning state
            pbPKLoad.Enabled = false;
            // The bar is left at 100 after each run, including a run with no PK DLLs where no
            // progress was reported.
            pbPKLoad.Value = 100;
            lblLoadProgress.Enabled = false;
            lblLoadProgress.Text = string.Format(Strings.PKLoadProgressText, 100);
            btnRunPKTest.Enabled = true;
        }

        /// <summary>
        /// The event handler for the DoWork event fires when the background worker that runs the native image test begins
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void oBW_DoWork(object sender, DoWorkEventArgs e)
        {
            //create our list of application dlls that we want to check
            List<NativeInstalledDLL> lstApplicationDLLs = GetListOfPresumedInstalledAppDLLs();
            // This is null only if the handler is invoked by something other than a
            // BackgroundWorker. GetListOfPresumedInstalledPKDLLs then skips progress reporting.
            BackgroundWorker oSendingBW = sender as BackgroundWorker;

            // PK assemblies must be loaded before the module snapshot below is taken, or they
            // would all be reported as NotLoaded.
            if ((bool)e.Argument == true)
            {
                List<NativeInstalledDLL> lstPKDLLs = GetListOfPresumedInstalledPKDLLs(true, oSendingBW);
                lstApplicationDLLs.AddRange(lstPKDLLs);
            }

            //retrieve a list of all of the modules currently loaded into this process
            var nonNativeDLLs = Process.GetCurrentProcess().Modules;
            //loop through our list of expected DLLs
            foreach (NativeInstalledDLL oDLL in lstApplicationDLLs)
            {
                //look for a match in the list of loaded dlls
                foreach (ProcessModule oProcMod in nonNativeDLLs)
                {
                    // A module matches on either the plain name or the native name, compared in
                    // lower case. For example, both foo.dll and foo.ni.dll match an entry named
                    // Foo.dll.
                    if (oProcMod.ModuleName.ToLower() == oDLL.BaseNameLower || oProcMod.ModuleName.ToLower() == oDLL.NativeNameLower)
                    {
                        //this dll is a match by name
                        if (oDLL.Status != NativeImageStatus.Unchecked)
                        {
                            //we found a duplicate - presumed "Multiple Copies" issue
                            oDLL.Status = NativeImageStatus.MultipleCopies;
                            //stop looking at it, break out of loop, don't want to mask the "multiple copies" issue with any error
                            break;
                        }
                        // A native image is recognised only by the .ni.dll in its module name. A
                        // matching module without it counts as a load of the plain assembly.
                        if (oProcMod.ModuleName.ToLower().Contains(".ni.dll"))
                        {
                            oDLL.Status = NativeImageStatus.Passed;
                        }
                        else
                        {
                            oDLL.Status = NativeImageStatus.Failed;
                        }
                    }
                }
                //if we didn't find any matches, then this should be reported as not loaded
                if (oDLL.Status == NativeImageStatus.Unchecked)
                {
                    oDLL.Status = NativeImageStatus.NotLoaded;
                }
            }
            // The same list objects, now with their statuses set, are handed to
            // RunWorkerCompleted.
            e.Result = lstApplicationDLLs;
        }

        /// <summary>
        /// Raised to inform the UI about the percentage of work processed.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">The progress change information arguments</param>
        void oBW_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            //update the progress bar and label with the percentage of elements cycled through so far.
            pbPKLoad.Value = e.ProgressPercentage;
            lblLoadProgress.Text = string.Format(Strings.PKLoadProgressText, e.ProgressPercentage);
        }

        /// <summary>
        /// Starts the native image load test when the form loads.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void Form_Loaded(object sender, EventArgs e)
        {
            // The automatic run on load checks only the fixed application list. PK DLLs are loaded
            // only after the user confirms.
            RunNativeImageTest(false);
        }

        /// <summary>
        /// Returns a list of the application DLLs that are assumed to be installed (in various forms) 
        /// that should always be checked for native loading.
        /// </summary>
        /// <returns></returns>
        private List<NativeInstalledDLL> GetListOfPresumedInstalledAppDLLs()
        {
            //This list must be hard coded now that we are using one common appdomain/process to load
            //all common DLLs.  There is no way to determine which library dlls should be loaded
            //at once without hard coding them here.
            return new List<NativeInstalledDLL>()
            {
                new NativeInstalledDLL("ApplicationConfiguration.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("CommonLibrary.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("RenderControl.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("IStockUnitDataAccess.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("User.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("LogUtility.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("WebServicesCommon.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("IVectorDrawLib.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("FENMEROParadigmIntegrationClassLibrary.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("IASIClassFactory.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("ApplicationPrefs.dll", DLLCategory.BrabeRen),

                new NativeInstalledDLL("Xceed.Compression.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("Xceed.FileSystem.dll", DLLCategory.BrabeRen),
                new NativeInstalledDLL("Xceed.Zip.dll", DLLCategory.BrabeRen),

                new NativeInstalledDLL("ClassLibrary.dll", DLLCategory.Configurator),
                new NativeInstalledDLL("ParadigmPlusAppConfig.dll", DLLCategory.Configurator),
                new NativeInstalledDLL("DataAccess.dll", DLLCategory.Configurator),
                new NativeInstalledDLL("DataAccessInterface.dll", DLLCategory.Configurator),
                new NativeInstalledDLL("DECGraphic.dll", DLLCategory.Configurator),
            };
        }

        /// <summary>
        /// Returns list of PKDLLs that are presumed to be installed
        /// </summary>
        /// <returns></returns>
        private List<NativeInstalledDLL> GetListOfPresumedInstalledPKDLLs(bool AttemptLoad, BackgroundWorker oSendingBW)
        {
            List<NativeInstalledDLL> lstPKDLLs = new List<NativeInstalledDLL>();
            // Null or empty input returns an empty list without parsing anything.
            if (string.IsNullOrEmpty(m_sPKDLLList))
            {
                //no DLLs, happens b/c PK isn't installed
                return lstPKDLLs;
            }
            // U+0000 is not a legal XML character, so XDocument.Load would reject the text.
            // Removing it also changes the stored field for later runs.
            if (m_sPKDLLList.Contains(Convert.ToChar(0).ToString()))
            {
                //file contains null characters, remove them so that the XML will load
                m_sPKDLLList = m_sPKDLLList.Replace(Convert.ToChar(0).ToString(), "");
            }
            //the XML has all of the DLLs (including ones we don't want) so filter it down to only the ones we need to load
            IEnumerable<XElement> PKDLLList = from assembly in XDocument.Load(new StringReader(m_sPKDLLList)).Elements("PKDLLInfoList").Elements("PKDLLInfo")
                                              where assembly.Element("PKDLLType").Value.Equals(PKDLLTYPE_COMMON.ToString()) ||
                                              assembly.Element("PKDLLType").Value.Equals(PKDLLTYPE_LIBRARY.ToString()) ||
                                              assembly.Element("PKDLLType").Value.Equals(PKDLLTYPE_PKLIBRARY.ToString()) ||
                                              assembly.Element("PKDLLType").Value.Equals(PKDLLTYPE_WINDOW.ToString())
                                              select assembly;
            // Only PKDLLInfo entries whose PKDLLType is 0, 2, 5 or 9 reach this loop. Every entry
            // must have a PKDLLType element for the filter to evaluate.
            int iProgress = 0;
            foreach (XElement currentElement in PKDLLList)
            {
                if (oSendingBW != null)
                {
                    // For example, with 8 filtered entries the reports are 0/10 up to 7/10, which
                    // is 0% to 70%. The missing share is completed by the reset to 100 in
                    // RunWorkerCompleted.
                    double dProgress = (iProgress++) / (double)(PKDLLList.Count() + 2); //plus two b/c we aren't done just b/c we've reached the end of the list (need to add PK DLLs back in and complete)"
                    dProgress *= 100;
                    oSendingBW.ReportProgress((int)dProgress);
                }
                
                string sPKDLLVersion = currentElement.Element("DLLPKVersion").Value;
                // DLLPKVersion, VersionedDLLName and PKDLLType must be present, and the numeric
                // values must parse as integers, or the exception ends the worker.
                int iPKDLLVersion = Int32.Parse(sPKDLLVersion);
                string sPKDLLName = currentElement.Element("VersionedDLLName").Value;
                int iPKDLLType = Int32.Parse(currentElement.Element("PKDLLType").Value);
                bool bPKDLLIsMapped = true;
                string sPKDLLBrandName = "";
                // Entries with a BrandID whose brand is not in the mapping are skipped before
                // anything is added or loaded.
                if (currentElement.Element("BrandID") != null)
                {
                    int iBrandID = Convert.ToInt32(currentElement.Element("BrandID").Value);
                    //If the BrandID corresponds to an ID that is not mapped in the input parameter dictionary then dump out of this iteration
                    //because this DLL isn't relevant. This is most likely due to the Brand not be registered in Core.
                    if (!m_dctBrandMapping.TryGetValue(iBrandID, out sPKDLLBrandName))
                    {
                        bPKDLLIsMapped = false;
                        continue;
                    }
                }
                else
                {
                    //there is no brand ID in the element, therefore this is a PK base DLL
                    sPKDLLBrandName = Strings.PKBaseBrandDisplayName;
                }
                if (bPKDLLIsMapped)
                {
                    if (AttemptLoad)
                    {
                        // For example, version 7, brand "X" and type COMMON give
                        // Configurators\PP\PP1\pk7\X\Common. Base-brand DLLs omit the brand
                        // folder.
                        string sPKDLLDirectory = @"Configurators\PP\PP1\pk" + iPKDLLVersion.ToString() + @"\";
                        // The base brand display name is not used as a folder, so base DLLs sit
                        // directly under the pk version folder.
                        if (!string.IsNullOrEmpty(sPKDLLBrandName) && sPKDLLBrandName != Strings.PKBaseBrandDisplayName)
                        {
                            sPKDLLDirectory += sPKDLLBrandName + @"\";
                        }
                        switch (iPKDLLType)
                        {
                            case PKDLLTYPE_COMMON:
                                sPKDLLDirectory += "Common";
                                break;
                            case PKDLLTYPE_LIBRARY:
                            case PKDLLTYPE_PKLIBRARY:
                                sPKDLLDirectory += "Library";
                                break;
                            case PKDLLTYPE_WINDOW:
                                sPKDLLDirectory += "W";
                                break;
                        }
                        // The path is relative, so File.Exists resolves it against the current
                        // working directory.
                        string sFullPKPath = Path.Combine(sPKDLLDirectory, sPKDLLName);
                        //check to see if the expected file is present in the expected path before we start trying to load it
                        if (File.Exists(sFullPKPath))
                        {
                            //Add exclusive paths so that we only reference the version we intend to load. This is needed because we
                            //could be attempting to load the legacy version of the DLL as well as a release version (which are both named the same).
                            //We need to only load the one in the specified directory (the one we are testing).
                            //Go ahead and add the required PK DLLs to a list of DLLs whose presence will be tested for in our check of the loaded DLLs
                            lstPKDLLs.Add(new NativeInstalledDLL(sPKDLLName, DLLCategory.PK) { BrandName = sPKDLLBrandName });
                            // The private path includes this DLL's directory only for the duration
                            // of this Load call, so probing finds the copy in it. It is then
                            // cleared and the saved path restored so later loads do not probe
                            // here.
                            string sOldPath = AppDomain.CurrentDomain.RelativeSearchPath;
                            AppDomain.CurrentDomain.AppendPrivatePath(sPKDLLDirectory);
                            // Assembly.Load takes an assembly name, not a file name, so the .dll
                            // suffix is removed. For example, "Foo.DLL" becomes "foo".
                            try
                            {
                                Assembly.Load(sPKDLLName.ToLower().Replace(".dll", ""));
                            }
                            finally
                            {
                                AppDomain.CurrentDomain.ClearPrivatePath();
                                AppDomain.CurrentDomain.AppendPrivatePath(sOldPath);
                            }
                        }                        
                    }
                }
            }
            return lstPKDLLs;
        }

        /// <summary>
        /// Launch the test to load the PK DLLs.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void btnPKTest_Click(object sender, EventArgs e)
        {
            // Loading PK DLLs happens only after the user answers Yes to the warning.
            if (MessageBox.Show(Strings.PKLoadTestWarning, Strings.PKLoadTestWarningBoxTitle, MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
            {
                RunNativeImageTest(true);
            }
        }

        /// <summary>
        /// Displays form that allows user to examine the results of the individual DLLs that make up the group.
        /// </summary>
        /// <param name="GroupToLoad">The collection of PK DLLs that have been tested</param>
        private void LaunchPKViewer(PKDLLGroup GroupToLoad)
        {
            FormPKNativeImagesViewer pkViewer = new FormPKNativeImagesViewer(GroupToLoad);
            pkViewer.Icon = this.Icon;
            pkViewer.ShowDialog();
        }

        /// <summary>
        /// Opens the relevant results viewer form when the item is double clicked.
        /// PK groups will trigger the PK viewer.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void listView1_DoubleClick(object sender, EventArgs e)
        {
            // Only PK rows carry a Tag, so other rows do nothing on double-click.
            if ((lvMainResults.SelectedItems.Count > 0) && lvMainResults.SelectedItems[0].Tag != null)
            {
                PKDLLGroup oGroup = ((PKDLLGroup)(lvMainResults.SelectedItems[0].Tag));
                LaunchPKViewer(oGroup);
            }
        }

        /// <summary>
        /// Provides logic for enabling the button to view test results only when there are applicable results that can be shown.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void lvMainResults_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The view button is enabled only for a selected row in the PK group, which is the
            // only kind with a PKDLLGroup to show.
            if (lvMainResults.SelectedItems.Count > 0 && lvMainResults.SelectedItems[0].Group == lvMainResults.Groups["PK"])
            {
                this.btnViewPKResults.Enabled = true;
            }
            else
            {
                this.btnViewPKResults.Enabled = false;
            }
        }

        /// <summary>
        /// Opens the PK created results viewer when the button is clicked.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void btnViewPKResults_Click(object sender, EventArgs e)
        {
            if ((lvMainResults.SelectedItems.Count > 0) && lvMainResults.SelectedItems[0].Tag != null)
            {
                PKDLLGroup oGroup = ((PKDLLGroup)(lvMainResults.SelectedItems[0].Tag));
                LaunchPKViewer(oGroup);
            }
        }

        /// <summary>
        /// Closes the form when Close is clicked.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
