/*
 * Runs a global series change, or a transformation into another target data source, on one line
 * item. The line item master is converted into a window group, a fresh group is built with each
 * windowset swapped for its target, and that group is converted back into a line item master.
 * ApplyGlobalChangesSeries drives the flow: it picks targets through GetTargetWSID or the
 * transformation mappings, rebuilds mulls and their window links, checks limitations and calls
 * ApplyGCSeriesPreferences to report unanswered or unsynced answers. Results go back through the
 * parameters object: the new LIM, an error message, PK update messages and, when
 * ShowAdditionalInfo is set, an XML report whose rows the preference checks append. The return
 * value is true only when the rebuild ran to the end with no blocking limitation.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Security.Permissions;
using System.Text;
using System.Xml;

using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.Billing;
using TormeVex.Preferences;
using TormeVex.Priceable;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.DataAccess;
using WeltaRia.DataAccess.Enterprise;
using WeltaRiaAppConfig;

using Data = WeltaRia.Data;
using WeltaRia.Data;

namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator
    {
        #region GlobalChangesAndTransformationRTQ_and_WG2

        //This is the main entry point for the GlobalChanges function that the RTQ will use.
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "This will be refactored eventually with the new P+ changes")]
        public bool ApplyGlobalChangesSeries(GlobalChangesSeriesParameters Params)
        {
            // Inputs are copied out of Params up front. The outputs (LIM, ErrorMessage, ResultXml,
            // PKUpdateMessages) are written back to the same object, so the caller reads results
            // from Params as well as from the boolean return.
            var LIM = Params.LIM;
            string Change = Params.Change;
            string sSeriesList = Params.SeriesList;
            // ErrorMessage starts as whatever the caller passed in. Failure paths overwrite it,
            // limitation messages are appended to it, and it is written back even on success.
            string ErrorMessage = Params.ErrorMessage;
            // A value above -1 sends every windowset to this one WSID and bypasses the series
            // lookup. It has no effect in the Transformation context, which takes targets from the
            // mappings.
            int SpecificWSID = Params.SpecificWSID;
            bool ShowAdditionalInfo = Params.ShowAdditionalInfo;
            bool DoUpdateLinesLogic = Params.DoUpdateLinesLogic;
            // The integer from Params is cast to the enum. Transformation makes the code take
            // targets from the final mappings and load windowsets from the target data access, and
            // it skips loading the series list.
            SynchronizationContext sContext = (SynchronizationContext)Params.SynchronizationContextInt;

            // The target data access and the final mapping dictionary are read only in the
            // Transformation context.
            IDataAccess oTargetDataAccess = m_oTargetDataAccess;
            Dictionary<AWindowset, TransformationMapping> dctFinalMappings = m_dctFinalMappings;

            // Stays empty unless ShowAdditionalInfo is set, so callers that did not ask for detail
            // get no XML even though the report is always built.
            string ResultXml = string.Empty;

            StringBuilder Content = new StringBuilder();

            // The writer is created outside the try so that the closing Result element and the
            // root end tag are written on every path, including caught exceptions.
            XmlWriter oXmlTextWriter = XmlWriter.Create(Content, XmlSettingHelper.GetSettings());
            oXmlTextWriter.WriteStartElement("GlobalChanges");

            // The report status moves from Successful to Unsuccessful on failures, or to
            // Incomplete inside ApplyGCSeriesPreferences. It is independent of bRetVal, which
            // stays false until the very end of the success path.
            string sResult = "Successful";
            bool bRetVal = false;
            // Set when a windowset cannot be mapped or when custom mull units block conversion. It
            // gates all mull rebuilding and the final LIM conversion.
            bool bUnableToConvertMappedWindsetExceptionOccured = false;
            // Checked once; when this permission is granted, limitations on the new group are
            // ignored entirely.
            bool bAllowHardLimitations = ValidateSecurity("AllowHardLimitations");
            // Filled by the preference checks and later merged into the new LIM's stop type.
            var eStopTypeForReturn = StopTypeEnum.NotStopped;
            
            try
            {
                // Paired with the call in the finally block, so whatever this true call switches
                // on is switched back off on every exit from the try.
                ModfifyPkErrorXML(true);

                //1) convert the LIM into a WG
                Convertor convertor = GetConvertor();

                // PK update checking runs only when both the update-lines logic and the config
                // warning flag are set. Preferences are passed only when the config applies them
                // to lost answers, otherwise null. IDs are reset only in the update-lines case.
                var converLimToWGParams = new ConvertLIMToWGParams()
                {
                    DataAccess = oDA,
                    ScreensRequired = bScreensRequired,
                    ParentConfiguratorType = ParentConfiguratorType,
                    CheckPKUpdate = DoUpdateLinesLogic && m_oAppConfigCP.DisplayWarningsOnPKUpdate,
                    Preferences =  oDA.ParadigmPlusAppConfig.ApplyPrefsToLostAnswersOnUpdate ? m_lPreferences : null,
                    ForCopy = false,
                    LoadAssessmentConfiguration = TQWinAssessmentTypes.None,
                    UpdateTheWorld = true,
                    ResetIDs = DoUpdateLinesLogic
                };
                // wgExisting is the source for the whole rebuild; only the separate new group is
                // later converted back into a LIM.
                AWindowGroup wgExisting = convertor.ConvertLIMToWG(LIM, converLimToWGParams);
                // The conversion fills PKUpdateMessages on its parameter object, and they are
                // handed back to the caller even if everything after this fails.
                Params.PKUpdateMessages = converLimToWGParams.PKUpdateMessages;
                
	            // In the Transformation context the list stays empty, because targets come from
	            // the mappings instead of series names.
	            SeriesList oSeriesList = new SeriesList();
                if (sContext != SynchronizationContext.Transformation)
                {
                    oSeriesList.LoadSerialization(sSeriesList,
                                                   wgExisting.ParadigmPlusAppConfig.UseProductGroupDates,
                                                   wgExisting.LibraryObject.clientInfo.ClientID);
                }
                // Proceeds unless the group has custom mull units outside a transformation; a
                // transformation continues even with custom mull units. The matching else branch
                // reports the manual-edit message.
                if (!(wgExisting.HasCustomMullUnits() && sContext != SynchronizationContext.Transformation))
                {
                    //Need to set the grilles back up before doing a draw because draw will calculate endwidth/height using grilles
                    wgExisting.DrawMe();
                    wgExisting.GrilleEngine.SetupSteps();
                    wgExisting.GrilleEngine.ApplyGrilles();
                    wgExisting.DrawMe();
                    AWindowGroup wgNew = null;
                    // Computed once after the group sync, from the existing group's config and its
                    // call-width check, then reused for every windowset. Call height, in contrast,
                    // is checked per windowset.
                    bool bCanSyncByCallWidth;

                    // Outside a transformation the new group comes from this configurator. In a
                    // transformation it is the target data access's standard group, and the
                    // existing group's library object is notified before any data is copied.
                    // AfterTransformation near the end closes this pairing.
                    if (sContext != SynchronizationContext.Transformation)
                    {
                        wgNew = (AWindowGroup)GetWindowGroup();
                    }
                    else
                    {
                        wgNew = (AWindowGroup)oTargetDataAccess.GetWindowGroupStandardObject();
                        var syncParams = new TransformationParameters();
                        syncParams.SourceWindowGroup = wgExisting;
                        syncParams.TargetWindowGroup = wgNew;
                        wgExisting.LibraryObject.BeforeTransformation(syncParams);

                    }

                    // The new group keeps the original line item master's ID and is marked as a
                    // global change before group data is synced into it.
                    wgNew.LineItemMasterID = LIM.LineItemMasterID;
                    wgNew.Context = WindowGroupContexts.GlobalChanges;
                    //2) Pull down the windgroup data from the database and sync the new Wg
                    SyncWindowGroupObject.SyncWindowgroupData(wgExisting,
                                                               wgNew,
                                                               LIM.Number,
                                                               bDebug,
                                                               bScreensRequired,
                                                               wgExisting.ParadigmPlusAppConfig.ShowWindowGroupDimensions,
                                                               sContext);
                    // Transformation also copies group-level properties on top of the plain group
                    // data sync.
                    if (sContext == SynchronizationContext.Transformation)
                    {
                        SyncWindowGroupObject.SyncWindowgroupPropertiesForTransformation(wgExisting, wgNew);
                    }
                    

                    // Is it ok for syncing call height?
                    bCanSyncByCallWidth = wgExisting.ParadigmPlusAppConfig.AllowSyncingByCallSize
                                          && SyncWindowSetObjects.CanSyncByCallWidth(wgExisting,
                                                                                      wgExisting.ParadigmPlusAppConfig.
                                                                                          CustomDimensionNameWidth,
                                                                                      true);

                    //3) For each Windowset in the new, find and run the matching windowset
                    foreach (AWindowset wsExisting in wgExisting.WindowSets)
                    {
                        // ExistingWSID stays fixed. TargetWSID starts at -1, which means not found
                        // unless one of the branches below assigns it.
                        int ExistingWSID = wsExisting.WSID; //selected series starts with this window series
                        int TargetWSID = -1; //this will change with series changes

                        if (sContext == SynchronizationContext.Transformation)
                        {
                            // The first mapping whose SourceWSID matches wins. With no match
                            // TargetWSID stays -1 and the check below fails the change.
                            foreach (TransformationMapping tm in dctFinalMappings.Values)
                                if (tm.SourceWSID == wsExisting.WSID)
                                {
                                    TargetWSID = tm.TargetWSID;
                                    break;
                                }
                        }
                        else
                        {
                            if (SpecificWSID > -1)
                                TargetWSID = SpecificWSID;
                            else
                            {
                                // GetTargetWSID gives the series-list match, or -1. The existing
                                // windowset's library object then sees that value through the
                                // mapping parameters, and whatever TargetWSID it leaves there is
                                // the value used.
                                TargetWSID = GetTargetWSID(ExistingWSID, Change,
                                                           oSeriesList, CurrentBrandID);
                                var mappingsParams = new OverrideSeriesChangeMappingParameters(wsExisting, Change, TargetWSID);
                                wsExisting.LibraryObject.OverrideSeriesChangeMapping(mappingsParams);
                                TargetWSID = mappingsParams.TargetWSID;
                            }
                        }
                        // Any break out of this loop leaves wgNew with only the windowsets added
                        // so far. The failure flag then skips the mull rebuild and the LIM
                        // conversion, so Params.LIM keeps the input line.
                        if (TargetWSID == -1)
                        {
                            //unable to convert error
                            ErrorMessage = Strings.UnableToConvertThisUnitThereIsNoMatchingUnitInTheSelectedSeries;

                            sResult = "Unsuccessful";
                            bRetVal = false;
                            bUnableToConvertMappedWindsetExceptionOccured = true;
                            break;
                        }
                        
                        if (sContext == SynchronizationContext.Transformation)
                        {
                            // In a transformation the windowset is loaded from the target data
                            // access and is added even when its WSID equals the source WSID.
                            AWindowset wsNew = (AWindowset)oTargetDataAccess.GetWindowSet(TargetWSID, false);
                            if (wsNew != null)
                            {
                                // The windowset is added before its data is synced, so the order
                                // of wgNew.WindowSets follows the existing windowsets.
                                wgNew.WindowSets.Add(wsNew);

                                // Is it ok for syncing call height?
                                bool bCanSyncByCallHeight = wgExisting.ParadigmPlusAppConfig.AllowSyncingByCallSize
                                                            && SyncWindowSetObjects.CanSyncByCallHeight(wsExisting,
                                                                                                         wgExisting.ParadigmPlusAppConfig.
                                                                                                             CustomDimensionNameHeight);

                                // Syncs the existing windowset into wsNew using the custom width
                                // and height dimension names and both call-size flags. wsNew is
                                // passed by ref, so the sync may hand back a different instance.
                                SyncWindowSetObjects.SyncWindowSetData(wgNew,
                                                                        wsExisting, ref wsNew, true,
                                                                        wgExisting.ParadigmPlusAppConfig.
                                                                            CustomDimensionNameWidth,
                                                                        wgExisting.ParadigmPlusAppConfig.
                                                                            CustomDimensionNameHeight,
                                                                        bCanSyncByCallWidth,
                                                                        bCanSyncByCallHeight, sContext);
                                // Transformation also copies windowset-level properties, matching
                                // the group-level step above.
                                SyncWindowSetObjects.SyncWindowsetPropertiesForTransformation(wsExisting, wsNew);
                                // Skips the non-transformation check below, which would otherwise
                                // reject an unchanged WSID as already in the product.
                                continue;
                            }

                            // Reached when the target data access has no windowset for the mapped
                            // WSID.
                            ErrorMessage = string.Format(Strings.UnableToConvertThisUnitThereIsNoMatchingUnitInTheSelectedSeries,
                                                         TargetWSID);
                            sResult = "Unsuccessful";
                            bRetVal = false;
                            bUnableToConvertMappedWindsetExceptionOccured = true;
                            break;
                        }

                        // A different target always proceeds. The same target proceeds only when
                        // SameSeriesChangeOK is set in config; otherwise the last block reports
                        // that the unit is already in the desired product. Example: existing 120
                        // and target 120 with the flag off fails the whole change.
                        if (ExistingWSID != TargetWSID || wgExisting.ParadigmPlusAppConfig.SameSeriesChangeOK)
                        {
                            // Outside a transformation the windowset comes from the configurator's
                            // own data access, oDA.
                            AWindowset wsNew = (AWindowset)oDA.GetWindowSet(TargetWSID, false);
                            if (wsNew != null)
                            {
                                wgNew.WindowSets.Add(wsNew);

                                // Is it ok for syncing call height?
                                bool bCanSyncByCallHeight = wgExisting.ParadigmPlusAppConfig.AllowSyncingByCallSize &&
                                                             SyncWindowSetObjects.CanSyncByCallHeight(wsExisting,
                                                                                                       wgExisting.ParadigmPlusAppConfig.
                                                                                                           CustomDimensionNameHeight);
                                SyncWindowSetObjects.SyncWindowSetData(wgNew,
                                                                        wsExisting, ref wsNew, true,
                                                                        wgExisting.ParadigmPlusAppConfig.
                                                                            CustomDimensionNameWidth,
                                                                        wgExisting.ParadigmPlusAppConfig.
                                                                            CustomDimensionNameHeight,
                                                                        bCanSyncByCallWidth,
                                                                        bCanSyncByCallHeight, sContext);
                                // Each iteration either continues here or in the transformation
                                // branch, or breaks. A loop that finishes therefore leaves wgNew
                                // with one windowset per existing windowset, in the same order.
                                continue;
                            }

                            // The target WSID was found, but the data access returned no windowset
                            // for it.
                            ErrorMessage = string.Format(Strings.UnableToConvertThisUnitTargetWindowset0DoesNotExist,
                                                         TargetWSID);
                            sResult = "Unsuccessful";
                            bRetVal = false;
                            bUnableToConvertMappedWindsetExceptionOccured = true;
                            break;
                        }
                        // Reached only when the target equals the current WSID and same-series
                        // changes are not allowed.
                        sResult = "Unsuccessful";
                        ErrorMessage = Strings.UnitIsAlreadyInTheDesiredProduct;
                        bRetVal = false;
                        bUnableToConvertMappedWindsetExceptionOccured = true;
                        break;
                    }
                    
                    //Sync up the mull lists in the new wg and its windowsets (horiz and vert)
                    //Start with horiz mulls on the wg and the sets.  Once that is done, set the vert 
                    // mulls on the new wg to horiz mulls in the new one.  This is so we can loop throug 
                    // each wg's vert mulls and have access to the vert mulls for a given set in new too.
                    if (!bUnableToConvertMappedWindsetExceptionOccured)
                    {
                        // The group-level mull list is rebuilt from scratch. Each existing group
                        // mull gets a new mull taken from one parent windowset, chosen by window
                        // position.
                        wgNew.mulls.Clear();
                        foreach (Mull mExisting in wgExisting.mulls)
                        {
                            // For a horizontal mull the parent is the windowset that owns the
                            // window with the smallest StartX among the windows listing this mull
                            // in TopMulls. Example: windows at StartX 0 and 30 both list it, so
                            // the windowset of the StartX 0 window is used.
                            if (mExisting.MullOrientation == MullOrientations.Horizontal)
                            {
                                // This part gets the horiz mull that is on top of the window at the top, in the wg
                                AWindowset wsParentExisting = null;
                                float wsTopEdge = float.MaxValue;
                                foreach (AWindowset ws in wgExisting.WindowSets)
                                {
                                    foreach (AWindow wind in ws.Windows)
                                    {
                                        if (wind.TopMulls.Contains(mExisting) && wind.StartX < wsTopEdge)
                                        {
                                            wsTopEdge = wind.StartX;
                                            wsParentExisting = ws;
                                        }
                                    }
                                }
                                // float.MaxValue marks not found. A group mull that no window
                                // lists throws here, and the generic catch turns that into the
                                // error text.
                                if (wsTopEdge != float.MaxValue)
                                {
                                    Mull mNew = null;
                                    // The mapping loop has no break, so the last mapping whose
                                    // source matches decides the target mull; if none matches,
                                    // mNew stays null and null is added. Only the
                                    // non-transformation branch copies the existing MullID onto
                                    // the new mull.
                                    if (sContext == SynchronizationContext.Transformation)
                                    {
                                        foreach (TransformationMapping tm in dctFinalMappings.Values)
                                            if (tm.SourceWSID == wsParentExisting.WSID)
                                                mNew = (Mull)oTargetDataAccess.GetWindowSetHMull(tm.TargetWSID);
                                    }
                                    else
                                    {
                                        // The new mull comes from the existing group's data access
                                        // for the parent's WSID and takes over the existing MullID
                                        // for the window linking below.
                                        mNew = (Mull)wgExisting.DataAccess.GetWindowSetHMull(wsParentExisting.WSID);
                                        mNew.MullID = mExisting.MullID;
                                    }
                                    wgNew.mulls.Add(mNew);
                                }
                                else
                                {
                                    throw new Exception(Strings.AMullNnTheWindowgroupCouldntBeFoundOnAnyWindows);
                                }
                            }
                            else if (mExisting.MullOrientation == MullOrientations.Vertical)
                            {
                                // This part gets the vert mull that is on the right of the rightmost window 
                                AWindowset wsParentExisting = null;
                                // For a vertical mull the parent is the windowset whose window
                                // reaches furthest by StartY plus Height, among the windows
                                // listing this mull in RightMulls. Example: windows at StartY 0
                                // with height 30 and at StartY 30 with height 20 give 30 and 50,
                                // so the second window's windowset is used. float.MinValue marks
                                // not found.
                                float wsRightSide = float.MinValue;
                                foreach (AWindowset ws in wgExisting.WindowSets)
                                {
                                    foreach (AWindow wind in ws.Windows)
                                    {
                                        if (wind.RightMulls.Contains(mExisting) && (wind.StartY + wind.Height > wsRightSide))
                                        {
                                            wsRightSide = wind.StartY + wind.Height;
                                            wsParentExisting = ws;
                                        }
                                    }
                                }
                                if (wsRightSide != float.MinValue)
                                {
                                    Mull mNew = null;
                                    if (sContext == SynchronizationContext.Transformation)
                                    {
                                        // The same last-match mapping rule as for horizontal mulls
                                        // applies here.
                                        foreach (TransformationMapping tm in dctFinalMappings.Values)
                                            if (tm.SourceWSID == wsParentExisting.WSID)
                                                mNew = (Mull)oTargetDataAccess.GetWindowSetVMull(tm.TargetWSID);
                                    }
                                    else
                                    {
                                        // Same as the horizontal case, but with the windowset's
                                        // vertical mull.
                                        mNew = (Mull)wgExisting.DataAccess.GetWindowSetVMull(wsParentExisting.WSID);
                                        mNew.MullID = mExisting.MullID;
                                    }
                                    wgNew.mulls.Add(mNew);
                                }
                                else
                                {
                                    throw new Exception(Strings.AMullNnTheWindowgroupCouldntBeFoundOnAnyWindows);
                                }
                            }
                        }

                        // Windowsets are paired by index, which relies on wgNew holding one
                        // windowset per existing windowset in the same order.
                        for (int WSIndex = 0; WSIndex < wgNew.WindowSets.Count; WSIndex++)
                        {
                            AWindowset wsNew = wgNew.WindowSets[WSIndex];
                            AWindowset wsExisting = wgExisting.WindowSets[WSIndex];

                            // Mulls               
                            ////now bottommulls
                            foreach (Mull mExisting in wsExisting.BottomMulls)
                            {
                                // Each bottom mull of the existing windowset gets a fresh
                                // horizontal mull for the new WSID. A null result leaves that mull
                                // unsynced.
                                Mull mNew = (Mull)wgNew.DataAccess.GetWindowSetHMull(wsNew.WSID);

                                if (mNew != null)
                                {
                                    if (wgNew.LibraryObject != null)
                                    {
                                        // When the library object is present, it brackets every
                                        // mull sync with before and after hooks. The same pattern
                                        // is used for right mulls and windowset mulls below.
                                        wgNew.LibraryObject.BeforeSyncMullData(new SeriesChangeSyncMullDataParameters(wgExisting, wgNew, mExisting, mNew, true));
                                    }
                                    // Only a sync reported as successful replaces the group entry
                                    // stored under the existing mull's MullID. PreviousBox is
                                    // copied either way.
                                    if (SyncMullObjects.SyncMullData(wgNew, mExisting, mNew, true))
                                    {
                                        wgNew.mulls[mExisting.MullID] = mNew;
                                    }

                                    if (wgNew.LibraryObject != null)
                                    {
                                        wgNew.LibraryObject.AfterSyncMullData(new SeriesChangeSyncMullDataParameters(wgExisting, wgNew, mExisting, mNew, true));
                                    }
                                    mNew.PreviousBox = mExisting.PreviousBox;
                                }
                            }

                            // Right (vertical) mulls are synced only when the config does not skip
                            // vertical mull sync. When it does, the next block keeps the new
                            // windowset's own vertical mulls.
                            if (!wgNew.ParadigmPlusAppConfig.SkipVerticalMullSyncOnSeriesChange)
                            {
                                foreach (Mull mExisting in wsExisting.RightMulls)
                                {
                                    Mull mNew = (Mull)wgNew.DataAccess.GetWindowSetVMull(wsNew.WSID);

                                    if (mNew != null)
                                    {
                                        if (wgNew.LibraryObject != null)
                                        {
                                            wgNew.LibraryObject.BeforeSyncMullData(new SeriesChangeSyncMullDataParameters(wgExisting, wgNew, mExisting, mNew, true));
                                        }
                                        if (SyncMullObjects.SyncMullData(wgNew, mExisting, mNew, true))
                                        {
                                            wgNew.mulls[mExisting.MullID] = mNew;
                                        }
                                        if (wgNew.LibraryObject != null)
                                        {
                                            wgNew.LibraryObject.AfterSyncMullData(new SeriesChangeSyncMullDataParameters(wgExisting, wgNew, mExisting, mNew, true));
                                        }
                                        mNew.PreviousBox = mExisting.PreviousBox;
                                    }
                                }
                            }

                            // -----------------------------------
                            // Add all the mulls in horizontal and vertical directions to the new WindowSet
                            // Handle secondary orientations
                            // Clear what was there before and re-assign
                            {
                                // Despite its name, this list collects the new windowset's
                                // vertical mulls, and only when vertical sync is skipped. They are
                                // put back after the clear, so skipping keeps the new series'
                                // vertical mulls.
                                MullList horizMulls = new MullList();


                                // Where applicable store the secondary vertical mull from the new windowset
                                if(wgNew.ParadigmPlusAppConfig.SkipVerticalMullSyncOnSeriesChange)
                                {
                                    foreach (Mull mNew in wsNew.mulls)
                                    {
                                        if (mNew.MullOrientation == MullOrientations.Vertical)
                                        {
                                            horizMulls.Add(mNew);
                                        }
                                    }
                                }

                                // After this clear, the windowset mull list holds only the
                                // preserved vertical mulls plus the mulls synced from the existing
                                // windowset below.
                                wsNew.mulls.Clear();

                                // Where applicable re-apply the secondary vertical mulls
                                if (horizMulls.Count > 0)
                                {
                                    foreach (Mull m in horizMulls)
                                    {
                                        wsNew.mulls.Add(m);
                                    }
                                }
                                 
                                // Each existing windowset mull is rebuilt by orientation:
                                // horizontal always, vertical only when vertical sync is not
                                // skipped. A mull whose sync fails is not added to the windowset
                                // list, but it still gets the after hook and PreviousBox.
                                foreach (Mull mExisting in wsExisting.mulls)
                                {
                                    // now all the top and bottom mulls get re-added
                                    // note that this includes what we Skipped Vertical Mull Sync On Series Change
                                    Mull mNew = null;
                                    switch (mExisting.MullOrientation)
                                    {
                                        case MullOrientations.Horizontal:
                                            mNew = (Mull)wgNew.DataAccess.GetWindowSetHMull(wsNew.WSID);
                                            break;
                                        case MullOrientations.Vertical:
                                            if (!wgNew.ParadigmPlusAppConfig.SkipVerticalMullSyncOnSeriesChange)
                                            {
                                                mNew = (Mull)wgNew.DataAccess.GetWindowSetVMull(wsNew.WSID);
                                            }
                                            break;
                                    }
                                    if (mNew != null)
                                    {
                                        if (wgNew.LibraryObject != null)
                                        {
                                            wgNew.LibraryObject.BeforeSyncMullData(new SeriesChangeSyncMullDataParameters(wgExisting, wgNew, mExisting, mNew, true));
                                        }
                                        if (SyncMullObjects.SyncMullData(wgNew, mExisting, mNew, true))
                                        {
                                            wgNew.mulls[mExisting.MullID] = mNew;
                                            wsNew.mulls.Add(mNew);
                                        }
                                        if (wgNew.LibraryObject != null)
                                        {
                                            wgNew.LibraryObject.AfterSyncMullData(new SeriesChangeSyncMullDataParameters(wgExisting, wgNew, mExisting, mNew, true));
                                        }
                                        mNew.PreviousBox = mExisting.PreviousBox;
                                    }
                                }
                            }
                            // Windows are paired by index up to the shorter list. Windows past
                            // that point, in either windowset, get no mull links here.
                            for (int x = 0; x < wsNew.Windows.Count && x < wsExisting.Windows.Count; x++)
                            {
                                AWindow winNew = wsNew.Windows[x];
                                AWindow winExisting = wsExisting.Windows[x];
                                //Link new wsnew with the new mulls
                                if ((winExisting.TopMull != null) && (WSIndex != wgNew.WindowSets.Count - 1)) //the last one has a top mul in odd configuations
                                {
                                    // Every link looks up wgNew.mulls by the existing mull's
                                    // MullID, so it depends on the entries stored under those IDs
                                    // above.
                                    winNew.TopMull = wgNew.mulls[winExisting.TopMull.MullID];
                                }

                                if (winExisting.BottomMull != null)
                                {
                                    winNew.BottomMull = wgNew.mulls[winExisting.BottomMull.MullID];
                                }
                                
                                // -----------------------------------
                                // Handle secondary orientation
                                if (!wgNew.ParadigmPlusAppConfig.SkipVerticalMullSyncOnSeriesChange)
                                {
                                    // Left and right links are assigned only when vertical mulls
                                    // were synced; otherwise they are not touched here.
                                    if (winExisting.RightMull != null)
                                    {
                                        winNew.RightMull = wgNew.mulls[winExisting.RightMull.MullID];
                                    }

                                    if (winExisting.LeftMull != null)
                                    {
                                        winNew.LeftMull = wgNew.mulls[winExisting.LeftMull.MullID];
                                    }
                                }
                            }

                            // Widths
                            if (!GeneralMath.EqualWithinFiveDecimals(wsNew.Width, wsExisting.Width))
                            {
                                // When the new windowset's width differs from the old one beyond
                                // five decimals, bottom mulls whose EndX equals the windowset's
                                // EndX are stretched by the difference. Example: old width 36 and
                                // new width 37.5, so such a mull grows by 1.5.
                                foreach (Mull mExisting in wsExisting.BottomMulls)
                                {
                                    if (GeneralMath.EqualWithinFiveDecimals(wsExisting.EndX, mExisting.EndX))
                                    {
                                        Mull mNew = wgNew.mulls[mExisting.MullID];

                                        if (mNew != null)
                                        {
                                            mNew.Width = mNew.Width + (wsNew.Width - wsExisting.Width);
                                        }
                                    }
                                }
                            }

                            // Heights
                            if (!wgNew.ParadigmPlusAppConfig.SkipVerticalMullSyncOnSeriesChange && 
                                !GeneralMath.EqualWithinFiveDecimals(wsNew.Height, wsExisting.Height))
                            {
                                // The same adjustment applies to heights on right mulls that end
                                // at the windowset's EndY, skipped entirely when vertical mull
                                // sync is skipped. Example: old height 48 and new height 47.25
                                // shrink such a mull by 0.75.
                                foreach (Mull mExisting in wsExisting.RightMulls)
                                {
                                    if (GeneralMath.EqualWithinFiveDecimals(wsExisting.EndY, mExisting.EndY))
                                    {
                                        Mull mNew = wgNew.mulls[mExisting.MullID];

                                        if (mNew != null)
                                        {
                                            mNew.Height = mNew.Height + (wsNew.Height - wsExisting.Height);
                                        }
                                    }
                                }
                            }
                        }
                        
                        // Once every windowset is rebuilt, mull-to-window references are reset on
                        // the group and start Y values recalculated before grille layouts are
                        // applied.
                        wgNew.ResetMullToWindowReferences();
                        wgNew.CalculateStartYs();
                        //Sync up the grillepatterns window by window
                        foreach (AWindowset ws in wgNew.WindowSets)
                        {
                            foreach (AWindow w in ws.Windows)
                            {
                                if (w.Grillepattern != null)
                                {
                                    // Only windows that carry a grille pattern get their layout
                                    // reapplied.
                                    w.Grillepattern.ApplyLayout();
                                }
                            }
                        }
                        // Every windowset is pointed at the new group before the mull window
                        // groups are recalculated.
                        foreach (AWindowset ws in wgNew.WindowSets)
                        {
                            ws.ParentWindowGroup = wgNew;
                        }

                        //Need to recalc the groups after the new windgroup has been filled up with stuff
                        wgNew.CalcMullWindowGroups(false);
                        // The freshly calculated mull window groups are synced against the
                        // existing group before the redraw that the limitation check relies on.
                        wgNew.SyncWindowGroups(wgExisting);
                        wgNew.DrawMe(); //refresh stuff for limitations
                        
                        bool bDoMessageForLims = false;
                        // Limitations block the change only when hard limitations are not allowed,
                        // and then only those whose level is not Correction. Each blocking message
                        // is appended on its own line. Example: one Correction and one other
                        // limitation give one appended message and an Unsuccessful result.
                        List<Limitations> oAL = wgNew.CalcAllLimitations(true, false);
                        if ((oAL != null && oAL.Count > 0) && !bAllowHardLimitations)
                        {
                            foreach (Limitations oLim in oAL)
                            {
                                if (oLim.LimitationLevel != LimitationLevels.Correction)
                                {
                                    ErrorMessage += oLim.Message + Environment.NewLine;
                                    bDoMessageForLims = true;
                                    sResult = "Unsuccessful";
                                }
                            }
                        }
                        // Preference checks run only when no limitation blocked, and only with a
                        // non-empty preference list or ShowAdditionalInfo, which is passed on as
                        // the detail flag.
                        if (!bDoMessageForLims)
                        {
                            if ((m_lPreferences != null && m_lPreferences.Count > 0) || ShowAdditionalInfo)
                            {
                                ApplyGCSeriesPreferences(wgNew, wgExisting, m_lPreferences, Change,
                                                          oXmlTextWriter, ShowAdditionalInfo, ref sResult,
                                                          ref eStopTypeForReturn);
                            }
                        }
                        
                        // A preference check can set the result to Incomplete while the return
                        // value is still true here; only a blocking limitation makes it false.
                        if (bDoMessageForLims)
                        {
                            bRetVal = false;
                        }
                        else
                        {
                            bRetVal = true;
                        }
                        // Start Ys are recalculated again only when DrawMe does not do it itself.
                        // The group is then drawn and its grilles are rebuilt last.
                        if (!wgNew.DrawMeUpdatesStartYs)
                        {
                            wgNew.CalculateStartYs();
                        }
                        wgNew.DrawMe();

                        //Need to set the grilles back up before doing a draw because draw will calculate endwidth/height using grilles
                        wgNew.GrilleEngine.SetupSteps();
                        wgNew.GrilleEngine.ApplyGrilles();

                        windowgroup = wgNew; //need to set this out in case we are creating a dnd which needs to be serialized
                        #region Transformation StockNBottomRail
                        // Closes the BeforeTransformation call made on the existing group's
                        // library object when the new group was created.
                        if (sContext == SynchronizationContext.Transformation)
                        {
                            var syncParams = new TransformationParameters ();
                            syncParams.SourceWindowGroup = wgExisting;
                            syncParams.TargetWindowGroup = wgNew;
                            wgExisting.LibraryObject.AfterTransformation(syncParams);
                        }

                        #endregion
                        //sync up the LIM from the new WG
                        clsLineItemMaster LIMNew = ConvertWGToLIMForExistingLine(LIM, wgNew, false, true, false, true, DoUpdateLinesLogic, DoUpdateLinesLogic, true, InitialConfigurationMethods.Use1to1Ratio, false, null, false);
                        // The new LIM is built from the new group. A Stop from the preference
                        // checks always wins, while StopUnlessForced is applied only if the new
                        // LIM is not already stopped. Example: StopUnlessForced with the LIM at
                        // NotStopped becomes StopUnlessForced; NotStopped from the checks never
                        // changes the LIM.
                        if ((eStopTypeForReturn == StopTypeEnum.StopUnlessForced && LIMNew.StopType == StopTypeEnum.NotStopped) || eStopTypeForReturn == StopTypeEnum.Stop)
                        {
                            LIMNew.StopType = eStopTypeForReturn;
                        }
                        // Params.LIM is replaced only on this path; every failure leaves the
                        // caller's original line item master in place.
                        Params.LIM = LIMNew;

                        #region Update Approval Option
                        // The existing group's forced approval setting carries over to this
                        // configurator only when it is something other than None.
                        if (wgExisting.ForceQuoteSpecialOrderApproval != QuoteSpecialOrderApprovalChanges.None)
                        {
                            this.ForceQuoteSpecialOrderApproval = wgExisting.ForceQuoteSpecialOrderApproval;
                        }
                        #endregion
                    }
                }
                else
                {
                    // Reached when the group has custom mull units outside a transformation.
                    // Nothing is converted, and Params.LIM is left as passed in.
                    ErrorMessage = Strings.UnableToConvertThisUnitACustomMulledWindowsetIsInTheConfigurationThisUnitMustBeManuallyEdited;
                    sResult = "Unsuccessful";
                    bRetVal = false;
                    bUnableToConvertMappedWindsetExceptionOccured = true;
                }
            }
            catch (MissingWindowsetException msex)
            {
                // The three specific exception types report only their message, and the Result
                // element is still written after the try.
                ErrorMessage = msex.Message;
                sResult = "Unsuccessful";
                bRetVal = false;
            }
            catch (MissingSeriesException mssex)
            {
                ErrorMessage = mssex.Message;
                sResult = "Unsuccessful";
                bRetVal = false;
            }
            catch (FilteredWindowsetException fwsex)
            {
                ErrorMessage = fwsex.Message;
                sResult = "Unsuccessful";
                bRetVal = false;
            }
            catch (Exception ex)
            {
                // Any other exception, including the unplaced-mull exceptions thrown above,
                // reports the full ToString text, which carries the exception type and stack
                // trace.
                ErrorMessage = ex.ToString();
                sResult = "Unsuccessful";
                bRetVal = false;
            }
            finally
            {
                ModfifyPkErrorXML(false);
            }

            // The Result element is always the last child of the GlobalChanges root, after any
            // rows the preference checks wrote.
            oXmlTextWriter.WriteStartElement("Result");
            oXmlTextWriter.WriteString(sResult);
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.Flush();
            oXmlTextWriter.Close();

            if (ShowAdditionalInfo)
            {
                ResultXml = Content.ToString();
            }

            // ErrorMessage and ResultXml are written back on every path; Params.LIM and
            // PKUpdateMessages were set earlier inside the try.
            Params.ErrorMessage = ErrorMessage;
            Params.ResultXml = ResultXml;
            return bRetVal;
        }

        /// <summary>
        /// Maps a WSID to its counterpart in the named series through a shared Switch value. The
        /// first pass finds the Switch of CurrentWSID, and the second finds the WSID in series
        /// sSeries with the same Switch. Example: WSID 101 has Switch S1 in its series and the
        /// target series lists (205, S1), so 205 is returned. The result is -1 when either step
        /// finds nothing.
        /// </summary>
        private int GetTargetWSID(int CurrentWSID, string sSeries, SeriesList sl, int BrandID)
        {
            int newWSID = -1;
            string Swit = null;
            bool bFound = false;
            foreach (Series s in sl)
            {
                // A series with BrandID -1 applies to every brand; otherwise its BrandID must
                // match. Only the first eligible series containing CurrentWSID supplies the
                // Switch.
                if (s.BrandID == -1 || s.BrandID == BrandID)
                {
                    foreach (SeriesWSID swsid in s.WSIDList)
                    {
                        if (swsid.WSID == CurrentWSID)
                        {
                            Swit = swsid.Switch;
                            bFound = true;
                            break;
                        }
                    }
                    if (bFound)
                    {
                        break;
                    }
                }
            }
            if (Swit != null)
            {
                // The outer loop has no break, so when several eligible series share the target
                // name, the last one with a matching Switch decides. Name and Switch comparisons
                // are ordinal and case-sensitive.
                foreach (Series s in sl)
                {
                    if (s.Name == sSeries)
                    {
                        if (s.BrandID == -1 || s.BrandID == BrandID)
                        {
                            foreach (SeriesWSID swsid in s.WSIDList)
                            {
                                if (swsid.Switch == Swit)
                                {
                                    newWSID = swsid.WSID;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            return newWSID;
        }

        /// <summary>
        /// Walks the new and old groups in parallel by windowset index, reporting unanswered and
        /// unsynced answers as rows through UpdateGlobalChangesResult and raising the stop type. It
        /// then hands windows and wrapping questions to their own preference handlers. Each finding
        /// assigns eStopTypeForReturn outright, so the value left is the one from the last finding.
        /// In this method's own code, sResult changes only to Incomplete, and only for unanswered
        /// layout questions and dimensions.
        /// </summary>
        private void ApplyGCSeriesPreferences(AWindowGroup wgNew, AWindowGroup wgOld,
                                                clsPreferencesList alPreferences,
                                                string sNewSeries, XmlWriter oXmlTextWriter,
                                                bool bReturnDetail, ref string sResult,
                                                ref StopTypeEnum eStopTypeForReturn)
        {
            // The windowset and vertical mull flags are never reset once set, so every later index
            // counts as new too. The window flag is reset for each windowset.
            bool bWindowSetIsNewAndUnanswered = false;
            bool bWindowIsNewAndUnanswered = false;
            bool bVerticalMullIsNewAndUnanswered = false;

            AWindowset wsNew = null;
            for (int i = 0; i < wgNew.WindowSets.Count; i++)
            {
                wsNew = wgNew.WindowSets[i];
                // Flags the first new windowset past the old count. Example: 2 old and 3 new
                // windowsets flag index 2.
                if (wgOld.WindowSets.Count == i)
                {
                    bWindowSetIsNewAndUnanswered = true;
                }

                #region Layout, Linear and Kerb questions on wsets
                // Per-windowset comparisons run only with detail on and equal windowset counts,
                // which also keeps wgOld.WindowSets[i] in range.
                if (bReturnDetail && wgNew.WindowSets.Count == wgOld.WindowSets.Count)
                {
                    foreach (Question QuestOrig in wsNew.LayoutQuestions)
                    {
                        // The old question is found by BackendName in the old windowset at the
                        // same index.
                        Question QuestOld = (Question)wgOld.WindowSets[i].LayoutQuestions[QuestOrig.BackendName];

                        if (QuestOrig.Visible)
                        {
                            // An unanswered visible question is a hard Stop and makes the result
                            // Incomplete. An answered one is reported only when it is marked to
                            // sync on series change and the answers differ, and the row shows the
                            // defaulted current value.
                            if (QuestOrig.IsNotAnswered())
                            {
                                eStopTypeForReturn = StopTypeEnum.Stop;
                                sResult = "Incomplete";
                                UpdateGlobalChangesResult(oXmlTextWriter, QuestOrig.DisplayName,
                                                          string.Empty, "Unanswered", string.Empty);
                            } 
                            else if ((QuestOrig != null) && QuestOrig.SyncOnSeriesChange && SyncedQuestionAnswersDiffer(QuestOrig, QuestOld))
                            {
                                eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                                UpdateGlobalChangesResult(oXmlTextWriter, QuestOrig.DisplayName,
                                                          QuestOrig.CurrentStringValue, "Could Not Sync",
                                                          "Defaulted");
                            }
                        }
                    }
                }
                #endregion

                #region Dimensions on wsets
                if (bReturnDetail && wgNew.WindowSets.Count == wgOld.WindowSets.Count)
                {
                    foreach (Dimension DimOrig in wsNew.Dimensions)
                    {
                        //grab the same Orig one from the oldOne
                        Dimension DimOld = wgOld.WindowSets[i].Dimensions[DimOrig.BackendName];
                        if (DimOrig.Visible)
                        {
                            // Dimensions follow the same rule, except that every answered visible
                            // dimension is compared, with no sync-on-change flag, and the
                            // comparison gets the old group's config.
                            if (DimOrig.IsNotAnswered())
                            {
                                eStopTypeForReturn = StopTypeEnum.Stop;
                                UpdateGlobalChangesResult(oXmlTextWriter, DimOrig.DisplayName,
                                                          string.Empty,
                                                          "Unanswered", string.Empty);
                                sResult = "Incomplete";
                            }
                            else if (SyncedDimensionAnswersDiffer(DimOrig, DimOld, wgOld.ParadigmPlusAppConfig))
                            {
                                eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                                UpdateGlobalChangesResult(oXmlTextWriter, DimOrig.DisplayName,
                                                          DimOrig.Value.ToString(), "Could Not Sync",
                                                          "Defaulted");
                            }
                        }
                    }
                }
                #endregion

                #region Mulls
                if (bReturnDetail && wgNew.WindowSets.Count == wgOld.WindowSets.Count)
                {
                    // A changed mull count gives a single Mull Count row for the windowset; only
                    // equal counts get the pairwise check.
                    if (wsNew.mulls.Count != wgOld.WindowSets[i].mulls.Count)
                    {
                        eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                        //Message is "the number of mulls have changed in Windowset {0}"
                        string msg = string.Format(Strings.TheNumberOfMullsHaveChangedInWindowset0, wsNew.DisplayName);

                        //Updates the XML
                        UpdateGlobalChangesResult(oXmlTextWriter, "Mull Count", string.Empty, "Could Not Sync", msg);
                    }
                    else
                    {
                        Mull MullNew = null;
                        Mull MullOld = null;
                        for (int j = 0; j < wsNew.mulls.Count; j++)
                        {
                            MullNew = wsNew.mulls[j];
                            MullOld = wgOld.WindowSets[i].mulls[j];
                            // Mulls are compared by index. A missing answer on either side, or
                            // different answer BackendNames, counts as not synced. Example: both
                            // answered with the same BackendName gives no row.
                            if (MullNew.CurrentAnswer == null || MullOld.CurrentAnswer == null || MullNew.CurrentAnswer.BackendName != MullOld.CurrentAnswer.BackendName)
                            {
                                eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                                //Updates the XML
                                UpdateGlobalChangesResult(oXmlTextWriter, MullNew.DisplayName, string.Empty, "Could Not Sync", "Defaulted");
                            }
                        }
                    }
                }
                #endregion


                #region Windows
                AWindow wNew = null;
                AWindow wOld = null;
                bWindowIsNewAndUnanswered = false;
                // Windows past the old windowset's window count, and every window of a new
                // windowset, go through with wOld null. Example: an old windowset with 2 windows
                // and a new one with 3, so window 2 is new.
                for (int j = 0; j < wsNew.Windows.Count; j++)
                {
                    wNew = wsNew.Windows[j];
                    // Once set, this flag stays set for the rest of this windowset, so
                    // every remaining window in it goes through as new and unanswered.
                    if ((bWindowSetIsNewAndUnanswered || wgOld.WindowSets[i].Windows.Count == j))
                    {
                        bWindowIsNewAndUnanswered = true;
                        wOld = null;
                    }
                    // The windowset flag is tested first in the condition above, so a new
                    // windowset never indexes wgOld.WindowSets[i].
                    if (!bWindowIsNewAndUnanswered)
                    {
                        wOld = wgOld.WindowSets[i].Windows[j];
                    }
                    // Each window pair goes to the window-level overload with the shared result
                    // and stop type passed by ref, so its findings merge with the ones here.
                    ApplyGCSeriesPreferences(wNew, wOld, alPreferences, sNewSeries,
                                              oXmlTextWriter, bReturnDetail, ref sResult,
                                              ref eStopTypeForReturn, bWindowIsNewAndUnanswered);
                }
                #endregion
                // With detail on, each new windowset gets a more-windows row and raises
                // StopUnlessForced. An existing windowset whose old counterpart had more windows
                // gets a fewer-windows row, for example 4 old windows against 3 new.
                if (bReturnDetail)
                {
                    if (bWindowSetIsNewAndUnanswered)
                    {
                        eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                        //Message is "The current unit {0} has more windows than the original"
                        string msg = string.Format(Strings.TheCurrentUnit0HasMoreWindowsThanTheOriginal, wsNew.Name);
                        //Updates the XML
                        UpdateGlobalChangesResult(oXmlTextWriter, "General", string.Empty, msg, string.Empty);
                    }
                    else if (wgOld.WindowSets.Count > i && wgOld.WindowSets[i].Windows.Count > wsNew.Windows.Count)
                    {
                        eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                        //Message is "the current unit {0} has less windows than the original"
                        string msg = string.Format(Strings.TheCurrentUnit0HasFewerWindowsThanTheOriginal, wsNew.Name);

                        //Updates the XML
                        UpdateGlobalChangesResult(oXmlTextWriter, "General", string.Empty, msg, string.Empty);
                    }
                }
            }
            
            MullWindowGroupList vertMWGList;
            #region Mulls between windowsets
            // After the loop, the sticky windowset flag shows whether the new group had more
            // windowsets; fewer windowsets are detected by comparing counts.
            if (bReturnDetail)
            {
                if (bWindowSetIsNewAndUnanswered)
                {
                    eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                    string msg = Strings.TheCurrentUnitHasMoreWindowsetsThanTheOriginal;
                    UpdateGlobalChangesResult(oXmlTextWriter, "General", string.Empty, msg, string.Empty);
                }
                else if (wgOld.WindowSets.Count > wgNew.WindowSets.Count)
                {
                    eStopTypeForReturn = StopTypeEnum.StopUnlessForced;
                    string msg = Strings.TheCurrentUnitHasFewerWindowsetsThanTheOriginal;
                    UpdateGlobalChangesResult(oXmlTextWriter, "General", string.Empty, msg, string.Empty);
                }
            }
            #endregion

            #region Wrapping dimensions between window sets and between windows within the same set
            // Runs whether or not detail is on. The new group's vertical mull window groups are
            // paired by index with the old group's mullWindowGroups, and visible wrapping
            // questions that need it go to ApplyPreferenceToWrapQuestion.
            vertMWGList = wgNew.GetMullWindowGroups(true);
            AMullWindowGroup vertMWG = null;
            for (int i = 0; i < vertMWGList.Count; i++)
            {
                vertMWG = vertMWGList[i];

                // Sticky like the windowset flag: once the old list is exhausted, every later
                // group has no old counterpart and QGOld stays null.
                if (wgOld.mullWindowGroups.Count == i)
                {
                    bVerticalMullIsNewAndUnanswered = true;
                }

                if (vertMWG.WrappingDLL != null)
                {
                    foreach (QuestionGroup QG in vertMWG.WrappingDLL.QuestionGroups)
                    {
                        QuestionGroup QGOld = null;
                        if (!bVerticalMullIsNewAndUnanswered)
                        {
                            // The old question group is looked up by BackendName only when the old
                            // group has a wrapping object; otherwise the old question stays null.
                            if (wgOld.mullWindowGroups[i].WrappingDLL != null)
                            {
                                QGOld = wgOld.mullWindowGroups[i].WrappingDLL.QuestionGroups[QG.BackendName];
                            }
                        }

                        foreach (Question QuestNew in QG.Questions)
                        {
                            if (QuestNew.Visible)
                            {
                                Question QuestOld = null;
                                if (QGOld != null)
                                {
                                    QuestOld = (Question)QGOld.Questions[QuestNew.BackendName];
                                }

                                // Apply preferences to unanswered vert mulls
                                if (QuestNew.IsNotAnswered())
                                {
                                    // Unanswered questions are passed with false as the last
                                    // argument, and answered ones whose answers differ with true.
                                    // Answered questions that match are left alone.
                                    ApplyPreferenceToWrapQuestion(vertMWG.WrappingDLL, QuestNew, alPreferences,
                                        sNewSeries, oXmlTextWriter,
                                        bReturnDetail, ref sResult,
                                        ref eStopTypeForReturn, false);

                                }
                                    // Otherwise see if the **new** one differs
                                else if (SyncedQuestionAnswersDiffer(QuestNew, QuestOld))
                                {
                                    ApplyPreferenceToWrapQuestion(vertMWG.WrappingDLL, QuestNew, alPreferences,
                                        sNewSeries, oXmlTextWriter,
                                        bReturnDetail, ref sResult,
                                        ref eStopTypeForReturn, true);
                                }
                            }
                        }
                    }
                }
            }
            #endregion
        }

        #endregion GlobalChangesAndTransformationRTQ_and_WG2
    }
}
