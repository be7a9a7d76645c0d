/*
 * Drives the external configurator components that edit, reprice and fill in quote lines, and
 * answers product questions such as question groups, series and product trees for a brand. Most
 * operations follow one sequence: resolve a ConfiguratorStruct through ObtainConfiguratorStruct,
 * obtain a configurator, call SetupConfigurator, invoke the operation, then release the
 * configurator in a finally block. A configurator comes in two kinds. An IConfigurator exchanges
 * data as serialized strings, while an IConfiguratorNoDomain is handed the objects themselves.
 * Line-changing calls first snapshot the line in a PreEditLineItemMaster.
 * AfterUpdateLineItemMaster then either re-adds the saved order numbers and T&C entries to the
 * accepted line and refreshes it, or re-adds them to the snapshot on cancel. Instance state such
 * as m_oQuote, oCS, m_bReadOnly, UserConfigurationChanges and ConfiguratorCachingEnabled shapes
 * every call.
 */
using System;
using System.Xml.XPath;
using System.Windows.Forms;

using TormeVex;
using ZALDETIA.UserPerformance;
using TormeVex.Types;
using TormeVex.Brands;
using TormeVex.InTouch;
using ZALDETIA.ApplicationPrefs;
using TormeVex.Helpers;
using TormeVex.Quotation;
using TormeVex.Assessments;
using TormeVex.Productivity;
using TormeVex.NameValue;
using TormeVex.Translations;
using ZALDETIA.ApplicationObject;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Translations.ResourceNames;
using WeltaRia;

namespace ZALDETIA.CallOldParadigm
{
    public partial class CallConfigurator : IDisposable
    {
        #region Public Methods/Properties

