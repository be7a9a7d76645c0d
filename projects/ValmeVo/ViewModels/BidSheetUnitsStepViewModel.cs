/*
 * Shows the units step, which lists the windowsets available for the bid sheet and records which
 * ones are selected. The first load creates one configurator and, for each allowed brand, fetches
 * its windowsets, passes them through a custom filtering function and optionally renames them by
 * series, skipping any brand whose calls fail. Every loaded windowset is subscribed so that
 * selection changes rewrite the bid sheet's SelectedWindowsets and clear its dimension and
 * question choices. SearchWindowsets copies a filtered, WSID-ordered subset of Windowsets into
 * WindowsetsToDisplay, which is also what readiness is checked against.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;
using TormeVex.Brands;
using TormeVex.NameValue;
using ZALDETIA.ErrorHandler;
using ZALDETIA.ErrorHandler.ClassError;
using ValmeVoTypes;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Input;

namespace ValmeVo.ViewModels
{
    public class BidSheetUnitsStepViewModel : ABidSheetStepViewModelBase
    {
        List<int>             m_iBrandList              = null;
        /// <summary>
        /// Changing this raises PropertyChanged only for CanSearch; the display changes only when a
        /// search runs.
        /// </summary>
        string                m_sWindowsetNameForSearching;
        /// <summary>
        /// Becomes true after the first search with text and is never reset, so CanSearch stays
        /// true once the box is cleared, letting an empty search bring back the full list.
        /// </summary>
        bool                  m_bSearchPerformed        = false;

        public override string DisplayName { get { return "Units"; } }

        public BidSheetUnitsStepViewModel(BidSheet bidSheet)
        {
            m_bidSheet = bidSheet;
            m_oAppObject = bidSheet.AppObject;
            m_gClientId = bidSheet.ClientID;
            m_oVersionInfo = bidSheet.VersionInfo;

            m_isActive = true; //always active

            JumpToStepCommand = new RelayCommand(JumpToStep, CanJumpToStep);

            Windowsets = new List<BidSheetWindowset>();
            WindowsetsToDisplay = new ObservableCollection<BidSheetWindowset>();

            SearchCommand = new RelayCommand(SearchWindowsets);
        }

        public override bool IsValidToAdvance()
        {
            // Only displayed windowsets are checked, so a selection hidden by the current filter
            // does not make the step ready, even though it stays in the bid sheet's
            // SelectedWindowsets.
            IsReady = WindowsetsToDisplay.Any(ws => ws.IsSelected);

            return IsReady;
        }
        /// <summary>
        /// Runs every time the step becomes current; the guard in LoadWindowSets keeps later calls
        /// from reloading.
        /// </summary>
        public override void LoadStep()
        {
            LoadWindowSets();
        }

        public List<BidSheetWindowset> Windowsets { get; set; }
        public ObservableCollection<BidSheetWindowset> WindowsetsToDisplay { get; set; }
        public string WindowsetNameForSearching
        {
            get { return m_sWindowsetNameForSearching; }
            set
            {
                if (value != m_sWindowsetNameForSearching)
                {
                    m_sWindowsetNameForSearching = value;
                    OnPropertyChanged("CanSearch");
                }
            }
        }
        public ICommand SearchCommand { get; set; }
        public bool CanSearch
        {
            get
            {
                return (!string.IsNullOrEmpty(m_sWindowsetNameForSearching) || m_bSearchPerformed);
            }
        }

        private void LoadWindowSets()
        {
            //only load the windowsets once, if needed
            if (Windowsets.Count > 0) return;

            // One configurator, built on a quote with the bid sheet's effective date, serves every
            // brand.
            CallConfigurator callConfigurator = GetCallConfigurator();
            List<int> iBadBrandList = new List<int>();
            m_iBrandList = m_oAppObject.DataAccess.GetBrandsAllowed(BrandFilterType.btAll, m_oAppObject.User.UserID, m_gClientId, false);
            var oClient = new TormeVex.ClientInfo();
            // Built once and passed to both the filtering and the renaming functions for every
            // brand.
            PopulateClientExtraFields(oClient);
            // Each brand has its own series caches, because series names and renames come from
            // that brand's configurator.
            // No list (null) means no restriction, as the other callers of GetBrandsAllowed read it: every brand.
            foreach (int iBrandID in m_iBrandList ?? m_oAppObject.DataAccess.GetAllBrands(false).Select(b => b.BrandID).ToList())
            {
                Dictionary<int, string> dicWSIDSeriesName = new Dictionary<int, string>();
                Dictionary<string, string> dicSeriesNameRenamedSeriesName = new Dictionary<string, string>();
                bool bEnableWindowSetBidSheetsRenaming = false;

                try
                {
                    // Filled by reference in GetWindowsetsForPKTesting; if it stays null, the
                    // foreach below throws and the outer catch drops this brand.
                    NameIDList aWindowsetsForPKT = null;
                    try
                    {
                        // The only way this throws is if the configurator has a syntax error in the vb program code. Very unlikely but this keeps us from dying
                        var oRenamingFlag = new WindowSetBidSheetsRenamingFlag();
                        // The flag object in the argument array is read back afterwards, so the
                        // custom function reports through its property.
                        callConfigurator.RunCustomPKFunction(iBrandID, TormeVex.Constants.EXTAPPPK_GENERICLIBRARY, "GetWindowSetRenamingFlag", false, new object[] { oRenamingFlag });
                        bEnableWindowSetBidSheetsRenaming = oRenamingFlag.WindowSetBidSheetsRenamingEnabled;
                    }
                    catch
                    {
                        bEnableWindowSetBidSheetsRenaming = false;
                    }                

                    // An exception here goes to the outer catch, which skips only this brand;
                    // windowsets from earlier brands stay.
                    callConfigurator.GetWindowsetsForPKTesting(iBrandID, ref aWindowsetsForPKT);

                    try
                    {
                        // The list is not reassigned after this call, so any filtering must change
                        // that same list object.
                        callConfigurator.RunCustomPKFunction(iBrandID, TormeVex.Constants.EXTAPPPK_GENERICLIBRARY, "FilteringWindowsets", false, new object[] { oClient, aWindowsetsForPKT });
                    }
                    catch
                    {
                        //who cares.... just show all windowsets
                    }

                    foreach (NameID oNameID in aWindowsetsForPKT)
                    {
                        var bswToAdd = new BidSheetWindowset { WSID = oNameID.ID, Name = oNameID.Name, BrandID = iBrandID };

                        if (bEnableWindowSetBidSheetsRenaming)
                        {
                            try
                            {
                                string sRenamedSeriesName = string.Empty;
                                string sSeriesName = string.Empty;

                                // A WSID already in the cache reuses its series name and any
                                // cached rename without calling the configurator.
                                if (dicWSIDSeriesName.ContainsKey(bswToAdd.WSID))
                                {
                                    sSeriesName = dicWSIDSeriesName[bswToAdd.WSID];
                                    if (dicSeriesNameRenamedSeriesName.ContainsKey(sSeriesName))
                                    {
                                        sRenamedSeriesName = dicSeriesNameRenamedSeriesName[sSeriesName];
                                    }
                                }
                                else
                                {
                                    // The whole dictionary is passed, so one call can record
                                    // series names for several WSIDs; if this WSID is not added,
                                    // the name stays unchanged.
                                    callConfigurator.RunCustomPKFunction(iBrandID, TormeVex.Constants.EXTAPPPK_GENERICLIBRARY, "GetWindowsetSeriesName", false, new object[]{bswToAdd.WSID, dicWSIDSeriesName});

                                    if (dicWSIDSeriesName.ContainsKey(bswToAdd.WSID))
                                    {
                                        sSeriesName = dicWSIDSeriesName[bswToAdd.WSID];

                                        WindowSetBidSheetsRenamingParameter oParameter = new WindowSetBidSheetsRenamingParameter();
                                        oParameter.SeriesName = sSeriesName;

                                        callConfigurator.RunCustomPKFunction(iBrandID, TormeVex.Constants.EXTAPPPK_GENERICLIBRARY, "GetRenamedWindowSetName", false, new object[]{oClient, oParameter});

                                        sRenamedSeriesName = oParameter.RenamedSeriesName;
                                        // Another WSID may already have cached this series, and
                                        // adding the key again would throw ArgumentException.
                                        if(!dicSeriesNameRenamedSeriesName.ContainsKey(sSeriesName))
                                        {
                                            dicSeriesNameRenamedSeriesName.Add(sSeriesName, sRenamedSeriesName);
                                        }                                        
                                    }
                                }

                                if(!string.IsNullOrEmpty(sRenamedSeriesName))
                                {
                                    // Replace is case-sensitive and replaces every occurrence:
                                    // with series "Alpha" renamed to "Beta", "Alpha 200 Alpha"
                                    // becomes "Beta 200 Beta".
                                    bswToAdd.Name = bswToAdd.Name.Replace(sSeriesName, sRenamedSeriesName);
                                }                               
                            }
                            catch
                            {
                                //who cares.... just show  WindowSet original names
                            }
                        }

                        // Each windowset is subscribed once, since the list is filled only once.
                        bswToAdd.PropertyChanged += OnWindowsetSelectedChanged;
                        Windowsets.Add(bswToAdd);
                    }
                }
                catch
                {
                    // we don't want to show this error for the client. We just don't show the windowsets if we cannot get them from the VB program
                }
            }
            // Applies any search text entered before loading to the first display.
            SearchWindowsets();
            if (iBadBrandList.Count > 0)
            {
                var aBrandsList = new StringBuilder("The following brands were not able to be loaded. Units will not be available for these brands.");
                aBrandsList.AppendLine();
                foreach (int iBrandId in iBadBrandList)
                {
                    aBrandsList.AppendLine(iBrandId.ToString());
                }
                System.Windows.MessageBox.Show(aBrandsList.ToString());
            }
        }

        /// <summary>
        /// Fills the client ID, name, eight extra fields and the integration ID, each read with a
        /// separate DataAccess call.
        /// </summary>
        private void PopulateClientExtraFields(TormeVex.ClientInfo client)
        {
            client.ClientID = m_gClientId;
            client.ClientName = m_oAppObject.DataAccess.GetClientName(m_gClientId);

            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSPRICINGTEAMID, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSPRICINGTEAMID));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSAPPLICATIONTYPE, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSAPPLICATIONTYPE));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSACTIVEDIRECTORYSECURITYGROUP, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSACTIVEDIRECTORYSECURITYGROUP));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSCUSTOMERPRICINGSTRUCTURE, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSCUSTOMERPRICINGSTRUCTURE));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSCUSTOMERTYPEID, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSCUSTOMERTYPEID));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSDUNSNUMBER, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSDUNSNUMBER));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSDESIGNATION, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSDESIGNATION));
            client.set_ExtraField(TormeVex.Constants.EXTRAFIELDCLIENTSPKTCHANNELSEGMENTEQ, m_oAppObject.DataAccess.GetClientExtraField(m_gClientId, TormeVex.Constants.EXTRAFIELDCLIENTSPKTCHANNELSEGMENTEQ));
 
            client.IntegrationID = m_oAppObject.DataAccess.GetClientIntegrationID(m_gClientId);
        }

        private void SearchWindowsets()
        {
            // The collection is rebuilt item by item, so bound views get one change notification
            // per added windowset.
            this.WindowsetsToDisplay.Clear();

            //if no value is entered, load everything        
            if (!string.IsNullOrEmpty(WindowsetNameForSearching))
            {
                // Every asterisk is removed, not just the outer ones: "*dbl*" matches names
                // containing "dbl", a lone "*" matches all names, and "a*b*" becomes a prefix
                // search for "ab".
                if (WindowsetNameForSearching.StartsWith("*") && WindowsetNameForSearching.EndsWith("*"))
                {
                    string temp = WindowsetNameForSearching.Replace("*", string.Empty).ToLower();
                    Windowsets.FindAll(ws => ws.Name.ToLower().Contains(temp)).OrderBy(ws => ws.WSID).ToList().ForEach(x => WindowsetsToDisplay.Add(x));
                }
                else if (WindowsetNameForSearching.StartsWith("*"))
                {
                    string temp = WindowsetNameForSearching.Replace("*", string.Empty).ToLower();
                    Windowsets.FindAll(ws => ws.Name.ToLower().EndsWith(temp)).OrderBy(ws => ws.WSID).ToList().ForEach(x => WindowsetsToDisplay.Add(x));
                }
                else if (WindowsetNameForSearching.EndsWith("*"))
                {
                    string temp = WindowsetNameForSearching.Replace("*", string.Empty).ToLower();
                    Windowsets.FindAll(ws => ws.Name.ToLower().StartsWith(temp)).OrderBy(ws => ws.WSID).ToList().ForEach(x => WindowsetsToDisplay.Add(x));
                }
                else //exact match
                {
                    // Case-insensitive whole-name match; every branch orders its results by WSID.
                    Windowsets.FindAll(ws => ws.Name.ToLower() == WindowsetNameForSearching.ToLower()).OrderBy(ws => ws.WSID).ToList().ForEach(x => WindowsetsToDisplay.Add(x));
                }
                m_bSearchPerformed = true;
            }
            else
            {
                Windowsets.OrderBy(ws => ws.WSID).ToList().ForEach(x => WindowsetsToDisplay.Add(x));
            }
        }

        /// <summary>
        /// Each selection change rebuilds the bid sheet's selection from all loaded windowsets and
        /// discards any chosen dimensions and questions.
        /// </summary>
        private void OnWindowsetSelectedChanged(object sender, PropertyChangedEventArgs e)
        {
            // All loaded windowsets are gathered, so a selected one hidden by the filter stays in
            // the bid sheet's selection.
            if (e.PropertyName == "IsSelected")
            {
                m_bidSheet.SelectedWindowsets = Windowsets.FindAll(ws => ws.IsSelected);

                // when the selected windowset changes
                if (this.m_bidSheet.HasDimensionsSelected() || this.m_bidSheet.HasQuestionsSelected())
                {
                    this.m_bidSheet.ClearSelectedDimensions();
                    this.m_bidSheet.ClearSelectedQuestions();

                    CommandManager.InvalidateRequerySuggested();// this is done to requery all commands once,
                                                                // when the selected dimensions change to disable the next tab if this step is not completed
                }
            }
        }
        public void WindowsetNameKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // When the box is empty and no search has run yet, CanSearch is false and Return does
            // nothing; after a search, Return on an empty box shows everything.
            if (e.Key == System.Windows.Input.Key.Return)
            {
                if (CanSearch)
                {
                    SearchWindowsets();
                }
            }
        }
    }
}
