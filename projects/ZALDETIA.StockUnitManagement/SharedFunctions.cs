using System;
using System.Text;
using System.Collections.Generic;

using TormeVex;
using TormeVex.Quotation;
using TormeVex.NameValue;
using TormeVex.StockUnits;

using ZALDETIA.IDataAccess;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.ApplicationObject;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.RemoteDataAccessSQL;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.StockUnitManagement
{
    using RemoteDataAccessSQL = ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL;
    /// <summary>
    /// Class that exposes functionality used by both the UI and automation services
    /// </summary>
    internal class SharedFunctions
    {
        /// <summary>
        /// For executing PK for LineItemMaster stock unit. Executes hash code generator, product knowledge, and pricing
        /// </summary>
        /// <param name="ForceUpdate">Do logic to update even if no changes to configuration</param>
        internal static SKURunConfiguratorResults RunUpdatePK(StockUnit OriginalSKU, bool UseClone, bool GetOverridePricing, int PKVersion, DateTime EffectiveDate, clsApplicationObject AppObject, SKURemoteDataAccessSQL SKURemoteDA, bool ForceUpdateOfWarnings)
        {
            // The warning-bypass setting comes from the application configuration. This overload
            // is used only where an AppObject exists.
            bool bypassSKUUpdateWarnings = AppObject.AppConfig.BypassSKUUpdateWarnings;

            // Development PK is never used here. RemoteDA, AppConfig and the BrabeRen override
            // are left empty because the AppObject path does not need them.
            return RunUpdatePK(OriginalSKU, UseClone, GetOverridePricing, false, PKVersion, EffectiveDate, AppObject, SKURemoteDA, null, null, String.Empty, bypassSKUUpdateWarnings, ForceUpdateOfWarnings);
        }

        /// <summary>
        /// For executing PK for LineItemMaster stock unit. Executes hash code generator, product knowledge, and pricing
        /// </summary>
        /// <param name="ForceUpdate">Do logic to update even if no changes to configuration</param>
        internal static SKURunConfiguratorResults RunUpdatePK(
            StockUnit OriginalSKU, bool UseClone, bool GetOverridePricing,
            bool useDevelopmentPK,
            int PKVersion, DateTime EffectiveDate,
            clsApplicationObject AppObject,
            SKURemoteDataAccessSQL SKURemoteDA,
            RemoteDataAccessSQL RemoteDA,
            clsApplicationConfiguration AppConfig,
            String OverrideBrabeRenPath,
            bool BypassSKUUpdateWarnings,
            // If this is true, it will return a PKConversionResult even if all the results are warnings or better
            // If it is false, it will exclue the PKConversionResult if warnings or better unless BypassSKUUpdateWarnings is false
            bool ForceUpdate)
        {
            String Message = "";
            Boolean isSuccess = false;
            StockUnit LineStockUnit = null;
            LineItemSKUList Line_SKUs = null;
            StockUnitHashCodeList HashCodes = null;

            clsNameValueVisibleList[] adjPrices = null;

            PKConversionResult ConversionResult;

            try
            {
                // Without a stored configuration there is nothing to feed the configurator. The
                // result is a fatal error, and the caller still gets the unchanged or cloned unit
                // below.
                if (OriginalSKU.UnitConfigurationComp == null || OriginalSKU.UnitConfigurationComp.Length == 0)
                {
                    Message = "Unit could not be compared, as it has no saved configuration.";

                    ConversionResult = new PKConversionResult { FatalError = true, ShortMessage = Message, ResultColor = PKConversionResult.RESULTCOLOR_FATALERROR };

                    isSuccess = false;
                }
                else
                {
                    // A stock unit saved as a line item is re-run through the StockUnitMaster
                    // configurator. Every other configurator type goes through the LineItemMaster
                    // configurator.
                    ConfiguratorTypes ConfiguratorType =
                        OriginalSKU.ConfiguratorType == (int)StockUnitConfiguratorTypes.LineItem
                        ? ConfiguratorTypes.StockUnitMaster
                        : ConfiguratorTypes.LineItemMaster;

                    // With no AppObject, for example in automation, both version lookup and
                    // configurator creation go through RemoteDA and AppConfig instead of local
                    // data access.
                    ConfiguratorStruct oCS = AppObject != null
                        ? GetVersion(ConfiguratorType, PKVersion, AppObject)
                        : GetVersion(ConfiguratorType, PKVersion, RemoteDA);

                    if (useDevelopmentPK)
                    {
                        // A PK version of -1 with empty version XML selects development product
                        // knowledge instead of a published version. This runs after GetVersion, so
                        // it overrides whatever version was resolved.
                        oCS.PKVersion = -1;
                        oCS.PKVersionXML = string.Empty;
                    }

                    CallConfigurator oCallConfigurator = AppObject != null
                        ? GetConfigurator(oCS, EffectiveDate, AppObject, OriginalSKU.ClientID)
                        : GetConfigurator(oCS, EffectiveDate, RemoteDA, AppConfig, PKVersion, OriginalSKU.ClientID);

                    // GetConfigurator returns null when no configurator version was found, so this
                    // also covers a failed version lookup.
                    if (oCallConfigurator == null)
                    {
                        Message = "Unable to initialize the configurator.";

                        ConversionResult = new PKConversionResult { FatalError = true, ShortMessage = Message, ResultColor = PKConversionResult.RESULTCOLOR_FATALERROR };

                        isSuccess = false;
                    }
                    else
                    {
                        clsLineItemMaster oLineItemMaster = new clsLineItemMaster();
                        oLineItemMaster.ProductKnowledgeVer = oCS.PKVersion;
                        oLineItemMaster.ConfiguratorID = oCS.ConfiguratorID;
                        oLineItemMaster.ConfiguratorVersion = oCS.Version;
                        oLineItemMaster.BrandID = OriginalSKU.BrandID;
                        // The saved native configuration is the input the configurator
                        // re-evaluates.
                        oLineItemMaster.UnitConfigurationNative = OriginalSKU.UnitConfigurationComp;

                        if (GetOverridePricing)
                        {
                            // This should force pricing rules to apply to the price that's there
                            // Valid for line item master only, as clientSKU is forced there.
                            oLineItemMaster.ClientSKUID = OriginalSKU.SKUID;
                        }

                        // This will always return a list of vendor mapping data. That list may be empty, so you are supposed to check it.
                        // But in the case that there are no vendor mappings, it will also return null. No effect on the base configurator.
                        // Only effect is whether or not it throws an exception if the list is not present.
                        // To avoid unnecessary exception handling, check for null first, then clear the entire list if it is empty.
                        // So, as an alternate scenario, you can pass the actual vendor ID to the configurator, but if the list for NetWeb's ID is
                        // empty, do not pass any ID at all. Pass a null for the ID.
                        // This is what happens in automation (don't want to bother loading all the valid mapping data to compare.
                        int? VendorID = SKURemoteDA.GetSKUPKVendor(OriginalSKU.SKUID, OriginalSKU.BrandID);

                        // Null or empty keeps the configurator's default BrabeRen location.
                        oCallConfigurator.BrabeRenOverridePath = OverrideBrabeRenPath;

                        isSuccess = oCallConfigurator.UpdateStockUnitProductKnowledge(
                            ref oLineItemMaster,  // Info for main S/U and line items
                            ref Message,          // Messages returned from the process
                            out HashCodes,        // List of hash codes generated
                            out adjPrices,        // Standard pricing adjustments
                            ForceUpdate,          // Force the configurator to conduct logic even if no changes from stored config
                            VendorID);            // In NetWeb Live, pass this is for vendor-specific pricing rules

                        // Convert the results
                        ConversionResult = new PKConversionResult(oLineItemMaster, Message, isSuccess,
                            AppObject != null ? AppObject.AppConfig : AppConfig, // Added so that it can access the IgnoreWarnings
                            null,  // We don't pass a quote in, since we're not keeping this separate from the SKUs 
                            ForceUpdate ? true : BypassSKUUpdateWarnings, // Always pass back any SKUs if we are forcing an update - otherwise, base on the config setting
                            OriginalSKU.SKUID);

                        // New SKUs could be generated in the event of MAJOR or MINOR upgrades and PK Option Overrides
                        // With BypassSKUUpdateWarnings, we need to export the SKUs if it passed up to WARNING levels
                        //  No need to "push" the warning sku to the screen an do it all over again
                        if (isSuccess || (ConversionResult.ResultColor == PKConversionResult.RESULTCOLOR_WARNING && ForceUpdate))
                        {
                            // clone our current sku you send in the data into the newsku object
                            if (UseClone) // Need to use same object if called from the StockUnit Form or else a new object will be saved when the original is saved
                                LineStockUnit = (StockUnit)OriginalSKU.Clone();
                            else
                                LineStockUnit = OriginalSKU;

                            // set the native to what is new from master line item config
                            LineStockUnit.UnitConfigurationComp = oLineItemMaster.UnitConfigurationNative;
                            // Hash code, check digit and token are copied together. Compare treats
                            // the unit configuration as changed by looking at the hash code and
                            // check digit pair.
                            LineStockUnit.UnitConfigHashCode = oLineItemMaster.UnitConfigurationHashCode;
                            LineStockUnit.UnitConfigHashCodeCheckDigit = oLineItemMaster.UnitConfigurationHashCheckDigit;
                            LineStockUnit.Token = oLineItemMaster.Token;

                            // Existing kit components tie each generated line item, by line
                            // number, to its saved SKU. Line items with no saved component are
                            // skipped and produce no LineItemSKU.
                            StockUnitDescriptionList KitComponents = SKURemoteDA.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(LineStockUnit.SKUID, LineStockUnit.BrandID);

                            Line_SKUs = new LineItemSKUList(KitComponents.Count);

                            // Save off each line item underneath - for line item master kits, the system gets the underlying SKUs at a later time
                            // but now we can get it right away if we use the lineitems in the line item master object
                            for (int i = 0; i < oLineItemMaster.LineItems.Count; i++)
                            {
                                clsLineItem oLineItem = (clsLineItem)oLineItemMaster.LineItems[i];

                                StockUnitDescription KitComponent = KitComponents.GetByLineNumber(oLineItem.Number);
                                if (KitComponent != null)
                                {
                                    LineItemSKU NewLineItemSKU = new LineItemSKU();
                                    NewLineItemSKU.LineNumber = KitComponent.LineNumber;
                                    NewLineItemSKU.SKUID = KitComponent.SKUID;
                                    // Modifiers, if provided
                                    if (adjPrices != null && adjPrices.Length > i)
                                    {
                                        NewLineItemSKU.OverridePrices = adjPrices[i]; // If this is a update with overrides, will include them
                                    }
                                    else
                                    {
                                        NewLineItemSKU.OverridePrices = new clsNameValueVisibleList(0);
                                    }
                                    NewLineItemSKU.StandardPrices = oLineItem.PricingModifiers;
                                    NewLineItemSKU.OriginalDescription = oLineItem.Description;
                                    // Descriptions are capped at 512 characters before saving. For
                                    // example, a 600-character description keeps only its first
                                    // 512.
                                    if (NewLineItemSKU.OriginalDescription.Length > 512) // Need to make sure this does not go above 512 characters
                                        NewLineItemSKU.OriginalDescription = NewLineItemSKU.OriginalDescription.Substring(0, 512);
                                    Line_SKUs.Add(NewLineItemSKU);
                                }

                            }

                            // An empty master description means the configurator did not update
                            // it. In that case both descriptions are rebuilt from the line items.
                            if (!String.IsNullOrEmpty(oLineItemMaster.Description))
                            {
                                // Won't have it if desc not updated
                                LineStockUnit.OriginalDescription = oLineItemMaster.Description;
                            }
                            else if (SKURemoteDA != null && oLineItemMaster.LineItems.Count > 0)
                            {
                                // The line item master SKUs may not keep the description updated, so go through each underlying SKU to update
                                // the original descriptions
                                StringBuilder DescriptionSB = new StringBuilder();
                                StringBuilder OverrideDescriptionSB = new StringBuilder();

                                bool atLeastOneOverride = false;

                                for (int i = 0; i < oLineItemMaster.LineItems.Count; i++)
                                {
                                    clsLineItem oLineItem = (clsLineItem)oLineItemMaster.LineItems[i];

                                    string OriginalDescription = oLineItem.Description;

                                    // Always add the original to the original description blob
                                    if (!String.IsNullOrEmpty(OriginalDescription))
                                    {
                                        // Line descriptions are joined with a newline between them
                                        // and none at the start. Empty descriptions add no blank
                                        // lines.
                                        if (DescriptionSB.Length != 0)
                                            DescriptionSB.AppendLine();
                                        DescriptionSB.Append(OriginalDescription);
                                    }

                                    // See if there is an "override"
                                    StockUnitDescription KitComponent = KitComponents.GetByLineNumber(oLineItem.Number);
                                    // A saved non-empty override replaces the line's own text, but
                                    // only in the override blob. The original blob always keeps
                                    // the generated text.
                                    if (KitComponent != null && !String.IsNullOrEmpty(KitComponent.OverrideDescription))
                                    {
                                        OriginalDescription = KitComponent.OverrideDescription;
                                        atLeastOneOverride = true;
                                    }

                                    // The override may have been blanked out
                                    if (!String.IsNullOrEmpty(OriginalDescription))
                                    {
                                        if (OverrideDescriptionSB.Length != 0)
                                            OverrideDescriptionSB.AppendLine();
                                        OverrideDescriptionSB.Append(OriginalDescription);
                                    }
                                }

                                LineStockUnit.OriginalDescription = DescriptionSB.ToString();
                                if (LineStockUnit.OriginalDescription.Length > 512) // Need to make sure this does not go above 512 characters
                                    LineStockUnit.OriginalDescription = LineStockUnit.OriginalDescription.Substring(0, 512);

                                // The override description is kept only when at least one line had
                                // an override. Otherwise it is cleared, so a stale override does
                                // not survive.
                                if (atLeastOneOverride)
                                {
                                    LineStockUnit.OverrideDescription = OverrideDescriptionSB.ToString();
                                    if (LineStockUnit.OverrideDescription.Length > 512) // Need to make sure this does not go above 512 characters
                                        LineStockUnit.OverrideDescription = LineStockUnit.OverrideDescription.Substring(0, 512);
                                }
                                else
                                {
                                    LineStockUnit.OverrideDescription = String.Empty;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception x)
            {
                isSuccess = false;
                // The stack trace is included in the message so the failure can be diagnosed from
                // the result alone.
                Message = "Exception encountered during update: " + x.Message + Environment.NewLine + x.StackTrace;
                ConversionResult = new PKConversionResult { FatalError = true, ShortMessage = Message, ResultColor = PKConversionResult.RESULTCOLOR_FATALERROR };
            }

            // Whatever happened above, the result always carries a MasterSKU. On failure it is the
            // unchanged original or its clone, honouring UseClone.
            if (LineStockUnit == null)
            { 
                if (UseClone)
                    LineStockUnit = (StockUnit)OriginalSKU.Clone();
                else
                    LineStockUnit = OriginalSKU;
            }

            // LineSKUs is never null in the result. Compare and SavePKUpdates iterate it without
            // checks.
            if (Line_SKUs == null)
                Line_SKUs = new LineItemSKUList(0);

            return new SKURunConfiguratorResults
            {
                ConversionResult = ConversionResult,
                MasterSKU = LineStockUnit, // Write this first, as we will make changes to it
                Success = isSuccess,
                LineSKUs = Line_SKUs,
                HashCodes = HashCodes
            };
        }

        internal static ConfiguratorStruct GetVersion(ConfiguratorTypes ConfType, int PKVersion, clsApplicationObject AppObject)
        {
            // Only StockUnitMaster honours the requested PKVersion. The other type always resolves
            // to the newest version of its configurator, so PKVersion is ignored there.
            return ConfType == ConfiguratorTypes.StockUnitMaster
                ? AppObject.LocalDataAccess.GetVersionInfo(AppObject.LocalDataAccess.GetVersionID(PKVersion, ConfType))
                : AppObject.LocalDataAccess.GetNewestVersion(AppObject.LocalDataAccess.GetConfiguratorID(ConfType));
        }

        internal static ConfiguratorStruct GetVersion(ConfiguratorTypes ConfType, int PKVersion, RemoteDataAccessSQL RemoteDA)
        {
            ConfiguratorStruct ConfigData = null;

            if (RemoteDA != null)
            {
                // Same version rule as the AppObject overload. When there is no RemoteDA this
                // returns null, and GetConfigurator then returns null for it.
                ConfigData = ConfType == ConfiguratorTypes.StockUnitMaster
                    ? RemoteDA.GetVersionInfo(RemoteDA.GetVersionID(PKVersion, ConfType))
                    : RemoteDA.GetNewestVersion(RemoteDA.GetConfiguratorID(ConfType));
            }

            return ConfigData;
        }

        internal static CallConfigurator GetConfigurator(ConfiguratorStruct oCS, DateTime EffectiveDate, clsApplicationObject AppObject, Guid clientID)
        {
            if (oCS == null)
                return null;

            CallConfigurator cc = new CallConfigurator(
                oCS,
                AppObject,
                null, // No program objects
                new clsQuotation { ClientID = clientID },
                null);

            // The version in oCS is pinned: brand access checks and brand version filtering are
            // skipped, and rules are evaluated as of EffectiveDate.
            cc.UseLatestPK = false;
            cc.SkipUserBrandAccessChecks = true;
            cc.EffectiveDate = EffectiveDate;
            cc.RespectBrandVersionFilteringRule = false;

            return cc;
        }

        internal static CallConfigurator GetConfigurator(ConfiguratorStruct oCS, DateTime EffectiveDate,
            RemoteDataAccessSQL RemoteDA, clsApplicationConfiguration AppConfig, int PKVersion, Guid clientID)
        {
            if (oCS == null)
                return null;

            CallConfigurator cc = new CallConfigurator(
                oCS,
                null,                 // No User object needed for access, since no UI
                RemoteDA,             // Data access
                AppConfig,            // Needed for warning configuration and other NetWebLive settings
                RemoteDA.GetVersionID(PKVersion, (ConfiguratorTypes)oCS.ConfiguratorType),
                new clsQuotation { ClientID = clientID },
                null); // No program objects

            cc.RemoteMode = true; // Must run in this mode to avoid System.OutOfMemory exceptions
            cc.UseLatestPK = false;
            cc.SkipUserBrandAccessChecks = true;
            cc.EffectiveDate = EffectiveDate;
            cc.RespectBrandVersionFilteringRule = false;

            return cc;
        }

        /// <summary>
        /// Save data changed to the SKU after running PK
        /// </summary>
        /// <param name="Updates"></param>
        /// <param name="AppObject"></param>
        /// <param name="SKURemoteDA"></param>
        /// <param name="SaveStandardDescriptions"></param>
        /// <param name="SaveStandardPricing"></param>
        /// <param name="SaveUnitConfiguration"></param>
        /// <param name="SaveHashCodes"></param>
        /// <returns></returns>
        internal static bool SavePKUpdates(SKURunConfiguratorResults Updates, clsApplicationObject AppObject, SKURemoteDataAccessSQL SKURemoteDA,
            bool SaveStandardDescriptions, bool SaveStandardPricing, bool SaveUnitConfiguration, bool SaveHashCodes)
        {
            int SKUID = Updates.MasterSKU.SKUID;

            // Nothing is saved unless the lock is obtained, and then false is returned. Without an
            // AppObject the lock is taken under an empty Guid user.
            if (SKURemoteDA.LockStockUnit(SKUID, AppObject != null ? AppObject.User.UserID : new Guid()))
            {
                bool LineItemUpdated = false;
                bool SomeSKUHasStandardPricing = false;

                // The unit configuration and the standard description are stored in the same
                // record, so saving either one writes that record.
                if (SaveStandardDescriptions || SaveUnitConfiguration) // Always do if config changed, since it's in there
                {
                    // The third flag follows SaveStandardDescriptions, so edit and effective dates
                    // are stamped only when descriptions are saved.
                    SKURemoteDA.SavePKUpdates(Updates.MasterSKU, SaveUnitConfiguration, SaveStandardDescriptions, SaveStandardDescriptions); // Edit Date and Effective Date, hardcoded true
                    LineItemUpdated = true;
                }

                // HashCodes is null when the configurator never ran, so nothing is written in that
                // case.
                if (SaveHashCodes && Updates.HashCodes != null)
                {
                    SKURemoteDA.SaveHashCodes(SKUID, Updates.HashCodes);
                    LineItemUpdated = true;
                }

                if (SaveStandardDescriptions)
                {
                    foreach (LineItemSKU SKU in Updates.LineSKUs)
                    {
                        // A bare StockUnit holding only the ID and description ensures that this
                        // save touches only the line item's description.
                        StockUnit SpecialSku = new StockUnit(); // We don't want to affect StandardPricing or unit configuration
                        SpecialSku.SKUID = SKU.SKUID;
                        SpecialSku.OriginalDescription = SKU.OriginalDescription;

                        SKURemoteDA.SavePKUpdates(SpecialSku, false, true, false); // Only save the line item layer description, nothing else
                        // Description saves also set this flag, so every line SKU gets a version
                        // advance even when pricing is not saved.
                        SomeSKUHasStandardPricing = true;
                    }
                }

                if (SaveStandardPricing)
                {
                    // This has to happen after the SKU description recalc. Otherwise the pricing modifier type will be reset to array (-1)
                    foreach (LineItemSKU SKU in Updates.LineSKUs)
                    {
                        SKURemoteDA.SavePricingModifiers(SKU.SKUID, SKU.StandardPrices);
                        SomeSKUHasStandardPricing = true;
                    }
                }

                // The master version is advanced once, after all of its writes, and only when the
                // master record or its hash codes were written.
                if (LineItemUpdated)
                    SKURemoteDA.AdvanceStockUnitVersion(Updates.MasterSKU.SKUID);

                // Every line SKU is advanced whether or not its data really changed.
                if (SomeSKUHasStandardPricing) // It saves the current value only
                {
                    // This does a dirty edit on all SKUs with changed pricing, but only gives version history to the ones that really changed
                    // Messy, but it's the only way to match them up with the "Standard Pricing Version" notation

                    foreach (LineItemSKU SKU in Updates.LineSKUs)
                        SKURemoteDA.AdvanceStockUnitVersion(SKU.SKUID);
                }

                // Unlocking happens only on the normal path after all writes.
                SKURemoteDA.UnLockStockUnit(SKUID);

                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Wraps a csv value in double-quotes to make it csv safe
        /// </summary>
        public static string CSVSafeString(string Input)
        {
            if (Input == null)
                Input = String.Empty;

            // Embedded quotes are doubled and the whole value is wrapped in quotes. For example,
            // a"b becomes "a""b", and null becomes "".
            return "\"" + Input.Replace("\"", "\"\"") + "\"";
        }

        public static void MapModifiers(clsNameValueVisibleList LeftList, clsNameValueVisibleList RightList, out clsNameValueVisible[] LeftToRight, out clsNameValueVisible[] RightToLeft)
        {
            // Each output array is as long as its source list. A slot stays null when no partner
            // is found.
            LeftToRight = new clsNameValueVisible[LeftList.Count];
            RightToLeft = new clsNameValueVisible[RightList.Count];

            clsNameValueVisibleList UsedRight = new clsNameValueVisibleList(RightList.Count);

            for (int i = 0; i < LeftList.Count; i++)
            {
                clsNameValueVisible LeftModifier = LeftList[i];

                for (int j = 0; j < RightList.Count; j++)
                {
                    clsNameValueVisible RightModifier = RightList[j];

                    // Names match case-insensitively. The first unused right modifier wins, so
                    // duplicate names pair up in order. For example, left [A, A] and right [a, a]
                    // give 0↔0 and 1↔1.
                    if (LeftModifier.Name.Equals(RightModifier.Name, StringComparison.InvariantCultureIgnoreCase)
                        && !UsedRight.Contains(RightModifier))
                    {
                        UsedRight.Add(RightModifier);

                        LeftToRight[i] = RightModifier;
                        RightToLeft[j] = LeftModifier;

                        break;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Class used to limit the kind of compare that gets done
    /// We don't always want everything in this compare; some options are too slow
    /// </summary>
    internal class StockUnitCompareOptions
    {
        public bool CompareStandardPricing { get; set; }
        public bool CompareOverridePricing { get; set; }
        public bool CompareStandardDescriptions { get; set; }
        public bool CompareHashCodes { get; set; }
        public bool CompareUnitConfiguration { get; set; }

        public bool CompareTwoVersions { get; set; }
        public int PKVersion { get; set; }
        public int PKVersion2 { get; set; }

        public DateTime EffectiveDate { get; set; }
        public DateTime EffectiveDate2 { get; set; }
    }

    internal class LineItemSKU
    {
        public int SKUID { get; set; }
        public int LineNumber { get; set; }
        public String OriginalDescription { get; set; }
        public clsNameValueVisibleList StandardPrices { get; set; }
        public clsNameValueVisibleList OverridePrices { get; set; }
    }

    internal class LineItemSKUList : List<LineItemSKU>
    {
        public LineItemSKUList() : base() { }
        public LineItemSKUList(int capacity) : base(capacity) { }
        public LineItemSKUList(IEnumerable<LineItemSKU> collection) : base(collection) { }

        public LineItemSKU FindByLineNumber(int LineNumber)
        {
            foreach (LineItemSKU lis in this)
            {
                if (lis.LineNumber == LineNumber)
                    return lis;
            }

            return null;
        }
    }

    internal class SKURunConfiguratorResults
    {
        public StockUnit MasterSKU { get; set; }
        public StockUnitHashCodeList HashCodes { get; set; }
        public LineItemSKUList LineSKUs { get; set; }
        public PKConversionResult ConversionResult { get; set; }
        public bool Success { get; set; }
    }

    internal class SKUCompareResults
    {
        public PKConversionResult ConversionResult { get; set; }
        public bool Success { get; set; }

        public SKURunConfiguratorResults Version1 { get; set; }
        public SKURunConfiguratorResults Version2 { get; set; }

        // For keeping them in line
        public int[] LineNumbers { get; set; }
        public PricingErrorList[] StandardPriceChanges { get; set; }
        public PricingErrorList[] OverridePriceChanges { get; set; }

        // Cached comparison results
        public bool UnitConfigDiffers { get; set; }
        public bool HashCodeDiffers { get; set; }
        public bool StandardPricingDiffers { get; set; }
        public bool OverridePricingDiffers { get; set; }
        public bool StandardDescriptionDiffers { get; set; }

        public bool AnyDiffer
        {
            get
            {
                return (UnitConfigDiffers
                    || HashCodeDiffers
                    || StandardDescriptionDiffers
                    || StandardPricingDiffers
                    || OverridePricingDiffers);
            }
        }

        /// <summary>
        /// Sums the per-line total changes for one kind of pricing. Before GeneratePricingChanges
        /// has run, the arrays are null and the result is 0.
        /// </summary>
        public double GetTotalPriceDifference(bool ForOverride)
        {
            PricingErrorList[] Changes = ForOverride ? OverridePriceChanges : StandardPriceChanges;

            if (Changes != null)
            {
                double TotalPriceDelta = 0;

                foreach (PricingErrorList oErrorList in Changes)
                {
                    if (oErrorList != null)
                    {
                        foreach (PricingError oError in oErrorList)
                        {
                            if (oError.ErrorType == PricingErrorTypes.DifferentTotal)
                            {
                                TotalPriceDelta += oError.PriceDifference;
                                // Only the first DifferentTotal entry of each line is counted.
                                break; // There is only one difference entry per error list
                            }
                        }
                    }
                }

                return TotalPriceDelta;
            }

            return 0;
        }

        public string Summary { get; set; }

        public void Compare(StockUnitCompareOptions Options)
        {
            // The comparison is successful only when both runs succeeded. The two conversion
            // results are merged into one.
            Success = Version1.Success && Version2.Success;
            ConversionResult = new PKConversionResult(Version1.ConversionResult, Version2.ConversionResult);

            // LineNumbers is the sorted union of both runs' line numbers without duplicates. Its
            // index i is the same index used by StandardPriceChanges and OverridePriceChanges. For
            // example, lines {3,1} and {2,3} give [1,2,3].
            List<int> LineNumberList = new List<int>();

            if (Version1.LineSKUs != null)
            {
                foreach (LineItemSKU lis in Version1.LineSKUs)
                {
                    if (!LineNumberList.Contains(lis.LineNumber))
                        LineNumberList.Add(lis.LineNumber);
                }
            }

            if (Version2.LineSKUs != null)
            {
                foreach (LineItemSKU lis in Version2.LineSKUs)
                {
                    if (!LineNumberList.Contains(lis.LineNumber))
                        LineNumberList.Add(lis.LineNumber);
                }
            }

            LineNumberList.Sort();

            LineNumbers = LineNumberList.ToArray();

            StringBuilder SBSummary = new StringBuilder();

            String ConversionResultsWarning = null;

            // The most severe level is reported: fatal, then hard stop, then warning.
            if (ConversionResult.FatalError)
            {
                ConversionResultsWarning = "fatal errors";
            }
            else if (ConversionResult.HardStop)
            {
                ConversionResultsWarning = "errors";
            }
            else if (ConversionResult.Warning)
            {
                ConversionResultsWarning = "warnings";
            }

            if (ConversionResultsWarning != null)
            {
                SBSummary.AppendLine("-------- PK Conversion Errors --------");
                SBSummary.AppendLine("Configurator returned " + ConversionResultsWarning);
                SBSummary.AppendLine();
            }

            // Fatal errors, one of the two updates or compares failed
            if (!Success)
            {
                // When either run failed, only the error header is returned. All the Differs flags
                // stay false and no price changes are generated.
                Summary = SBSummary.ToString();
                return;
            }

            // Pricing differences are computed before the report sections because ComparePricing
            // reads these arrays by line index.
            if (Options.CompareStandardPricing)
                GeneratePricingChanges(false);

            if (Options.CompareOverridePricing)
                GeneratePricingChanges(true);

            if (Options.CompareUnitConfiguration)
            {
                SBSummary.AppendLine("-------- Unit Configuration --------");

                if (Version1.MasterSKU.UnitConfigurationComp == null || Version2.MasterSKU.UnitConfigurationComp == null) // Oops, no config
                {
                    UnitConfigDiffers = true;
                    SBSummary.AppendLine("Missing unit configuration.");
                }
                else
                {
                    // The configuration counts as changed when the check digit or the hash code
                    // differs, as the saves compare the pair.
                    UnitConfigDiffers = Version1.MasterSKU.UnitConfigHashCodeCheckDigit != Version2.MasterSKU.UnitConfigHashCodeCheckDigit;
                    UnitConfigDiffers |= Version1.MasterSKU.UnitConfigHashCode != Version2.MasterSKU.UnitConfigHashCode;

                    if (UnitConfigDiffers)
                        SBSummary.AppendLine("Changed");
                    else
                        SBSummary.AppendLine("No change");
                }

                SBSummary.AppendLine();
            }

            if (Options.CompareHashCodes)
            {
                SBSummary.AppendLine("-------- Reverse Lookup Hash Codes --------");

                StockUnitHashCodeList A = Version1.HashCodes;
                StockUnitHashCodeList B = Version2.HashCodes;

                // Make the longer one first
                if (A.Count < B.Count)
                {
                    A = Version2.HashCodes;
                    B = Version1.HashCodes;
                }

                for (int i = 0; i < A.Count; i++) // iterate through first tree and look for differences
                {
                    StockUnitHashCode OneHashCode = A[i];
                    StockUnitHashCode TwoHashCode = B.FindByHashingMethod(OneHashCode.HashMethod);

                    SBSummary.Append(OneHashCode.HashMethod.ToString() + "\t");

                    if (TwoHashCode == null) // Missing hash code entry
                    {
                        HashCodeDiffers = true;

                        if (A == Version1.HashCodes)
                            SBSummary.AppendLine("Removed");
                        else
                            SBSummary.AppendLine("Added");
                    }
                    else if (TwoHashCode.Checksum == OneHashCode.Checksum && TwoHashCode.HashCode == OneHashCode.HashCode) // Unchanged
                    {
                        SBSummary.AppendLine("No change");
                    }
                    else // Changed
                    {
                        HashCodeDiffers = true;

                        SBSummary.AppendLine("Changed");
                    }
                }

                SBSummary.AppendLine();
            }

            if (Options.CompareStandardDescriptions)
            {
                SBSummary.AppendLine("-------- Standard Descriptions --------");

                if (!Version1.MasterSKU.OriginalDescription.Equals(Version2.MasterSKU.OriginalDescription))
                {
                    SBSummary.AppendLine("LIM\tChanged");
                    StandardDescriptionDiffers = true;
                }
                else
                {
                    SBSummary.AppendLine("LIM\tNo change");
                }

                // A line present in only one run is reported as Missing and counts as a
                // description difference.
                foreach (int LineNumber in LineNumbers)
                {
                    LineItemSKU LeftLIS = Version1.LineSKUs.FindByLineNumber(LineNumber);
                    LineItemSKU RightLIS = Version2.LineSKUs.FindByLineNumber(LineNumber);

                    SBSummary.Append("Line " + LineNumber.ToString() + "\t");

                    if (LeftLIS == null || RightLIS == null)
                    {
                        SBSummary.AppendLine("Missing");
                        StandardDescriptionDiffers = true;
                    }
                    else if (LeftLIS.OriginalDescription.Equals(RightLIS.OriginalDescription))
                    {
                        SBSummary.AppendLine("No change");
                    }
                    else
                    {
                        SBSummary.AppendLine("Changed");
                        StandardDescriptionDiffers = true;
                    }
                }

                SBSummary.AppendLine();
            }

            if (Options.CompareStandardPricing)
            {
                SBSummary.AppendLine("-------- Standard Pricing --------");

                StandardPricingDiffers = ComparePricing(SBSummary, false);

                SBSummary.AppendLine();
            }

            if (Options.CompareOverridePricing)
            {
                SBSummary.AppendLine("-------- Override Pricing --------");

                OverridePricingDiffers = ComparePricing(SBSummary, true);

                SBSummary.AppendLine();
            }

            Summary = SBSummary.ToString();
        }

        /// <summary>
        /// Returns true when any line is missing on one side or has any pricing difference, even if
        /// its total did not change.
        /// </summary>
        private bool ComparePricing(StringBuilder oSBSummary, bool ForOverrides)
        {
            bool SKUDiffers = false;

            for (int i = 0; i < LineNumbers.Length; i++)
            {
                int LineNumber = LineNumbers[i];

                LineItemSKU LeftLIS = Version1.LineSKUs.FindByLineNumber(LineNumber);
                LineItemSKU RightLIS = Version2.LineSKUs.FindByLineNumber(LineNumber);

                oSBSummary.Append("Line " + LineNumber.ToString() + "\t");

                if (LeftLIS == null || RightLIS == null)
                {
                    oSBSummary.AppendLine("Missing");
                    SKUDiffers = true;
                }
                else
                {
                    PricingErrorList oErrorList;

                    if (ForOverrides)
                        oErrorList = OverridePriceChanges[i];
                    else
                        oErrorList = StandardPriceChanges[i];

                    if (oErrorList.Count == 0)
                    {
                        oSBSummary.AppendLine("No change");
                    }
                    else
                    {
                        SKUDiffers = true;

                        bool FoundDelta = false;
                        double TotalDelta = 0;

                        // Iterate through the difference list and print out only the total
                        foreach (PricingError oError in oErrorList)
                        {
                            // When a list holds more than one DifferentTotal entry, the last one
                            // is printed. GetTotalPriceDifference sums the first one.
                            if (oError.ErrorType == PricingErrorTypes.DifferentTotal)
                            {
                                FoundDelta = true;
                                TotalDelta = oError.PriceDifference;
                            }
                        }

                        if (FoundDelta)
                        {
                            // The delta is new minus old and is printed with two decimals. For
                            // example, 12.50 against 10.00 prints "Increased by 2.50", and 10.00
                            // against 12.50 "Decreased by 2.50".
                            if (TotalDelta > 0)
                                oSBSummary.AppendLine("Increased by " + TotalDelta.ToString("F2"));
                            else
                                oSBSummary.AppendLine("Decreased by " + (-TotalDelta).ToString("F2"));
                        }
                        else
                            oSBSummary.AppendLine("Changed modifers but not total");
                    }
                }
            }

            return SKUDiffers;
        }

        private void GeneratePricingChanges(bool ForOverride)
        {
            PricingErrorList[] Changes = new PricingErrorList[LineNumbers.Length];

            for (int i = 0; i < LineNumbers.Length; i++)
            {
                int LineNumber = LineNumbers[i];

                LineItemSKU LeftLIS = Version1.LineSKUs.FindByLineNumber(LineNumber);
                LineItemSKU RightLIS = Version2.LineSKUs.FindByLineNumber(LineNumber);

                clsNameValueVisibleList LeftPrices = null;

                // A line missing on either side, or without prices, is compared against an empty
                // list. Every modifier then shows up as a difference instead of causing a null
                // failure.
                if (LeftLIS != null)
                    LeftPrices = ForOverride ? LeftLIS.OverridePrices : LeftLIS.StandardPrices;

                if (LeftPrices == null)
                    LeftPrices = new clsNameValueVisibleList(0);

                clsNameValueVisibleList RightPrices = null;

                if (RightLIS != null)
                    RightPrices = ForOverride ? RightLIS.OverridePrices : RightLIS.StandardPrices;

                if (RightPrices == null)
                    RightPrices = new clsNameValueVisibleList(0);

                // The capacity allows one entry per modifier on both sides plus one total entry.
                // For example, 3 and 4 modifiers give a capacity of 8.
                Changes[i] = new PricingErrorList(LeftPrices.Count + RightPrices.Count + 1);

                Changes[i].AddDifferences(LeftPrices, RightPrices);
            }

            if (ForOverride)
                OverridePriceChanges = Changes;
            else
                StandardPriceChanges = Changes;
        }
    }

    public class PricingError
    {
        public PricingErrorTypes ErrorType;
        public double OldPrice;
        public double NewPrice;
        public String ModName;

        /// <summary>
        /// Note the argument order: NewPrice comes before OldPrice.
        /// </summary>
        public PricingError(PricingErrorTypes ErrorType, double NewPrice, double OldPrice, String ModName)
        {
            this.ErrorType = ErrorType;
            this.OldPrice = OldPrice;
            this.NewPrice = NewPrice;
            this.ModName = ModName;
        }

        public double PriceDifference
        {
            // Positive means the price went up. For example, new 12.5 and old 10 give 2.5.
            get { return NewPrice - OldPrice; }
        }
    }
}