        /// <summary>
        /// Returns true only when the configurator accepts the edit and Params.LineItemMaster is
        /// still non-null. On false, Params.LineItemMaster is replaced by the snapshot copy taken
        /// before the edit. Invalid data, missing PK files or a needed transformation return false
        /// before any configurator is obtained. A MissingPKException is shown to the user and
        /// becomes false. Any other exception propagates after cleanup, skipping the restore and
        /// post-edit steps.
        /// </summary>
        public bool CallConfiguratorEditLineItemMaster( CallConfiguratorEditParams Params )
        {
            // Invalid line data ends the call here, before the wait cursor is set.
            if (!ValidData(Params.LineItemMaster, Params.InAssessmentMode)) return false;
            DisplayRemoteWarning();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            bool RetVal = false;

            // Captured before the edit as the starting counter for sash renumbering in
            // AfterEditLineItemMaster. Without a quote it is 1, and that renumbering step is
            // skipped anyway when there is no quote.
            int nextMinorLineNumber = (m_oQuote == null) ? 1 : m_oQuote.NextLineItemNumber;
            Guid configuratorVersion = Params.LineItemMaster.ConfiguratorVersion;
            ConfiguratorClasses configClass = Params.LineItemMaster.ConfiguratorClass;

            // A line with no configurator version, opened in assessment mode, falls back to the
            // quote's assessment configurator version. The configurator class for that lookup is
            // reset to Undefined instead of the line's stored class.
            if (configuratorVersion == Guid.Empty &&
                Params.InAssessmentMode.IsTrue())
            {
                configuratorVersion = Params.LineItemMaster.TouchQuote.AssessmentConfiguratorVersion;
                configClass = ConfiguratorClasses.Undefined;
            }

            // A caller-supplied struct skips the lookup entirely. Otherwise the version info comes
            // from oLDA when it is set, else from oDA, and is passed through
            // ObtainConfiguratorStruct with the instance's m_bUseLatestPK flag.
            ConfiguratorStruct CS = Params.OverrideConfiguratorStruct;

            if (CS == null)
            {
                CS = ObtainConfiguratorStruct(
                    (oLDA ?? oDA).GetVersionInfo(configuratorVersion),
                    m_bUseLatestPK, configClass);
            }

            ConfiguratorStruct VersionInfo = CS;
            // An empty Version means no usable PK was found. The message names the line's
            // ProductKnowledgeVer, and the method returns false with nothing changed.
            if (VersionInfo.Version == Guid.Empty)
            {
                ZALDETIABox.Show(string.Format(CallParadigmResources.Strings.TheEditUnitPKVersionMissingRequiredfiles, Params.LineItemMaster.ProductKnowledgeVer), CallParadigmResources.Strings.PKMissingFile, MessageBoxButtons.OK);
                return RetVal;
            }

            // m_bReadOnly is instance state, so this edit's read-only flag stays recorded on the
            // object after the call returns.
            m_bReadOnly = Params.ReadOnly;

            // Stops the edit when a brand transformation lies between the line's PK version and
            // the target version. The check has already shown its message, so false is returned
            // silently here.
            if (CheckForTransformationPKOnEdit(Params.LineItemMaster, VersionInfo))
            {
                return false;
            }

            ConfiguratorLineItemMasterParams configParams = new ConfiguratorLineItemMasterParams();

            IConfiguratorNoDomain oFastNonUDTConfigurator;
            IConfigurator oDLL;
            AppDomain oAppDomain;

            // RetrieveConfigurator fills the out variables. The branch below treats a non-null
            // oDLL as the string-serialized path and otherwise uses oFastNonUDTConfigurator.
            // oAppDomain's nullness is passed to SetupConfigurator, and the variable itself is
            // handed to CleanupIfNeeded.
            RetrieveConfigurator(VersionInfo, out oFastNonUDTConfigurator, out oDLL, out oAppDomain);
            configParams.ConfiguratorCalledFromPurchaseView = Params.ConfiguratorCalledFromPurchaseView;

            // Taken before any configurator call. The constructor copies the line by serializing
            // and reloading it, so changes the configurator makes to Params.LineItemMaster do not
            // reach OriginalLIM. The snapshot also keeps separate copies of the order numbers and
            // T&C entries for re-adding after the edit.
            var PreEditLIM = new PreEditLineItemMaster(Params.LineItemMaster, Params.KeepPrices, Params.KeepCustomerPrices);
            try
            {
                // String path: preferences, edit parameters and user configuration changes all
                // cross to the configurator as serialized text and are loaded back from text.
                if (oDLL != null)
                {
                    oDLL.AllowPerformanceDataToBeWritten = true;
                    oDLL.ConfigurationSessionPerformanceData = Params.ConfigurationSessionPerformanceData;  //caches current performance profile settings at the sart of configuration session
                    oDLL.ReadOnly = Params.ReadOnly;
                    oDLL.LockMullType = Params.LockMullType;
                    oDLL.AllowMultiSelect = Params.AllowMultiSelect;
                    oDLL.AllowChangeBrandOnEdit = Params.AllowChangeBrandOnEdit;
                    // The per-session flags are set before setup, and the parameters are
                    // serialized only after it. The arguments match the direct path below except
                    // the AppDomain flag and the extra trailing true that the direct path passes.
                    SetupConfigurator(oDLL, VersionInfo, GetQuoteClientID(), false, Params.KeepPrices, Params.KeepCustomerPrices, false,
                        Params.LineItemMaster.UnitConfigLastModified,
                        Params.LineItemMaster.BrandID,
                        Params.LineItemMaster.IsDealerQuoteLine,
                        oAppDomain != null, null, Params.LineItemMaster, Params.RunNomenclaturePKTest);

                    oDLL.ParentConfiguratorType = Params.ParentConfiguratorType;

                    if (Params.PreferenceConfiguration != null)
                    {
                        oDLL.PreferenceGroupsConfigurationXML = Params.PreferenceConfiguration.GetSerialization();
                    }

                    // Params must be copied into configParams before serializing, otherwise the
                    // configurator would receive the defaults of a freshly constructed
                    // ConfiguratorLineItemMasterParams.
                    Params.SyncToLineItemMasterParams(configParams);

                    string config = configParams.GetSerialization();
                    // The wait cursor set at the start is cleared just before control passes to
                    // the configurator.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    // config is passed by ref, and the edited result comes back in the same
                    // string. It is reloaded into configParams and synced back into Params whether
                    // RetVal is true or false.
                    RetVal = oDLL.EditLineItemMaster(ref config);
                    configParams.LoadSerialization(config);
                    Params.SyncFromLineItemMasterParams(configParams);

                    // Only a caller-provided UserConfigurationChanges object is touched. It is
                    // refilled from the configurator's serialized changes, or set to null when the
                    // configurator reports a null or empty string.
                    if (UserConfigurationChanges != null)
                    {
                        if (!string.IsNullOrEmpty(oDLL.UserConfigurationChangesSerialized))
                        {
                            UserConfigurationChanges.LoadSerialization(oDLL.UserConfigurationChangesSerialized);
                        }
                        else
                        {
                            UserConfigurationChanges = null;
                        }
                    }

                }
                else
                {
                    // UpdatedPreferences is copied into configParams only on this direct-object
                    // path.
                    configParams.UpdatedPreferences = Params.UpdatedPreferences;
                    oFastNonUDTConfigurator.AllowPerformanceDataToBeWritten = true;
                    oFastNonUDTConfigurator.ConfigurationSessionPerformanceData = Params.ConfigurationSessionPerformanceData;  //caches current performance profile settings at the sart of configuration session
                    oFastNonUDTConfigurator.ReadOnly = Params.ReadOnly;
                    oFastNonUDTConfigurator.LockMullType = Params.LockMullType;
                    oFastNonUDTConfigurator.AllowMultiSelect = Params.AllowMultiSelect;
                    oFastNonUDTConfigurator.AllowChangeBrandOnEdit = Params.AllowChangeBrandOnEdit;

                    SetupConfigurator(oFastNonUDTConfigurator, VersionInfo, GetQuoteClientID(), false, Params.KeepPrices, Params.KeepCustomerPrices, false,
                                Params.LineItemMaster.UnitConfigLastModified,
                                Params.LineItemMaster.BrandID,
                                Params.LineItemMaster.IsDealerQuoteLine,
                                false, null, Params.LineItemMaster, Params.RunNomenclaturePKTest, true);

                    oFastNonUDTConfigurator.ParentConfiguratorType = Params.ParentConfiguratorType;
                    Params.SyncToLineItemMasterParams(configParams);

                    // The preference configuration is handed over as an object, possibly null,
                    // instead of as serialized XML as on the string path.
                    oFastNonUDTConfigurator.PreferenceGroupsConfiguration = Params.PreferenceConfiguration;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    // configParams is passed as an object, so its contents after the call are read
                    // back directly, without deserialization.
                    RetVal = oFastNonUDTConfigurator.EditLineItemMaster(configParams);
                    Params.SyncFromLineItemMasterParams(configParams);
                }

                // Reached only when neither configurator call threw. The edit passes true as the
                // last argument, whereas SetPKData and UpdatePrice pass false.
                UpdateStateAfterConfigurator(oFastNonUDTConfigurator, oDLL, true);
            }

            catch (MissingPKException oMPE)
            {
                // Converting the exception to false lets the code below restore the original line
                // and run the cancel handling, as for a user cancel.
                MessageBox.Show(oMPE.Message, CallParadigmResources.Strings.EditLineItem, MessageBoxButtons.OK, MessageBoxIcon.Error);
                RetVal = false;
            }

            finally
            {
                // Runs whether the call succeeded, failed or threw, so the configurator and any
                // AppDomain are always released.
                CleanupIfNeeded(oFastNonUDTConfigurator, oDLL, oAppDomain);
            }


            // A rejected edit, or a line the configurator cleared to null, puts the pre-edit copy
            // back into Params.LineItemMaster. RetVal is forced to false so the null case is
            // treated as a cancel.
            if (Params.LineItemMaster == null || !RetVal)
            {
                RetVal = false;
                Params.LineItemMaster = PreEditLIM.OriginalLIM;
            }

            // Called for both outcomes. An accepted edit gets renumbering, flag roll-ups and line
            // refresh. A cancelled edit has its order numbers and T&C entries re-added to the
            // snapshot that Params.LineItemMaster now holds.
            AfterEditLineItemMaster(
                Params.LineItemMaster, PreEditLIM, RetVal,
                ref nextMinorLineNumber, GetQuoteClientID(), Params.KeepPrices, Params.KeepCustomerPrices);

            if (RetVal)
            {
                // Extra lines returned with the edit get consecutive base numbers, starting at
                // BaseLIMObjectForNewLine.Number and stepping by clsQuotation.LineNumberSeed. For
                // example, a start of 30 and a seed of 10 give 30, 40, 50. BaseLIMObjectForNewLine
                // must be non-null whenever AdditionalLines has items.
                if (Params.AdditionalLines != null &&
                    Params.AdditionalLines.Count != 0)
                {
                    int baseLIMNumberIncrement = clsQuotation.LineNumberSeed;
                    int nextOpenNumber = Params.BaseLIMObjectForNewLine.Number;
                    // One timestamp is shared by all added lines, so they carry the same
                    // LastPKModification.
                    DateTime now = GetCurrentTime();
                    for (int i = 0; i < Params.AdditionalLines.Count; i++)
                    {
                        clsLineItemMaster lim = Params.AdditionalLines[i];
                        // The edited line may also appear in the list. It is skipped without
                        // consuming a number, since it keeps its own number.
                        if (lim.LineItemMasterID == Params.LineItemMaster.LineItemMasterID) continue;
                        lim.InitializeBaseNumber(nextOpenNumber);
                        nextOpenNumber += baseLIMNumberIncrement;
                        // Each added line takes the class the struct actually loaded. Its line
                        // items are then refreshed with both keep-price flags false.
                        lim.ConfiguratorClass = VersionInfo.ClassToLoad;
                        lim.LastPKModification = now;

                        UpdateLIs(lim, GetQuoteClientID(), false, false);
                        // Managed accessories are applied only when a quote is loaded and it has
                        // at least one.
                        if (m_oQuote != null && m_oQuote.ManagedAccessories.Count > 0)
                        {
                            ManagedAccessoryHelpers.SetMangedAccessories(lim, m_oQuote.ManagedAccessories, m_oQuote);
                        }
                    }
                }

                // Test results are copied out only for a successful edit that asked for the test.
                // On the string path they come from the deserialized configParams.
                if (Params.RunNomenclaturePKTest)
                {
                    Params.NomenclaturePKTestData = configParams.NomenclatureTestResults;
                }
            }

            return RetVal;
        }

