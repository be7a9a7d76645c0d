/*
 * Launches configurators to create, build or extend quote line item masters and folds their
 * results back into the caller's objects. Each entry point resolves a ConfiguratorStruct and gets
 * either a string-serialized IConfigurator or an object-based IConfiguratorNoDomain from
 * RetrieveConfigurator. It then configures that configurator through SetupConfigurator, runs it
 * with the wait cursor cleared, reads its return code and releases it through CleanupIfNeeded or
 * Cleanup. A ReturnToCaller or ForceNomenclaturePKTest code hands the line to
 * DoSwitchConfigurators, which relaunches a configurator chosen from the line's own configurator
 * ID and recurses a bounded number of times. Successful lines then go through
 * UpdateConfiguratorData, UpdateLIs and the quote's managed accessories.
 */
#pragma warning disable IDE0005
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections.Generic;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.CustomerRelations;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using TormeVex.TouchQuote;
#pragma warning restore IDE0005

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    ///     Handles configurator selection, configurator launching, and formatting of input and output from the configurators.
    /// </summary>
    public partial class CallConfigurator : IDisposable
    {
        /// <summary>
        ///     Calls Multi New for a Line Item Master.
        /// </summary>
        /// <param name="Params">Parameters necessary to launch the configurator.</param>
        public bool NewLineItemMasterMulti(CallConfiguratorNewParams Params)
        {
            // Locals copy the flags out of Params. oLIMs is later replaced by the configurator's
            // returned list, while oLIM stays the template line that supplies ConfiguratorClass,
            // BrandID and the starting Number.
            LineItemMasterList oLIMs = Params.LineItemMasterList;
            clsLineItemMaster oLIM = Params.LineItemMaster;
            bool SpecialOrder = Params.SpecialOrder;
            bool bAllowMultiSelect = Params.AllowMultiSelect;
            bool IsDealerQuoteLine = Params.IsDealerQuoteLine;

            DisplayRemoteWarning();

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            // These start false or null so that paths that never read a configurator result, such
            // as a MissingPKException, never trigger a switch.
            string strReturnCodeSupplement = null;
            bool bReturnToCaller = false;
            bool forceNomenclaturePKTest = false;

            // The struct is resolved from oCS with the template's ConfiguratorClass. Its
            // ClassToLoad is stamped on every returned line later, including one that is about to
            // be switched.
            ConfiguratorStruct configuratorStruct = ObtainConfiguratorStruct(
                                                                                oCS,
                                                                                m_bUseLatestPK,
                                                                                oLIM.ConfiguratorClass
                                                                             );


            // One params object carries data both ways: it is filled from Params before the call
            // and read back after it.
            ConfiguratorLineItemMasterParams configuratorParams = new ConfiguratorLineItemMasterParams();

            AppDomain configuratorAppDomain;
            IConfigurator configurator;
            IConfiguratorNoDomain noDomainConfigurator;

            // The serialized path is taken whenever configurator is non-null. Otherwise
            // noDomainConfigurator is dereferenced directly, so RetrieveConfigurator must supply
            // at least one of the two.
            RetrieveConfigurator(configuratorStruct, out noDomainConfigurator, out configurator, out configuratorAppDomain);
            // Set before either branch, so both the serialized and the object-based calls carry
            // the purchase-view flag.
            configuratorParams.ConfiguratorCalledFromPurchaseView = Params.ConfiguratorCalledFromPurchaseView;

            try
            {
                if (configurator != null)
                {
                    oLIMs.GetSerialization();
                    oLIM.GetSerialization();

                    // Session options are assigned before SetupConfigurator and the launch.
                    // Performance data is handed in here and read back afterwards, so Params keeps
                    // what was gathered during the session.
                    configurator.CanAddParts = Params.CanAddParts;
                    configurator.AllowPerformanceDataToBeWritten = true;
                    configurator.ConfigurationSessionPerformanceData = Params.ConfigurationSessionPerformanceData;
                    configurator.AllowMultiSelect = bAllowMultiSelect;
                    // The multi path passes DateTime.MinValue where NewLineItemMasterSingle passes
                    // the line's UnitConfigLastModified. The AppDomain argument is true only when
                    // RetrieveConfigurator returned a domain.
                    SetupConfigurator(
                                        configurator,
                                        configuratorStruct,
                                        this.GetQuoteClientID(),
                                        SpecialOrder,
                                        false,
                                        false,
                                        true,
                                        DateTime.MinValue,
                                        oLIM.BrandID,
                                        IsDealerQuoteLine,
                                        configuratorAppDomain != null,
                                        null,
                                        oLIM
                                     );
                    configurator.ParentConfiguratorType = Params.ParentConfiguratorType;
                    // Preferences cross to this configurator as XML text and only when present.
                    // The object-based branch assigns the object directly, even when it is null.
                    if (Params.PreferenceConfiguration != null)
                    {
                        configurator.PreferenceGroupsConfigurationXML = Params.PreferenceConfiguration.GetSerialization();
                    }
                    // The sync must come before GetSerialization. The string built next is all
                    // this configurator receives, so anything synced afterwards would never reach
                    // it.
                    Params.SyncToLineItemMasterParams(configuratorParams);
                    string strLineItemMasterParamsString = configuratorParams.GetSerialization();

                    // The cursor is reset just before the configurator call so the wait cursor is
                    // not shown while the session runs.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                    // The configurator rewrites the serialized params through the ref string. A
                    // false result covers ordinary failure as well as the switch-request return
                    // codes examined below.
                    bool bConfiguratorResult = configurator.NewLineItemMasterMulti(
                                                                        ref strLineItemMasterParamsString
                                                                        );

                    // Deserializing the rewritten string back into configuratorParams is how the
                    // new LineItemMasterList and the other changed fields reach this side.
                    configuratorParams.LoadSerialization(strLineItemMasterParamsString);

                    //Assign the new master list of LineItemMasters.
                    oLIMs = configuratorParams.LineItemMasterList;
                    Params.ConfigurationSessionPerformanceData = configurator.ConfigurationSessionPerformanceData;
                    // Copies configurator-side results back into the caller's Params. The list
                    // itself is written to Params only at the end, after numbering and
                    // post-processing.
                    Params.SyncFromLineItemMasterParams(configuratorParams);

                    //Switch to 4.0 if we failed because of a configurator preference issue
                    bReturnToCaller = !bConfiguratorResult && configurator.ReturnCode == ConfiguratorReturnCode.ReturnToCaller;
                    // Return codes count only when the call returned false, so a successful call
                    // never triggers a switch. The supplement is captured unconditionally and
                    // later serves as the quick code for a switch.
                    strReturnCodeSupplement = configurator.ReturnCodeSupplement;
                    forceNomenclaturePKTest = !bConfiguratorResult && configurator.ReturnCode == ConfiguratorReturnCode.ForceNomenclaturePKTest;
                }
                else
                {
                    // This is the object-based branch. It applies the same session settings, but
                    // tells setup there is no AppDomain and passes allowAddPartsInXml as true.
                    noDomainConfigurator.CanAddParts = Params.CanAddParts;
                    noDomainConfigurator.AllowPerformanceDataToBeWritten = true;
                    noDomainConfigurator.ConfigurationSessionPerformanceData = Params.ConfigurationSessionPerformanceData;

                    noDomainConfigurator.AllowMultiSelect = bAllowMultiSelect;
                    SetupConfigurator(
                                        noDomainConfigurator,
                                        configuratorStruct,
                                        this.GetQuoteClientID(),
                                        SpecialOrder,
                                        false,
                                        false,
                                        true,
                                        DateTime.MinValue,
                                        oLIM.BrandID,
                                        IsDealerQuoteLine,
                                        false,
                                        null,
                                        oLIM,
                                        allowAddPartsInXml: true
                                     );
                    // Preferences are assigned as an object rather than as XML.
                    noDomainConfigurator.ParentConfiguratorType = Params.ParentConfiguratorType;

                    noDomainConfigurator.PreferenceGroupsConfiguration = Params.PreferenceConfiguration;

                    Params.SyncToLineItemMasterParams(configuratorParams);

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    // configuratorParams is handed over as an object and updated in place, so no
                    // deserialization step is needed before reading LineItemMasterList.
                    bool bConfiguratorResult = noDomainConfigurator.NewLineItemMasterMulti(
                                                                        configuratorParams
                                                                        );

                    //Assign the new master list of LineItemMasters.
                    oLIMs = configuratorParams.LineItemMasterList;

                    Params.SyncFromLineItemMasterParams(configuratorParams);
                    Params.ConfigurationSessionPerformanceData = noDomainConfigurator.ConfigurationSessionPerformanceData;

                    bReturnToCaller = !bConfiguratorResult && noDomainConfigurator.ReturnCode == ConfiguratorReturnCode.ReturnToCaller;
                    strReturnCodeSupplement = noDomainConfigurator.ReturnCodeSupplement;
                    forceNomenclaturePKTest = !bConfiguratorResult && noDomainConfigurator.ReturnCode == ConfiguratorReturnCode.ForceNomenclaturePKTest;
                }

                // Reached only when neither branch threw. After a MissingPKException, no state
                // update happens and the method continues with oLIMs null.
                UpdateStateAfterConfigurator(noDomainConfigurator, configurator, false);
            }
            catch (MissingPKException missingPKExp)
            {
                // A missing PK is shown to the user and becomes an empty result: a null oLIMs
                // skips post-processing and makes the method return false. Any other exception
                // propagates after the finally block.
                MessageBox.Show(missingPKExp.Message, CallParadigmResources.Strings.NewLineItem, MessageBoxButtons.OK, MessageBoxIcon.Error);
                oLIMs = null;
            }
            finally
            {
                // Runs on success and on every exception, so the configurator and any AppDomain
                // are released and the quote-open progress dialog is closed in all cases.
                this.CleanupIfNeeded(noDomainConfigurator, configurator, configuratorAppDomain);

                if (Params.QuoteOpenProgressDialog != null)
                {
                    Params.QuoteOpenProgressDialog.TerminateWithoutDelegate();
                }
            }

            // Post-processing runs only for a non-empty returned list. A null list, whether from
            // the configurator or from the catch, skips straight to the write-back.
            if (oLIMs != null && oLIMs.Count != 0)
            {
                int iIncrementerVal = clsQuotation.LineNumberSeed;


                //Calculate the next line item number
                int iStartNumber = oLIM.Number;

                // One timestamp is taken before the loop, so every returned line gets an identical
                // LastPKModification.
                DateTime lastPricingUpdateTime = GetCurrentTime();
                {
                    for (int i = 0; i < oLIMs.Count; i++)
                    {
                        // oCurLIM is a separate reference. DoSwitchConfigurators may point it at a
                        // different object, which is then appended rather than written back at
                        // index i.
                        clsLineItemMaster oCurLIM = oLIMs[i];

                        oCurLIM.InitializeBaseNumber(iStartNumber);

                        //Assign the next line item number
                        iStartNumber += iIncrementerVal;

                        // Stamped before any switch because DoSwitchConfigurators reads
                        // oIM.ConfiguratorClass when it resolves the replacement configurator.
                        oCurLIM.ConfiguratorClass = configuratorStruct.ClassToLoad;

                        //New LIMs however, cannot have any existing configurator instances associated, and we dont have to worry about
                        //any services that are associated with an existing LIM

                        //Update all LineItemMasters to have the same last price update as the last one.
                        oCurLIM.LastPKModification = lastPricingUpdateTime;


                        // SBA6.2
                        // Carry the PreFinished and ExtendedInstallWarranty property up to the header line
                        // A PreFinished or ExtendedInstallWarranty service is present if any LineItem under any of the Headers 
                        //  LineItem is a PreFinished or ExtendedInstallWarranty
                        // If only Options are selected and noneof them are PreFinished or ExtendedInstallWarranty

                        bool bPreFinished = false;
                        bool bExtendedInstallWarranty = false;
                        // Flags are gathered only from the children of the first line item. With
                        // no children both stay false, so ExtendedInstallWarranty is reset to
                        // false. Example: children flagged PreFinished true and false give true.
                        if (oCurLIM.LineItems.Count > 0)
                        {
                            if (((clsLineItem)oCurLIM.LineItems[0]).LineItems.Count > 0)
                            {
                                foreach (clsLineItem Service in ((clsLineItem)oCurLIM.LineItems[0]).LineItems)
                                {
                                    bPreFinished |= Service.PKPreFinished;
                                    bExtendedInstallWarranty |= Service.PKExtendedInstallWarranty;
                                }
                            }
                            // PreFinished is written only when the first line item has unit or
                            // composite lines. ExtendedInstallWarranty is always overwritten with
                            // the aggregated value.
                            if (((clsLineItem)oCurLIM.LineItems[0]).HasUnitOrCompositeLines())
                            {
                                ((clsLineItem)oCurLIM.LineItems[0]).PKPreFinished = bPreFinished;
                            }
                            ((clsLineItem)oCurLIM.LineItems[0]).PKExtendedInstallWarranty = bExtendedInstallWarranty;
                        }

                        // Only the last line in the returned list can trigger a switch. Earlier
                        // lines get normal processing even when the session ended with a switch
                        // code.
                        bool bLastInCollection = i + 1 == oLIMs.Count;

                        // The non-short-circuit | and & give the same truth values as || and &&
                        // here. If the switch fails, the list simply ends one shorter: a
                        // single-line list becomes empty and the method returns false.
                        if ((bReturnToCaller | forceNomenclaturePKTest) & bLastInCollection)
                        {
                            //Switch configurators
                            oLIMs.RemoveAt(i);   // Remove unused LineItemMaster

                            // SwitchCount starts at 1 and ForEdit receives
                            // forceNomenclaturePKTest. A PK-test code therefore reopens the line
                            // for edit, while ReturnToCaller builds a new line from the supplement
                            // as quick code. A NotSupportedException from too many switches is not
                            // caught here.
                            if (DoSwitchConfigurators(
                                                        ref oCurLIM,
                                                        1,
                                                        forceNomenclaturePKTest,
                                                        strReturnCodeSupplement,
                                                        this.GetQuoteClientID(),
                                                        SpecialOrder
                                                     ))
                            {
                                // After Add, the count is back to i + 1, so the loop's next check
                                // ends it. The earlier RemoveAt keeps the unused line and its
                                // replacement from both staying in the list.
                                oLIMs.Add(oCurLIM);
                            }
                        }
                        else
                        {
                            //Populate the configurator dat fields (ClassFiles, AppFiles,
                            //PartsCatalogFile, and PartsCatalogMap).
                            if (Params.CanAddParts)
                            {
                                // Configurator identifiers are refreshed only for lines from a
                                // session that was allowed to add parts.
                                UpdateConfiguratorData(oCurLIM);
                            }
                            //Populate non-pricing data into line item struct
                            UpdateLIs(oCurLIM, this.GetQuoteClientID());
                            // Managed accessories are applied after UpdateLIs. With no quote, or a
                            // quote that has none, the line stays as UpdateLIs left it.
                            if (m_oQuote != null)
                            {
                                if (m_oQuote.ManagedAccessories.Count > 0)
                                {
                                    ManagedAccessoryHelpers.SetMangedAccessories(oCurLIM, m_oQuote.ManagedAccessories, m_oQuote);
                                }
                            }
                        }
                    }
                }
            }

            // Params receives the processed list, or null after a MissingPKException.
            // LineItemMaster is written back as the unchanged template reference.
            Params.LineItemMasterList = oLIMs;
            Params.LineItemMaster = oLIM;

            // Success is judged by the surviving list, not by the configurator's bool. A failed
            // switch of a single-line list returns false, while a multi-line list that loses only
            // its last line still returns true.
            return oLIMs != null && oLIMs.Count != 0;
        }

        /// <summary>
        ///     Invokes the build LineItemMasters from assessment method on the configurator.
        /// </summary>
        /// <param name="linesToBuild">List of assessment LineItemMasters to build.</param>
        /// <param name="updatedLines">List of built LineItemMasters that correspond to the assessment LineItemMasters in the input list.</param>
        /// <param name="configuratorCalledFromPurchaseView">Whether the configurator was called from the purchase view.</param>
        /// <param name="readOnly">Whether the configurator should be read-only.</param>
        /// <returns>A boolean indicating success.</returns>
        public bool BuildLineItemMastersFromAssessment(
                                                        LineItemMasterList linesToBuild,
                                                        out LineItemMasterList updatedLines,
                                                        bool configuratorCalledFromPurchaseView,
                                                        bool readOnly
                                                      )
        {
            DisplayRemoteWarning();

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // A fresh performance record is started, with its launch time set before validation,
            // and is handed to whichever configurator is launched.
            ConfigurationSessionPerformanceInfo performanceData = new ConfigurationSessionPerformanceInfo();
            performanceData.ConfiguratorLaunchedTime = DateTime.Now;
            updatedLines = null;
            bool returnVal = false;

            // A null or empty list is rejected first, because the first line is the template for
            // every check that follows.
            if (linesToBuild == null || linesToBuild.Count == 0)
            {
                throw new ArgumentException();
            }

            clsLineItemMaster tempLIM = linesToBuild[0];

            // The first line must carry an assessment made with the configurator that oCS
            // describes.
            if (tempLIM.TouchQuote == null || tempLIM.TouchQuote.AssessmentConfiguratorID != oCS.ConfiguratorID)
            {
                throw new ArgumentException();
            }

            // validate inputs
            foreach (clsLineItemMaster LIM in linesToBuild)
            {
                // Every line, the first included, must have an assessment unit configuration and
                // match the first on assessment brand, assessment configurator ID and
                // ConfiguratorClass. A single session can then build them all, and any mismatch
                // throws before a configurator is loaded.
                if (LIM.TouchQuote == null || !LIM.TouchQuote.HasAssessmentUnitConfiguration() ||
                    LIM.TouchQuote.AssessmentBrandID != tempLIM.TouchQuote.AssessmentBrandID ||
                    LIM.TouchQuote.AssessmentConfiguratorID != tempLIM.TouchQuote.AssessmentConfiguratorID ||
                    LIM.ConfiguratorClass != tempLIM.ConfiguratorClass)
                {
                    throw new ArgumentException();
                }
            }

            // A quote is required because numbering of the built lines continues from its
            // NextLineItemNumber.
            if (m_oQuote == null)
            {
                throw new InvalidOperationException();
            }

            Guid clientID = GetQuoteClientID();
            // nextLineItemNumber is passed by ref to AfterEditLineItemMaster below, so it advances
            // line by line across the batch.
            int nextLineItemNumber = m_oQuote == null ? 1 : m_oQuote.NextLineItemNumber;
            // Assessment builds use false for both flags in setup and in the pre-edit snapshots.
            // Setup also receives tempLIM.IsDealerQuoteLine separately.
            bool isSpecialOrder = false;
            bool IsDealerQuoteLine = false;

            ConfiguratorStruct configuratorStruct = ObtainConfiguratorStruct(
                                                                                oCS,
                                                                                m_bUseLatestPK,
                                                                                tempLIM.ConfiguratorClass
                                                                            );

            foreach (clsLineItemMaster LIM in linesToBuild)
            {
                // A line that fails CheckForTransformationPKOnEdit aborts the whole batch with
                // false before any configurator is retrieved, so there is nothing to release.
                if (CheckForTransformationPKOnEdit(LIM, configuratorStruct))
                {
                    return false;
                }
            }

            IConfiguratorNoDomain noDomainConfigurator;
            IConfigurator configurator;
            AppDomain configuratorAppDomain;
            RetrieveConfigurator(configuratorStruct, out noDomainConfigurator, out configurator, out configuratorAppDomain);

            // Snapshots are taken before the configurator runs so AfterEditLineItemMaster receives
            // each line's pre-build state, even when the build fails.
            List<PreEditLineItemMaster> preEditLines = new List<PreEditLineItemMaster>(linesToBuild.Count);

            foreach (clsLineItemMaster LIM in linesToBuild)
            {
                preEditLines.Add(new PreEditLineItemMaster(LIM, isSpecialOrder, IsDealerQuoteLine));
            }
            // The read-only flag is stored on this instance as well as being assigned to the
            // configurator below.
            this.m_bReadOnly = readOnly;

            try
            {
                if (configurator != null)
                {
                    // Assessment builds disable multi-select and part adding, allow brand changes
                    // on edit and set no parent configurator type.
                    configurator.AllowPerformanceDataToBeWritten = true;
                    configurator.ConfigurationSessionPerformanceData = performanceData;
                    configurator.AllowMultiSelect = false;
                    configurator.AllowChangeBrandOnEdit = true;
                    configurator.CanAddParts = false;
                    configurator.ParentConfiguratorType = null;
                    configurator.ReadOnly = readOnly;

                    // Both branches take the timestamp from the first line,
                    // tempLIM.UnitConfigLastModified, and pass null where the new-line methods
                    // pass a template line.
                    SetupConfigurator(
                                        configurator,
                                        configuratorStruct,
                                        clientID,
                                        false,
                                        isSpecialOrder,
                                        IsDealerQuoteLine,
                                        true,
                                        string.Empty,
                                        tempLIM.UnitConfigLastModified,
                                        -1,
                                        tempLIM.IsDealerQuoteLine,
                                        configuratorAppDomain != null,
                                        null,
                                        null,
                                        allowAddPartsInXml: true
                    );

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                    // Lines cross as XML from GetSerialization(true). Success is read from
                    // ReturnCode rather than from the returned text, and updatedLines stays null
                    // on failure or when the text is empty.
                    string xmlLines = configurator.BuildLineItemMastersFromAssessment(linesToBuild.GetSerialization(true), configuratorCalledFromPurchaseView);
                    returnVal = configurator.ReturnCode == ConfiguratorReturnCode.Success;
                    if (returnVal && !string.IsNullOrEmpty(xmlLines))
                    {
                        updatedLines = new LineItemMasterList();
                        updatedLines.LoadSerialization(xmlLines);
                    }
                    // The user's configuration changes come back as text, as from an edit.
                    if (UserConfigurationChanges != null)
                    {
                        // Returned changes are loaded into the existing UserConfigurationChanges
                        // object, and an empty string clears the property to null. Nothing happens
                        // when the property was already null.
                        if (!string.IsNullOrEmpty(configurator.UserConfigurationChangesSerialized))
                            UserConfigurationChanges.LoadSerialization(configurator.UserConfigurationChangesSerialized);
                        else
                            UserConfigurationChanges = null;
                    }
                }
                else
                {
                    noDomainConfigurator.AllowPerformanceDataToBeWritten = true;
                    noDomainConfigurator.ConfigurationSessionPerformanceData = performanceData;
                    noDomainConfigurator.AllowMultiSelect = false;
                    noDomainConfigurator.AllowChangeBrandOnEdit = true;
                    noDomainConfigurator.CanAddParts = false;
                    noDomainConfigurator.ParentConfiguratorType = null;
                    noDomainConfigurator.ReadOnly = readOnly;

                    SetupConfigurator(
                                        noDomainConfigurator,
                                        configuratorStruct,
                                        clientID,
                                        false,
                                        isSpecialOrder,
                                        IsDealerQuoteLine,
                                        true,
                                        tempLIM.UnitConfigLastModified,
                                        -1,
                                        tempLIM.IsDealerQuoteLine,
                                        false,
                                        null,
                                        null,
                                        allowAddPartsInXml: true
                    );

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                    // The object-based configurator returns the list directly, so updatedLines may
                    // be non-null even when ReturnCode is not Success. returnVal governs whether
                    // it is used below.
                    updatedLines = noDomainConfigurator.BuildLineItemMastersFromAssessment(linesToBuild, configuratorCalledFromPurchaseView);
                    returnVal = noDomainConfigurator.ReturnCode == ConfiguratorReturnCode.Success;
                }

                // Passes true here, where the new-line methods pass false.
                UpdateStateAfterConfigurator(noDomainConfigurator, configurator, true);
            }
            catch (MissingPKException missingPKExp)
            {
                // A missing PK is reported under the edit-line caption and counts as failure. The
                // post-processing loop below still runs.
                MessageBox.Show(missingPKExp.Message, CallParadigmResources.Strings.EditLineItem, MessageBoxButtons.OK, MessageBoxIcon.Error);
                returnVal = false;
            }
            finally
            {
                this.CleanupIfNeeded(noDomainConfigurator, configurator, configuratorAppDomain);
            }

            // Every snapshot is post-processed and paired with the built line at the same index.
            // needsAfterEdit is true on failure, on a null list, or when fewer lines came back;
            // then null is passed and the flag argument is false. Example: three inputs with two
            // returned lines give built lines for 0 and 1 and null for 2.
            for (int i = 0; i < preEditLines.Count; i++)
            {
                var preEditLine = preEditLines[i];
                bool needsAfterEdit = !returnVal || updatedLines == null || updatedLines.Count <= i;
                clsLineItemMaster updatedLine = needsAfterEdit ? null : updatedLines[i];
                AfterEditLineItemMaster(updatedLine, preEditLine, !needsAfterEdit, ref nextLineItemNumber, clientID, isSpecialOrder, IsDealerQuoteLine);
            }

            return returnVal;
        }

        private void MergeTestCodes(IConfiguratorNoDomain configurator)
        {
            // Merges the A/B test codes the configurator evaluated into the quote's TestCodes.
            // Nothing changes when the configurator does not implement the consumer interface or
            // when no quote is loaded.
            if (configurator is IABTestConsumer consumingConfigurator && m_oQuote != null)
            {
                m_oQuote.TestCodes.Merge(consumingConfigurator.GetEvaluatedTestCodes());
            }
        }
        private void MergeTestCodes(IConfigurator configurator)
        {
            // The AppDomain variant fetches the codes in serialized form so the same merge works
            // across the domain boundary.
            if (configurator is IABTestConsumerInAppDomain consumingConfigurator && m_oQuote != null)
            {
                m_oQuote.TestCodes.Merge(consumingConfigurator.GetSerializedEvaluatedTestCodes());
            }
        }

        /// <summary>
        ///     Calls New Single for a Line Item Master.
        /// </summary>
        /// <param name="Params">Parameters necessary to launch the configurator.</param>
        public bool NewLineItemMasterSingle(CallConfiguratorNewParams Params)
        {
            // A single line comes back and replaces oLIM. Params may also request a nomenclature
            // PK test, whose results are returned on success.
            clsLineItemMaster oLIM = Params.LineItemMaster;
            bool SpecialOrder = Params.SpecialOrder;
            bool IsDealerQuoteLine = Params.IsDealerQuoteLine;

            DisplayRemoteWarning();

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            bool returnVal = false;
            string strReturnCodeSupplement = null;
            bool bReturnToCaller = false;
            bool forceNomenclaturePKTest = false;

            ConfiguratorStruct configuratorStruct = ObtainConfiguratorStruct(
                                                                                oCS,
                                                                                m_bUseLatestPK,
                                                                                oLIM.ConfiguratorClass
                                                                             );


            ConfiguratorLineItemMasterParams configuratorParams = new ConfiguratorLineItemMasterParams();
            // These two values are set directly on configuratorParams, ahead of the
            // SyncToLineItemMasterParams call in either branch.
            configuratorParams.UpdatedPreferences = Params.UpdatedPreferences;
            configuratorParams.TouchQuoteParametersSerialized = Params.TouchQuoteParametersSerialized;

            AppDomain configuratorAppDomain;
            IConfigurator configurator;
            IConfiguratorNoDomain noDomainConfigurator;

            RetrieveConfigurator(configuratorStruct, out noDomainConfigurator, out configurator, out configuratorAppDomain);

            try
            {
                if (configurator != null)
                {
                    configurator.CanAddParts = Params.CanAddParts;
                    configurator.AllowPerformanceDataToBeWritten = true;
                    configurator.ConfigurationSessionPerformanceData = Params.ConfigurationSessionPerformanceData;
                    // Unlike the multi method, setup gets the line's UnitConfigLastModified and
                    // the extra RunNomenclaturePKTest argument.
                    SetupConfigurator(
                                        configurator,
                                        configuratorStruct,
                                        this.GetQuoteClientID(),
                                        SpecialOrder,
                                        false,
                                        false,
                                        true,
                                        oLIM.UnitConfigLastModified,
                                        oLIM.BrandID,
                                        IsDealerQuoteLine,
                                        configuratorAppDomain != null,
                                        null,
                                        oLIM,
                                        Params.RunNomenclaturePKTest
                                     );

                    configurator.ParentConfiguratorType = Params.ParentConfiguratorType;
                    if (Params.PreferenceConfiguration != null)
                    {
                        configurator.PreferenceGroupsConfigurationXML = Params.PreferenceConfiguration.GetSerialization();
                    }
                    Params.SyncToLineItemMasterParams(configuratorParams);
                    string strLineItemMasterParamsString = configuratorParams.GetSerialization();

                    // ReadOnly is read from configuratorParams only after the sync has filled it.
                    configurator.ReadOnly = configuratorParams.ReadOnly;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    returnVal = configurator.NewLineItemMasterSingle(
                                                                        ref strLineItemMasterParamsString
                                                                        );
                    // oLIM becomes whatever line the configurator produced. It may be null, which
                    // the later steps check.
                    configuratorParams.LoadSerialization(strLineItemMasterParamsString);
                    oLIM = configuratorParams.LineItemMaster;
                    Params.ConfigurationSessionPerformanceData = configurator.ConfigurationSessionPerformanceData;
                    Params.SyncFromLineItemMasterParams(configuratorParams);
                    // As in the multi method, switch codes count only when the call returned
                    // false.
                    bReturnToCaller = !returnVal && configurator.ReturnCode == ConfiguratorReturnCode.ReturnToCaller;
                    strReturnCodeSupplement = configurator.ReturnCodeSupplement;
                    forceNomenclaturePKTest = !returnVal && configurator.ReturnCode == ConfiguratorReturnCode.ForceNomenclaturePKTest;
                }
                else
                {
                    noDomainConfigurator.CanAddParts = Params.CanAddParts;
                    noDomainConfigurator.AllowPerformanceDataToBeWritten = true;
                    noDomainConfigurator.ConfigurationSessionPerformanceData = Params.ConfigurationSessionPerformanceData;
                    SetupConfigurator(
                                        noDomainConfigurator,
                                        configuratorStruct,
                                        this.GetQuoteClientID(),
                                        SpecialOrder,
                                        false,
                                        false,
                                        true,
                                        oLIM.UnitConfigLastModified,
                                        oLIM.BrandID,
                                        IsDealerQuoteLine,
                                        false,
                                        null,
                                        oLIM,
                                        Params.RunNomenclaturePKTest
                                     );

                    noDomainConfigurator.ParentConfiguratorType = Params.ParentConfiguratorType;

                    Params.SyncToLineItemMasterParams(configuratorParams);

                    noDomainConfigurator.PreferenceGroupsConfiguration = Params.PreferenceConfiguration;


                    // ReadOnly is again taken after the sync, matching the serialized branch.
                    noDomainConfigurator.ReadOnly = configuratorParams.ReadOnly;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    returnVal = noDomainConfigurator.NewLineItemMasterSingle(
                                                                                configuratorParams
                                                                            );
                    oLIM = configuratorParams.LineItemMaster;
                    Params.ConfigurationSessionPerformanceData = noDomainConfigurator.ConfigurationSessionPerformanceData;
                    Params.SyncFromLineItemMasterParams(configuratorParams);
                    bReturnToCaller = !returnVal && noDomainConfigurator.ReturnCode == ConfiguratorReturnCode.ReturnToCaller;
                    strReturnCodeSupplement = noDomainConfigurator.ReturnCodeSupplement;
                    forceNomenclaturePKTest = !returnVal && noDomainConfigurator.ReturnCode == ConfiguratorReturnCode.ForceNomenclaturePKTest;
                }

                UpdateStateAfterConfigurator(noDomainConfigurator, configurator, false);
            }
            catch (MissingPKException missingPKExp)
            {
                // A MissingPKException leaves both switch flags false, so the method ends with
                // returnVal false and oLIM still the input line.
                MessageBox.Show(missingPKExp.Message, CallParadigmResources.Strings.NewLineItem, MessageBoxButtons.OK, MessageBoxIcon.Error);
                returnVal = false;
            }
            finally
            {
                this.CleanupIfNeeded(noDomainConfigurator, configurator, configuratorAppDomain);
            }

            // A switch replaces the configurator's own result. Only without a switch does a
            // successful line get configurator data, UpdateLIs and accessories here, because
            // DoSwitchConfigurators runs UpdateLIs and accessories itself.
            if (bReturnToCaller | forceNomenclaturePKTest)
            {
                //Switch Configurators
                returnVal = DoSwitchConfigurators(
                                                    ref oLIM,
                                                    1,
                                                    forceNomenclaturePKTest,
                                                    strReturnCodeSupplement,
                                                    this.GetQuoteClientID(),
                                                    SpecialOrder
                                                  );
            }
            else if (returnVal)
            {
                //Populate the configurator dat fields (ClassFiles, AppFiles,
                //PartsCatalogFile, and PartsCatalogMap).
                if (Params.CanAddParts)
                {
                    UpdateConfiguratorData(oLIM);
                }

                //Populate non-pricing data into line item struct
                UpdateLIs(oLIM, this.GetQuoteClientID());
                if (m_oQuote != null)
                {
                    if (m_oQuote.ManagedAccessories.Count > 0)
                    {
                        ManagedAccessoryHelpers.SetMangedAccessories(oLIM, m_oQuote.ManagedAccessories, m_oQuote);
                    }
                }
            }

            // ConfiguratorClass is restamped with the originally resolved ClassToLoad whenever a
            // line exists, even after a switch or a failure.
            if (oLIM != null)
            {
                oLIM.ConfiguratorClass = configuratorStruct.ClassToLoad;

                if (returnVal)
                {
                    // Successful lines, switched ones included, get a new timestamp. For a
                    // switched line this overwrites the one DoSwitchConfigurators set.
                    oLIM.LastPKModification = GetCurrentTime();
                    if (Params.RunNomenclaturePKTest)
                    {
                        // Test results are copied only when the test was requested and the outcome
                        // succeeded. After a switch they still come from the first session's
                        // configuratorParams.
                        Params.NomenclaturePKTestData = configuratorParams.NomenclatureTestResults;
                    }
                }
            }

            // Params receives the produced line, the input line after a MissingPKException, or
            // null.
            Params.LineItemMaster = oLIM;

            return returnVal;
        }

        /// <summary>
        ///     Tries to "fill out" the configurator-related properties on a PK-only line item (LineItemMaster),
        ///     if possible.  Searches for configurators with a matching configurator type (which must already be set)
        ///     for the line and calls into it to retrieve this data.
        /// 
        ///     NOTE: if the line has an unknown configurator type, none of the properties will be set.
        /// </summary>
        /// <param name="oLIM"> the LineItemMaster to update</param>
        private void UpdateConfiguratorData(clsLineItemMaster oLIM)
        {
            // Lines that are missing or have no line items are left alone. Only the first line
            // item's ConfiguratorType is examined.
            if (oLIM == null || oLIM.LineItems == null || oLIM.LineItems.Count == 0)
            {
                return;
            }
            clsLineItem oLineItem = (clsLineItem)oLIM.LineItems[0];

            bool isPkOnly = false;
            // Only PK-only lines are updated; any other type leaves the master untouched.
            if (oLineItem.ConfiguratorType == ConfiguratorTypes.OldParadigmPKConfigurator)
            {
                isPkOnly = true;
            }

            if (isPkOnly)
            {
                // Local data access is used when present, otherwise oDA. The ID is looked up from
                // the first line item's type.
                Guid cfgID = (oLDA ?? oDA).GetConfiguratorID(oLineItem.ConfiguratorType);
                // The refresh runs only when the master's ID differs; an Empty ConfiguratorID, for
                // example, is replaced. A master that already has the matching ID keeps its
                // existing version fields.
                if (oLIM.ConfiguratorID != cfgID) //pk-only configurator ids are the unique types
                {
                    //get information from the cache
                    ConfiguratorStruct oNV = ObtainConfiguratorStruct(
                                                                        (oLDA ?? oDA).GetNewestVersion(cfgID),
                                                                        m_bUseLatestPK,
                                                                        oLIM.ConfiguratorClass
                                                                     );

                    // The newest version's ID, version and PK version go onto the master, and the
                    // ID is pushed to every line item so the master and its items agree.
                    oLIM.ConfiguratorID = oNV.ConfiguratorID;
                    oLIM.ConfiguratorVersion = oNV.Version;
                    oLIM.PKVersionNumber = oNV.PKVersion;
                    foreach (clsLineItem iLI in oLIM.LineItems)
                    {
                        iLI.ConfiguratorID = oNV.ConfiguratorID;
                    }
                }
            }
        }

        public int GetLatestVersionNumber()
        {
            // Resolved with ConfiguratorClasses.Unspecified because no line is involved.
            ConfiguratorStruct oConfigurator = ObtainConfiguratorStruct(
                                                                        oCS,
                                                                        m_bUseLatestPK,
                                                                        ConfiguratorClasses.Unspecified
                                                                       );
            int configuratorType = oConfigurator.ConfiguratorType;
            // A type of 0 is answered from the struct's PKVersion without loading any
            // configurator.
            if (configuratorType == 0)
            {
                return GetPKVersionNumber(oConfigurator);
            }

            int LatestVersionNumber = 1;
            AppDomain theAppDomain = null;
            // This overload returns only an IConfigurator and fills theAppDomain by ref.
            IConfigurator theConfigurator = RetrieveConfigurator(oConfigurator, ref theAppDomain);
            // For type 9 the configurator receives only the data-access mode, ID and type, and is
            // asked for the number without initialization, skipping SetupConfigurator.
            if (configuratorType == 9)
            {
                theConfigurator.DataAccessMode = this.DataAccessMode;
                theConfigurator.ConfiguratorID = oConfigurator.ConfiguratorID;
                theConfigurator.ConfiguratorType = oConfigurator.ConfiguratorType;
                LatestVersionNumber = theConfigurator.GetLatestVersionNumberWithoutInitialize();
            }
            else
            {
                // Other types go through full setup with an empty client ID and no line before
                // LatestVersionNumber is read.
                SetupConfigurator(
                                    theConfigurator,
                                    oConfigurator,
                                    Guid.Empty,
                                    false,
                                    false,
                                    false,
                                    true,
                                    DateTime.MinValue,
                                    0,
                                    false,
                                    theAppDomain != null,
                                    null,
                                    null
                                 );

                LatestVersionNumber = theConfigurator.LatestVersionNumber;
                // The configurator is released only when caching is off; with caching on, it is
                // left in place.
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(theConfigurator, theAppDomain);
                }
            }
            return LatestVersionNumber;
        }

        private int GetPKVersionNumber(ConfiguratorStruct versioninfo)
        {
            return versioninfo.PKVersion;
        }

        /// <summary>
        ///     Used to indicate that a forced switch between configurators is required.
        /// </summary>
        /// <param name="oIM"> the LineItemMaster to show in the configurator</param>
        /// <param name="SwitchCount"> number of times controls have been switched</param>
        /// <param name="ForEdit"> indicates if the configurator should be shown in edit mode</param>
        /// <param name="QuickCode"> quick code to show in configurator if not for edit</param>
        /// <param name="gClientID"> id of client</param>
        /// <param name="SpecialOrder">flag indicating if this is a special order</param>
        private bool DoSwitchConfigurators(
                                            ref clsLineItemMaster oIM,
                                            int SwitchCount,
                                            bool ForEdit,
                                            string QuickCode,
                                            System.Guid gClientID,
                                            bool SpecialOrder
                                          )
        {
            // Guards the recursion. The count grows on ReturnToCaller or in edit mode: a call with
            // 1 that returns ReturnToCaller recurses with 2, and another with 3, which throws. A
            // PK-test code from a non-edit call recurses with 1, but in edit mode, so later
            // switches count up from there.
            if (SwitchCount > 2)
            {
                throw (new NotSupportedException("Unable to switch configurators more than twice."));
            }

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            bool returnVal = false;

            // An empty ConfiguratorID is filled from the first line item's ConfiguratorType, so
            // the line must have at least one line item.
            if (Guid.Empty.Equals(oIM.ConfiguratorID))
            {
                oIM.ConfiguratorID = (oLDA ?? oDA).GetConfiguratorID(((clsLineItem)oIM.LineItems[0]).ConfiguratorType);
            }

            // Unlike the public methods, the configurator comes from the newest version of the
            // line's own ID rather than from oCS, resolved with the line's ConfiguratorClass.
            ConfiguratorStruct configuratorStruct = ObtainConfiguratorStruct(
                                                                                (oLDA ?? oDA).GetNewestVersion(oIM.ConfiguratorID),
                                                                                m_bUseLatestPK,
                                                                                oIM.ConfiguratorClass
                                                                            );

            AppDomain configuratorAppDomain;
            IConfigurator configurator;
            IConfiguratorNoDomain noDomainConfigurator;
            RetrieveConfigurator(configuratorStruct, out noDomainConfigurator, out configurator, out configuratorAppDomain);

            ConfiguratorLineItemMasterParams configuratorParams = new ConfiguratorLineItemMasterParams();

            bool bReturnToCaller = false;
            bool forceNomenclaturePKTest = false;
            string strReturnCodeSupplement = string.Empty;
            try
            {
                if (configurator != null)
                {
                    // ForEdit fills two setup arguments and its negation fills a third, so edit
                    // and new-from-quick-code sessions are set up differently.
                    SetupConfigurator(
                                        configurator,
                                        configuratorStruct,
                                        gClientID,
                                        SpecialOrder,
                                        ForEdit,
                                        ForEdit,
                                        !ForEdit,
                                        oIM.UnitConfigLastModified,
                                        oIM.BrandID,
                                        oIM.IsDealerQuoteLine,
                                        configuratorAppDomain != null,
                                        null,
                                        oIM
                                     );
                }
                else
                {
                    SetupConfigurator(
                                        noDomainConfigurator,
                                        configuratorStruct,
                                        gClientID,
                                        SpecialOrder,
                                        ForEdit,
                                        ForEdit,
                                        !ForEdit,
                                        oIM.UnitConfigLastModified,
                                        oIM.BrandID,
                                        oIM.IsDealerQuoteLine,
                                        false,
                                        null,
                                        oIM
                                     );
                }

                // Edit mode sends the whole line. Otherwise a new line is requested from
                // QuickCode, which carries the previous session's ReturnCodeSupplement, with oIM
                // supplied alongside.
                if (ForEdit)
                {
                    SetLineItemMasterParams(configuratorParams, oIM, false);
                }
                else
                {
                    SetLineItemMasterParams(configuratorParams, null, oIM, QuickCode, String.Empty, false);
                }

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                ConfiguratorReturnCode returnCode;
                if (configurator != null)
                {
                    //By invoking GetSerialization here, we are ensuring that parts/services entered only on the previously invoked
                    //configurator are sent along with this call. 
                    string strLineItemMasterParamsString = configuratorParams.GetSerialization();
                    if (ForEdit)
                    {
                        returnVal = configurator.EditLineItemMaster(
                                                                        ref strLineItemMasterParamsString
                                                                   );
                    }
                    else
                    {
                        returnVal = configurator.NewLineItemMasterFromQuickCode(
                                                                        ref strLineItemMasterParamsString
                                                                   );
                    }

                    // oIM is replaced by whatever line the configurator returns. If that is null,
                    // no further switch is considered.
                    configuratorParams.LoadSerialization(strLineItemMasterParamsString);
                    oIM = configuratorParams.LineItemMaster;
                    strReturnCodeSupplement = configurator.ReturnCodeSupplement;
                    returnCode = configurator.ReturnCode;
                }
                else
                {
                    if (ForEdit)
                    {
                        returnVal = noDomainConfigurator.EditLineItemMaster(
                                                                            configuratorParams
                                                                       );
                    }
                    else
                    {
                        returnVal = noDomainConfigurator.NewLineItemMasterFromQuickCode(
                                                                            configuratorParams
                                                                       );
                    }
                    oIM = configuratorParams.LineItemMaster;
                    strReturnCodeSupplement = noDomainConfigurator.ReturnCodeSupplement;
                    returnCode = noDomainConfigurator.ReturnCode;
                }

                // Switch codes are honored only when a line came back and the call failed.
                if (oIM != null)
                {
                    // Switch to 4.0 if we failed because of a configurator preference issue
                    bReturnToCaller = !returnVal && returnCode == ConfiguratorReturnCode.ReturnToCaller;
                    forceNomenclaturePKTest = !returnVal && returnCode == ConfiguratorReturnCode.ForceNomenclaturePKTest;
                }
            }
            finally
            {
                this.CleanupIfNeeded(noDomainConfigurator, configurator, configuratorAppDomain);
            }

            // forceNomenclaturePKTest becomes the next call's ForEdit. The ternary parses as
            // (bReturnToCaller | ForEdit) ? SwitchCount + 1 : 1, so the count resets to 1 only for
            // a PK-test request coming from a non-edit call.
            if (bReturnToCaller | forceNomenclaturePKTest)
            {
                returnVal = DoSwitchConfigurators(
                                                    ref oIM,
                                                    bReturnToCaller | ForEdit ? SwitchCount + 1 : 1,
                                                    forceNomenclaturePKTest,
                                                    strReturnCodeSupplement,
                                                    gClientID,
                                                    SpecialOrder
                                                  );
            }
            else if (returnVal && oIM != null)
            {
                // Successful lines get UpdateLIs and managed accessories here, so callers need not
                // repeat them after a switch.
                UpdateLIs(oIM, gClientID);
                if (m_oQuote != null)
                {
                    if (m_oQuote.ManagedAccessories.Count > 0)
                    {
                        ManagedAccessoryHelpers.SetMangedAccessories(oIM, m_oQuote.ManagedAccessories, m_oQuote);
                    }
                }
            }

            if (oIM != null && returnVal)
            {
                // Each successful recursion level sets the timestamp, and outer levels overwrite
                // the inner value as the recursion unwinds.
                oIM.LastPKModification = GetCurrentTime();
            }

            return returnVal;
        }

        /// <summary>
        ///     Used to call value adds for quote lines and non-configurable catalog items.
        /// </summary>
        /// <param name="limSelected">Line Item Master to be updated.</param>
        /// <param name="liSelected">Outer configured line item on the LineItemMaster to be updated.</param>
        /// <param name="gClientID">Client's Guid.</param>
        /// <param name="QuoteID">Quote's Guid.</param>
        /// <param name="SpecialOrder">Whether or not the line is a special order.</param>
        /// <param name="AllowMultiSelect">Whether or not multi-select should be allowed.</param>
        public bool AddValueAdd(
                                  ref clsLineItemMaster limSelected,
                                  ref clsLineItem liSelected,
                                  Guid gClientID,
                                  Guid QuoteID,
                                  bool SpecialOrder,
                                  bool AllowMultiSelect
                                )
        {
            DisplayRemoteWarning();

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            bool returnVal = false;

            // Service lines are taken off before the configurator sees the master and are put back
            // at the end, after the value-add items have been merged.
            List<clsLineItem> tempServices = limSelected.RemoveServiceLines();   // Remove services

            ConfiguratorStruct configuratorStruct = ObtainConfiguratorStruct(
                                                                                oCS,
                                                                                m_bUseLatestPK,
                                                                                limSelected.ConfiguratorClass
                                                                            );

            AppDomain configuratorAppDomain = null;
            // Only the IConfigurator overload is used, so this method has no object-based path.
            IConfigurator configurator = RetrieveConfigurator(configuratorStruct, ref configuratorAppDomain);

            configurator.AllowMultiSelect = AllowMultiSelect;

            // The cast throws when the configurator does not implement IValueAdd. That exception,
            // and any from GetSerialization, is swallowed, and the launch continues without a
            // parent line.
            try
            {
                ((IValueAdd)configurator).ParentLineItemSerial = liSelected.GetSerialization();
            }
            catch
            {
                // Just backwards compatibility...
            }

            SetupConfigurator(
                                configurator,
                                configuratorStruct,
                                gClientID,
                                SpecialOrder,
                                false,
                                false,
                                false,
                                limSelected.UnitConfigLastModified,
                                limSelected.BrandID,
                                limSelected.IsDealerQuoteLine,
                                configuratorAppDomain != null,
                                null,
                                limSelected
                             );


            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            // Edit mode is required when any child of liSelected came from the pre-finish
            // configurator. The loop stops at the first such child.
            bool RequireEditMode = false;

            foreach (clsLineItem iLI in liSelected.LineItems)
            {
                if (iLI.ConfiguratorType == ConfiguratorTypes.OldParadigmPreFinishConfigurator)
                {
                    RequireEditMode = true;
                    break;
                }
            }

            ConfiguratorLineItemMasterParams configuratorParams = new ConfiguratorLineItemMasterParams();
            string strLineItemMasterParamsString;
            if (RequireEditMode)
            {
                // Edit mode sends the whole selected master so existing pre-finish items can be
                // changed. Otherwise a multi-new session starts from an empty list and a blank
                // master.
                SetLineItemMasterParams(configuratorParams, limSelected, false);
                strLineItemMasterParamsString = configuratorParams.GetSerialization();
                returnVal = configurator.EditLineItemMaster(
                                                                ref strLineItemMasterParamsString
                                                           );
            }
            else
            {
                SetLineItemMasterParams(configuratorParams, new LineItemMasterList(), new clsLineItemMaster(), false);
                strLineItemMasterParamsString = configuratorParams.GetSerialization();
                returnVal = configurator.NewLineItemMasterMulti(
                                                                    ref strLineItemMasterParamsString
                                                               );
            }

            // The string is loaded back whether or not the call succeeded, but the returned list
            // is read only on success.
            configuratorParams.LoadSerialization(strLineItemMasterParamsString);

            bool bPreFinished = false;

            //Handle the return LineItems.
            if (returnVal)
            {
                //RequireEditMode indicates that PreFinishConfigurator should be removed
                int i = 0;
                // Pre-finish children are removed in place. The index advances only when nothing
                // was removed, so adjacent matches are not skipped: A, PF, PF, B becomes A, B.
                // With no pre-finish children, nothing is removed.
                while (i < liSelected.LineItems.Count)
                {
                    if (liSelected.LineItems[i].ConfiguratorType == ConfiguratorTypes.OldParadigmPreFinishConfigurator)
                    {
                        liSelected.LineItems.RemoveAt(i);
                    }
                    else
                    {
                        i++;
                    }
                }

                // Every line item of every returned master is appended to liSelected. PreFinished
                // becomes true if any appended item is pre-finished.
                foreach (clsLineItemMaster tempLIM in configuratorParams.LineItemMasterList)
                {
                    foreach (clsLineItem iLI in tempLIM.LineItems)
                    {
                        liSelected.LineItems.Add(iLI);
                        bPreFinished = bPreFinished || iLI.PreFinished;
                    }
                }

                // A Pre-Finishing catalog item counts as pre-finished whatever the configurator
                // returned.
                if (liSelected.CatalogItemType == "Pre-Finishing")
                {
                    bPreFinished = true;
                }
            }

            // The state update and cleanup run after both success and failure.
            UpdateStateAfterConfigurator(configurator, false);
            if (!ConfiguratorCachingEnabled)
            {
                Cleanup(configurator, configuratorAppDomain);
            }

            // PreFinished is written only on success, so a failed session leaves the outer item's
            // flag untouched.
            if (returnVal)
            {
                //Update the outer LIM's pre-finished status based on CatalogItemType as well as whether
                //a value add was found (this can happen if the value add is on the outer LI).
                liSelected.PreFinished = bPreFinished;
            }

            // Services are restored even when the session failed.
            limSelected.RestoreServiceLines(tempServices);

            return returnVal;
        }

        /// <summary>
        ///     Used to call value adds for quote lines and non-configurable catalog items.
        /// </summary>
        /// <param name="limSelected">Line Item Master to be updated.</param>
        /// <param name="liSelected">Outer configured line item on the LineItemMaster to be updated.</param>
        /// <param name="gClientID">Client's Guid.</param>
        /// <param name="QuoteID">Quote's Guid.</param>
        /// <param name="SpecialOrder">Whether or not the line is a special order.</param>
        public bool AddValueAdd(
                                 ref clsLineItemMaster limSelected,
                                 ref clsLineItem liSelected,
                                 Guid gClientID,
                                 Guid QuoteID,
                                 bool SpecialOrder
                               )
        {
            // A line that is itself a multiple value-add item returns false without launching
            // anything. All others run with multi-select allowed.
            if (liSelected.ConfiguratorType == ConfiguratorTypes.OldParadigmMultipleValueAddConfigurator)
            {
                return false;
            }
            return AddValueAdd(ref limSelected, ref liSelected, gClientID, QuoteID, SpecialOrder, true);
        }
    }
}