        /// <summary>
        /// Returns true, after showing a message, when the line's brand has a transformation PK
        /// version strictly above the line's PK version and at or below the target version. For
        /// example, a line at 5 with target 8 is blocked by an entry at 7 or 8, but not by one at 5
        /// or 9. Lines with an assessment but no configuration, or already at or above the target,
        /// return false without reading the list.
        /// </summary>
        private bool CheckForTransformationPKOnEdit(clsLineItemMaster line, ConfiguratorStruct versioninfo)
        {
            if (line.HasAssessmentWithoutConfiguration())
            {
                return false;
            }

            if (line.ProductKnowledgeVer < versioninfo.PKVersion)
            {
                // The list is read from oLDA when it is set, else from oDA. The loop stops at the
                // first entry that matches, because any single match blocks the edit.
                TransformationPKInfoList transformationInfo = (oLDA ?? oDA).GetTransformationPKInfo();
                int transformationRequiredToVersion = -1;

                foreach (TransformationPKInfo info in transformationInfo)
                {
                    if (info.BrandID == line.BrandID &&
                        info.PKVersion > line.ProductKnowledgeVer &&
                        info.PKVersion <= versioninfo.PKVersion)
                    {
                        transformationRequiredToVersion = info.PKVersion;
                        break;
                    }
                }

                if (transformationRequiredToVersion != -1)
                {
                    MessageBox.Show(CallParadigmResources.Strings.TransformationRequiredOnEditMessage, CallParadigmResources.Strings.EditLineItem);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Throws only when the AppDomain interface is required while an assessment configurator
        /// controller is set. In every other combination it does nothing.
        /// </summary>
        private void ThrowIfUnableToUseAppDomain(bool useAppDomain)
        {
            if (useAppDomain && AssessmentConfiguratorController != null)
            {
                throw new ApplicationException("The specified configurator and PK version require the app domain interface and cannot be used in with the assessment controller.");
            }
        }


        /// <summary>
        /// For an accepted edit, renumbers sub-line items on quotes that have been ordered or
        /// booked, and rolls child flags up onto the first line item. In every case it then calls
        /// AfterUpdateLineItemMaster with UpdateLIs enabled and latest-PK data acquisition
        /// requested. nextMinorLineNumber is by ref, so renumbering advances the caller's counter.
        /// </summary>
        private void AfterEditLineItemMaster(clsLineItemMaster updatedLine,
            PreEditLineItemMaster originalLine,
            bool accepted,
            ref int nextMinorLineNumber,
            Guid clientID, bool keepOverrideDealerPrice, bool keepOverrideCustomerPrice)
        {
            if (accepted)
            {
                bool _PKPreFinished = false;
                bool _PreFinished = false;
                bool _PKExtendedInstallWarranty = false;

                // Sashes are renumbered only when the unit is a part of a changed order or booked.
                // Otherwise they would already be saved with new numbers and the number in the quote list would be wrong.

                if ((m_oQuote != null) &&
                    ((m_oQuote.FirstOrderDate != DateTime.MinValue) || m_oQuote.WasBooked))
                {
                    // Renumbering also needs a counter above 1. The edit supplies the quote's
                    // NextLineItemNumber, captured before the configurator ran.
                    if (nextMinorLineNumber > 1)
                    {
                        foreach (clsLineItem oLI in updatedLine.LineItems)
                        {
                            SetLineItemNumber(ref nextMinorLineNumber, oLI);
                        }                        
                    }
                }
                // Only the first line item's direct children are read. Each flag becomes true if
                // any child has it and false if none does, so an item with no children ends with
                // those flags false.
                if (updatedLine.LineItems.Count > 0)
                {
                    if (((clsLineItem)updatedLine.LineItems[0]).LineItems.Count > 0)
                    {
                        foreach (clsLineItem childLineItem in ((clsLineItem)updatedLine.LineItems[0]).LineItems)
                        {
                            _PKPreFinished |= childLineItem.PKPreFinished;
                            _PreFinished |= childLineItem.PreFinished;
                            _PKExtendedInstallWarranty |= childLineItem.PKExtendedInstallWarranty;
                        }
                    }

                    // PKPreFinished is overwritten only when the first item has unit or composite
                    // lines. PreFinished and PKExtendedInstallWarranty are always overwritten.
                    if (((clsLineItem)updatedLine.LineItems[0]).HasUnitOrCompositeLines())
                    {
                        ((clsLineItem)updatedLine.LineItems[0]).PKPreFinished = _PKPreFinished;
                    }

                    ((clsLineItem)updatedLine.LineItems[0]).PreFinished = _PreFinished;
                    ((clsLineItem)updatedLine.LineItems[0]).PKExtendedInstallWarranty = _PKExtendedInstallWarranty;
                }

            }

            // Passing false for ignoreOtherConfigTypes makes UpdateLIs run on accept, and true
            // requests AcquireDataFromLatestPK.
            AfterUpdateLineItemMaster(updatedLine, originalLine, accepted,
                clientID, keepOverrideDealerPrice, keepOverrideCustomerPrice, false, true);
        }


        /// <param name="ignoreOtherConfigTypes">
        /// For the use cases in which the configurator is being used for some other more minor purpose (and not for editing line item masters).
        /// </param>
        /// <param name="acquireDataFromLatestPK">
        /// Indicates whether should import additional settings from registry. Additional settings are used by PK only.
        /// </param>
        private void AfterUpdateLineItemMaster(
            clsLineItemMaster updatedLine, 
            PreEditLineItemMaster originalLine, 
            bool accepted,
            Guid clientID, bool keepOverrideDealerPrice, bool keepOverrideCustomerPrice,
            bool ignoreOtherConfigTypes,
            bool acquireDataFromLatestPK)
        {
            // An accepted update re-adds the saved order numbers and T&C entries to updatedLine,
            // stamps it, refreshes its items unless ignoreOtherConfigTypes is set, applies managed
            // accessories, and optionally pulls data from the latest PK. A rejected update leaves
            // updatedLine untouched and re-adds the saved entries only to the snapshot's
            // OriginalLIM.
            if (accepted)
            {
                //Restore data that might have gotten whacked by CS.LineItemMaster = clsLineItemMaster
                originalLine.RestoreOnAcceptEdit(updatedLine);
                // The timestamp is taken after the restore and before UpdateLIs, from
                // GetCurrentTime rather than directly from the system clock.
                updatedLine.LastPKModification = GetCurrentTime();

                if (!ignoreOtherConfigTypes)
                {
                    // The caller's keep-price flags are passed through unchanged. SetPKData always
                    // passes true for both, while the added lines of an edit pass false.
                    UpdateLIs(updatedLine, clientID, keepOverrideDealerPrice, keepOverrideCustomerPrice);
                }

                if (m_oQuote != null && m_oQuote.ManagedAccessories.Count > 0)
                {
                    ManagedAccessoryHelpers.SetMangedAccessories(updatedLine, m_oQuote.ManagedAccessories, m_oQuote);
                }

                // SetPKData passes false here, while the edit and UpdatePrice pass true.
                if (acquireDataFromLatestPK)
                {
                    AcquireDataFromLatestPK(updatedLine, keepOverrideDealerPrice, keepOverrideCustomerPrice);
                }
            }
            else //Not accepted
            {
                // On cancel the entries go onto the snapshot's own line. The edit method has
                // already placed that line back into Params.LineItemMaster.
                originalLine.RestoreOnCancelEdit();
            }
        }


        /// <summary>
        /// Walks the tree depth-first, each item before its children. An item numbered at or above
        /// the counter takes the counter's value and advances it. Lower numbers are kept and do not
        /// advance the counter. For example, with the counter at 5, items numbered 7, 3 and 9 in
        /// that order become 5, 3 and 6, and the counter ends at 7.
        /// </summary>
        private void SetLineItemNumber(ref int NextMinorNumber, clsLineItem oLI)
        {
            if (oLI.Number >= NextMinorNumber)
            {
                oLI.Number = NextMinorNumber;
                NextMinorNumber += 1;
            }
            foreach (clsLineItem oItem in oLI.LineItems)
            {
                SetLineItemNumber(ref NextMinorNumber, oItem);
            }
        }




        #region Public interface
        /// <summary>
        /// This method invokes the set order data on the configurator and then processes the data updates
        /// for specfic work on the line items as is needed in VQ
        /// </summary>
        /// <param name="oIM">OIM to setup</param>
        /// <param name="namevalues">This data is passed into the configurator and used to lookup data in it's data source</param>
        /// <returns>True of OIM setup completed</returns>
        public bool SetPKData(ref clsLineItemMaster oIM, NameGuidValueList namevalues)
        {
            // An invalid line returns false without obtaining a configurator. The call has no
            // catch block, so an exception propagates after cleanup and AfterUpdateLineItemMaster
            // is skipped.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            bool retval = false;

            // Both keep-price flags are fixed to true, so this call always asks to preserve dealer
            // and customer prices.
            bool KeepPrices = true;
            bool KeepCustomerPrices = true;

            // Uses the single-argument ValidData overload, unlike the edit and UpdatePrice, which
            // also pass an assessment mode.
            bool validData = ValidData(oIM);

            if (validData)
            {
                // The version comes from the line's own ConfiguratorVersion, looked up in oLDA
                // when it is set, else in oDA.
                ConfiguratorStruct ConfiguratorStruct = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(oIM.ConfiguratorVersion),
                                                                                                                                                   m_bUseLatestPK,
                                                                                                                                                   oIM.ConfiguratorClass);




                IConfiguratorNoDomain oFastNonUDTConfigurator;
                IConfigurator oDLL;
                AppDomain oAppDomain;

                RetrieveConfigurator(ConfiguratorStruct, out oFastNonUDTConfigurator, out oDLL, out oAppDomain);

                // The snapshot is taken before the configurator runs and later serves
                // AfterUpdateLineItemMaster for restoring.
                var PreEditLIM = new PreEditLineItemMaster(oIM, KeepPrices, KeepCustomerPrices);
                try
                {
                    if (oDLL != null)
                    {
                        SetupConfigurator(oDLL, ConfiguratorStruct, GetQuoteClientID(), false, KeepPrices, KeepCustomerPrices, false,
                            oIM.UnitConfigLastModified,
                            oIM.BrandID,
                            oIM.IsDealerQuoteLine,
                            oAppDomain != null, null, oIM, false);

                        // The serialized line is passed by ref together with the serialized
                        // name/value list, and the returned string carries the updated line.
                        string OrderData = oIM.GetSerialization();
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                        retval = oDLL.SetPKData(ref OrderData, namevalues.GetSerialization());

                        // The caller's ref now points to a new instance, so any other reference to
                        // the old object does not see the configurator's changes.
                        oIM = new clsLineItemMaster();
                        oIM.LoadSerialization(OrderData);
                    }
                    else
                    {
                        SetupConfigurator(oFastNonUDTConfigurator, ConfiguratorStruct, GetQuoteClientID(), false, KeepPrices, KeepCustomerPrices, false,
                            oIM.UnitConfigLastModified,
                            oIM.BrandID,
                            oIM.IsDealerQuoteLine,
                            false, null, oIM, false);

                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                        // The line is passed by ref on this path too, so the configurator may hand
                        // back a different instance.
                        retval = oFastNonUDTConfigurator.SetPKData(ref oIM, namevalues.GetSerialization());
                    }

                    // Passes false as the last argument, where the edit passes true.
                    UpdateStateAfterConfigurator(oFastNonUDTConfigurator, oDLL, false);

                }
                finally
                {
                    CleanupIfNeeded(oFastNonUDTConfigurator, oDLL, oAppDomain);
                }

                // The single & evaluates both operands. The update counts as accepted only for a
                // non-null line with a true result, and no latest-PK data is acquired.
                AfterUpdateLineItemMaster(oIM, PreEditLIM, oIM != null & retval, GetQuoteClientID(), KeepPrices, KeepCustomerPrices, false, false);
            }

            return retval;
        }

        /// <summary>
        /// This method invokes the Update line item mast on the configurator and then processes the data updates
        /// for specfic work on the line items as is needed in VQ
        /// </summary>
        /// <param name="oIM">OIM to setup</param>
        /// <param name="KeepPrices">Preserve the dealer prices of the line when doing the configurator update</param>
        /// <param name="KeepCustomerPrices">Preserver the customer prices of the lines when doing the configurator update</param>
        /// <param name="UseLastestPK">Indicates that the lastest production PK should be attached to this line to have it's prices updated</param>
        /// <param name="ErrorMessage">IF the result fails, this indicates a failure message</param>
        /// <param name="forCopy">Indicates that the update is being done for a copy operation</param>
        /// <returns>True of update completed</returns>
        public bool UpdatePrice(ref clsLineItemMaster oIM, bool KeepPrices, bool KeepCustomerPrices, bool UseLastestPK, ref string ErrorMessage, bool forCopy)
        {

            // ErrorMessage is written only on failure. It gets a fixed missing-unit-config message
            // for invalid data, or the configurator's ReturnCodeSupplement when the update returns
            // false.
            bool retval = false;

            if (ValidData(oIM, AssessmentModes.False))
            {
                ConfiguratorStruct ConfiguratorStruct;

                // With UseLastestPK the shared oCS struct is the starting point. Otherwise the
                // version from GetConfiguratorVersionForUpdates is looked up in oLDA when it is
                // set, else in oDA. UseLastestPK then replaces m_bUseLatestPK in
                // ObtainConfiguratorStruct.
                if (UseLastestPK == true)
                    ConfiguratorStruct = oCS;
                else
                {
                    if (oLDA != null)
                        ConfiguratorStruct = oLDA.GetVersionInfo(oIM.GetConfiguratorVersionForUpdates());
                    else
                        ConfiguratorStruct = oDA.GetVersionInfo(oIM.GetConfiguratorVersionForUpdates());
                }

                ConfiguratorStruct = ObtainConfiguratorStruct(ConfiguratorStruct,
                                                              UseLastestPK,
                                                              oIM.ConfiguratorClass);


                IConfiguratorNoDomain oFastNonUDTConfigurator;
                IConfigurator oDLL;
                AppDomain oAppDomain;

                RetrieveConfigurator(ConfiguratorStruct, out oFastNonUDTConfigurator, out oDLL, out oAppDomain);

                var PreEditLIM = new PreEditLineItemMaster(oIM, KeepPrices, KeepCustomerPrices);
                try
                {
                    // The same parameter object serves both paths. UseThreadedDialog is always
                    // true here, and ForCopy passes the caller's forCopy flag through.
                    var copyParams = new CallConfiguratorCopyParams
                    {
                        LineItemMaster = oIM,
                        KeepPrices = KeepPrices,
                        KeepCustomerPrices = KeepCustomerPrices,
                        UseThreadedDialog = true,
                        ForCopy = forCopy,
                    };

                    if (oDLL != null)
                    {
                        // The seventh argument is true here, where the edit and SetPKData pass
                        // false, and the brand comes from GetBrandIDForUpdates rather than
                        // BrandID.
                        SetupConfigurator(oDLL, ConfiguratorStruct, GetQuoteClientID(),
                            false,
                            KeepPrices, KeepCustomerPrices,
                            true,
                            oIM.UnitConfigLastModified,
                            oIM.GetBrandIDForUpdates(),
                            oIM.IsDealerQuoteLine,
                            oAppDomain != null, null, oIM, false);

                        // Saved so that the ItemID on the line returned by the configurator can be
                        // set back to this value.
                        int OriginalItemID = oIM.ItemID;

                        string OrderData = copyParams.GetSerialization();

                        // Set on both paths immediately before the update call.
                        oDLL.KeepLineNumbersOnCopy = true;
                        retval = oDLL.UpdateLineItemMasterForCopy(ref OrderData);
                        if (retval == false)
                            ErrorMessage = oDLL.ReturnCodeSupplement;

                        // A fresh parameter object is deserialized from the returned string, so
                        // oIM becomes a new instance taken from its LineItemMaster.
                        copyParams = new CallConfiguratorCopyParams();
                        copyParams.LoadSerialization(OrderData);
                        oIM = copyParams.LineItemMaster;
                        oIM.ItemID = OriginalItemID;

                        // The check runs only when oCS.ConfiguratorType equals 8. It requires at
                        // least one line item, validates that item's part number, and only writes
                        // an error message onto it, leaving retval unchanged.
                        if (oCS.ConfiguratorType == 8)
                        {
                            if (oDLL.ValidItemCode(oIM.LineItems[0].PartNumber.ToString()) == false)
                            {
                                oIM.LineItems[0].LineItemControlErrorMessage =
                                    "This is an invalid catalog item.";
                            }
                        }
                    }
                    else
                    {
                        SetupConfigurator(oFastNonUDTConfigurator, ConfiguratorStruct, GetQuoteClientID(),
                            false,
                            KeepPrices, KeepCustomerPrices,
                            true,
                            oIM.UnitConfigLastModified,
                            oIM.GetBrandIDForUpdates(),
                            oIM.IsDealerQuoteLine,
                            false, null, oIM, false);

                        int OriginalItemID = oIM.ItemID;

                        oFastNonUDTConfigurator.KeepLineNumbersOnCopy = true;
                        // The parameter object is passed directly, so the updated line is read
                        // back from copyParams.LineItemMaster after the call.
                        retval = oFastNonUDTConfigurator.UpdateLineItemMasterForCopy(copyParams);
                        if (retval == false)
                            ErrorMessage = oFastNonUDTConfigurator.ReturnCodeSupplement;

                        oIM = copyParams.LineItemMaster;
                        oIM.ItemID = OriginalItemID;

                        if (oCS.ConfiguratorType == 8)
                        {
                            if (oFastNonUDTConfigurator.ValidItemCode(oIM.LineItems[0].PartNumber.ToString()) == false)
                            {
                                oIM.LineItems[0].LineItemControlErrorMessage =
                                    "This is an invalid catalog item.";
                            }
                        }

                    }

                    // Reached only when the update call did not throw, and passes false as the
                    // last argument, like SetPKData.
                    UpdateStateAfterConfigurator(oFastNonUDTConfigurator, oDLL, false);

                }
                finally
                {
                    CleanupIfNeeded(oFastNonUDTConfigurator, oDLL, oAppDomain);
                }

                // Passes true to acquire data from the latest PK, unlike SetPKData. The accepted
                // test is the same non-null-and-true check.
                AfterUpdateLineItemMaster(oIM, PreEditLIM, oIM != null & retval, GetQuoteClientID(), KeepPrices, KeepCustomerPrices, false, true);
            }
            else
            {
                // Invalid line data never reaches a configurator, and only ErrorMessage is set.
                ErrorMessage = CallParadigmResources.Strings.FailedToAddLineItemCauseMissingUnitConfig;
            }
            return retval;
        }

        /// <summary>
        /// Preload the Configurator by making a call to the configurator when the application starts
        /// This allows the DA type to be inferred and used at a later time
        /// Function is relied upon by the Pop-up Quote Editor
        /// Function was created for Verbatim DA
        /// </summary>
        public void PreloadData()
        {
            // When the struct for oCS needs the AppDomain interface, nothing is created and the
            // method does nothing. Otherwise it creates a direct configurator and runs its non-PK
            // cache initialization with the current user's performance profile, or an empty string
            // when no user is set.
            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);
            IConfiguratorNoDomain oNonAppDomainConfigurator = null;

            if (!useAppDomain)
            {
                oNonAppDomainConfigurator = CreateConfigurator(ConfiguratorStruct);
            }

            try
            {
                if (oNonAppDomainConfigurator != null)
                {
                    // Setup uses an empty client ID, brand 0 and DateTime.MinValue, so no
                    // particular quote line or brand is involved.
                    SetupConfigurator(oNonAppDomainConfigurator, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, 0, false, true, null, null, false, false);
                    oNonAppDomainConfigurator.AllowPerformanceDataToBeWritten = true;

                    string PerformanceProfile = String.Empty;
                    if (oUser != null)
                    {
                        PerformanceProfile = oUser.PerformanceProfile;
                    }

                    var argInitializationForNonPKCacheData = new InitializationForNonPKCacheDataParms(PerformanceProfile);

                    oNonAppDomainConfigurator.RunForLoadInitializationForNonPKCacheData(argInitializationForNonPKCacheData);
                }
            }
            finally
            {
                // Cleanup always runs here, even when nothing was created, and regardless of
                // ConfiguratorCachingEnabled.
                Cleanup(oNonAppDomainConfigurator);
            }
        }

        /// <summary>
        /// Creates a new PK window/Door Cache across the application
        /// This relies on the Configurator Call to properly load up the PK data from whatever type (Render/Local) and 
        /// return a proper cache to the application for global use.
        /// Function is relied upon by the Splash screen of Vqconnect for loading
        /// </summary>
        /// <returns>true if creation of configuration was a success</returns>
        public bool CreatePKCache()
        {
            // Throws before creating anything when the struct for oCS needs the AppDomain
            // interface. The returned value reports only whether the configurator produced a
            // non-null cache.
            bool retVal = false;

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);



            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            if (useAppDomain)
            {
                throw new Exception("The PK cache cannot be loaded using an application domain");
            }


            IConfiguratorNoDomain oFastNonUDTConfigurator = CreateConfigurator(ConfiguratorStruct);

            try
            {
                SetupConfigurator(oFastNonUDTConfigurator, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, 0, false, true, null, null, false);

                // The path is the preferences directory joined with a fixed file name by a
                // backslash.
                object WindowAndDoorCache = oFastNonUDTConfigurator.GetPKDataCache(ApplicationPrefs.ApplicationPrefs.PreferencesDirectory + "\\PKCacheMRU.dat");
                retVal = SetAppObjectPKCache(WindowAndDoorCache);

                // Runs after the application object is updated, and receives the same object even
                // when it is null.
                oFastNonUDTConfigurator.RunFirstLoadInitialization(WindowAndDoorCache);
            }
            finally
            {
                Cleanup(oFastNonUDTConfigurator);
            }

            return retVal;
        }

        /// <summary>
        /// Sets the appliction object instance of the pkcach
        /// </summary>
        /// <param name="WindowAndDoorCache">Window and Door Cache returned by call to configurator DLL</param>
        /// <returns></returns>
        private bool SetAppObjectPKCache(object WindowAndDoorCache)
        {
            // A null cache returns false and leaves clsApplicationObject.ConfiguratorPKCaches
            // unchanged. Otherwise the whole list is replaced by one entry keyed Unknown and
            // limited to oCS.Version.
            bool retVal = (WindowAndDoorCache != null);

            if (WindowAndDoorCache != null)
            {
                ConfiguratorPKCacheList configPKCacheList = new ConfiguratorPKCacheList();
                ConfiguratorPKCache resultCache = new ConfiguratorPKCache();
                resultCache.ConfiguratorType = ConfiguratorTypes.Unknown;
                resultCache.LimitedToVersion = oCS.Version;
                resultCache.PKDataCache = WindowAndDoorCache;
                configPKCacheList.Add(ConfiguratorTypes.Unknown, resultCache);
                clsApplicationObject.ConfiguratorPKCaches = configPKCacheList;
            }

            return retVal;
        }

        /// <summary>
        /// Get the Question Group ID for a window question
        /// </summary>
        /// <param name="QuestionID">Question ID in window question hierarchy</param>
        /// <returns>Group ID for specified question</returns>
        public Guid? GetQuestionGroupForWindowQuestion(Guid QuestionID, int BrandID)
        {
            // Returns null when no configurator could be retrieved. The struct comes from oCS, and
            // the AppDomain interface is rejected by throwing "Not implemented" before anything is
            // retrieved.
            Guid? retVal;
            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            retVal = null;

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);
            IConfiguratorNoDomain nonAppDomainConfigurator = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            // Uses the single-result RetrieveConfigurator overload, which yields only a direct
            // configurator or null.
            nonAppDomainConfigurator = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (nonAppDomainConfigurator != null)
                {
                    SetupConfigurator(nonAppDomainConfigurator, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
                    retVal = nonAppDomainConfigurator.GetQuestionGroupForWindowQuestion(QuestionID, BrandID);
                }
            }
            finally
            {
                // With ConfiguratorCachingEnabled set, the configurator is not cleaned up here.
                // The same holds for each brand query below.
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(nonAppDomainConfigurator);
                }
            }

            return retVal;

        }

        /// <summary>
        /// Retrieve the window question group attached to the specified brand
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public NameGuidValueList GetWindowQuestionGroupsForBrand(int BrandID)
        {
            // Returns an empty list, not null, when no configurator could be retrieved. The brand
            // goes both to SetupConfigurator and to the query.
            NameGuidValueList retVal = new NameGuidValueList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
                    retVal = oDLL.GetWindowQuestionGroupsForBrand(BrandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Retrieve the window question attached to the specified brand
        /// </summary>
        /// <param name="GroupID">Question group</param>
        /// <param name="BrandID">Brand to get window questions for</param>
        /// <returns></returns>
        public NameGuidValueList GetWindowQuestionsForBrand(Guid GroupID, int BrandID)
        {
            // Same sequence as the group query. GroupID is passed only to the query, while BrandID
            // goes to both setup and query.
            NameGuidValueList retVal = new NameGuidValueList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
                    retVal = oDLL.GetWindowQuestionsForBrand(GroupID, BrandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Retrieve the window answers attached to the specified brand
        /// </summary>
        /// <param name="QuestionID">Question fulfilled</param>
        /// <param name="BrandID">Brand to get window questions for</param>
        /// <returns></returns>
        public NameGuidValueList GetWindowAnswersForBrand(Guid QuestionID, int BrandID)
        {
            // Returns an empty list when no configurator is available. QuestionID selects the
            // question whose answers are listed for the brand.
            NameGuidValueList retVal = new NameGuidValueList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
                    retVal = oDLL.GetWindowAnswersForBrand(QuestionID, BrandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Retrieve series for specified brand
        /// </summary>
        /// <param name="BrandID">Brand to get series for</param>
        /// <returns></returns>
        public SeriesWindowSetInfoList GetSeriesForBrand(int BrandID)
        {
            // Same sequence, returning an empty SeriesWindowSetInfoList when no configurator could
            // be retrieved.
            SeriesWindowSetInfoList retVal = new SeriesWindowSetInfoList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
                    retVal = oDLL.GetSeriesForBrand(BrandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }


        public InTreeList GetProductTreeForBrand(int brandID)
        {
            // Same sequence, returning an empty InTreeList when no configurator could be
            // retrieved.
            var retVal = new InTreeList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, brandID, false, false, null, null, false);
                    retVal = oDLL.GetProductTreeForBrand(brandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }

        public InTreeList GetProductCategoriesForBrand(int brandID)
        {
            // Same sequence, returning an empty InTreeList when no configurator could be
            // retrieved.
            var retVal = new InTreeList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, brandID, false, false, null, null, false);
                    retVal = oDLL.GetProductCategoriesForBrand(brandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }

        public InTreeList GetSeriesFamiliesForBrand(int brandID)
        {
            // Same sequence, returning an empty InTreeList when no configurator could be
            // retrieved.
            var retVal = new InTreeList();

            ConfiguratorStruct ConfiguratorStruct;
            ConfiguratorStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.Undefined);

            bool useAppDomain = UseAppDomainInterface(ConfiguratorStruct);

            IConfiguratorNoDomain oDLL = null;

            if (useAppDomain)
            {
                throw new Exception("Not implemented");
            }
            oDLL = RetrieveConfigurator(ConfiguratorStruct);

            try
            {
                if (oDLL != null)
                {
                    SetupConfigurator(oDLL, ConfiguratorStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, brandID, false, false, null, null, false);
                    retVal = oDLL.GetSeriesFamiliesForBrand(brandID);
                }
            }
            finally
            {
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(oDLL);
                }
            }

            return retVal;
        }

        #endregion


        #endregion
    }
}
