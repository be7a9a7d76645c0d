using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.Quotation;
using TormeVex.StockUnits;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;


namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Class that provides a frontend to the old configurator's architecture
    /// </summary>
    public partial class CallConfigurator : IDisposable
    {
        /// <summary>
        /// used to generate multiple LineItems without starting a New Project or Open Project
        /// to copy lines
        /// </summary>
        /// <param name="lim"></param>
        /// <param name="baseLIMObjectForNewLine"></param>
        /// <returns></returns>
        public LineItemMasterList MakeMultipleLinesFromOneLIM(clsLineItemMaster lim, clsLineItemMaster baseLIMObjectForNewLine)
        {
            // The configuration used for the copy comes from this instance's settings; the brand
            // and config date come from the line being copied, not from the quote.
            ConfiguratorStruct oCStruct = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, ConfiguratorClasses.Auto);
            Guid ClientID = this.GetQuoteClientID();
            int BrandID = lim.BrandID; // Set the Brand ID from the Line Item
            int? QuoteNomenclatureOptionModeID = null; // Don't need this for copying a line
            // NewQuickProject receives this same object and the configurator fills its
            // LineItemMasterList, which is what this method returns, so the new lines must be read
            // from this instance.
            ConfiguratorLineItemMasterParams oConfigLIMParams = new ConfiguratorLineItemMasterParams()
            {
                LineItemMaster = lim,
                BaseLIMObjectForNewLine = baseLIMObjectForNewLine,
            };
            // Only the normal un-obfuscated configurator DLL is supported now
            AppDomain appDomain_Throwaway = null;
            IConfigurator newConfigurator = null;
            IConfiguratorNoDomain newConfiguratorNoDomain;
            // Always null now.
            RetrieveConfigurator(oCStruct, out newConfiguratorNoDomain, out newConfigurator, out appDomain_Throwaway);
            // The try starts only after RetrieveConfigurator has returned, so a failure inside
            // that call gets no cleanup from the finally below.
            try
            {
                // Only the no-domain configurator is supported here. If the app-domain one comes
                // back, the copy stops with an exception, but the finally block still cleans up
                // what was retrieved.
                if (newConfigurator != null)
                {
                    throw new Exception("Not Implemented");
                }

                // Setup runs before NewQuickProject, so the copy is built with the quote client,
                // the line's brand and the line's config date. Multi-select is off, and no option
                // mode is passed.
                this.SetupConfigurator(newConfiguratorNoDomain,
                                       oCStruct,
                                       ClientID,
                                       false,
                                       false,
                                       false,
                                       true,
                                       UnitConfigLastModified: lim.UnitConfigLastModified, // copying an existing line, so need the ConfigDate of the line
                                       BrandID: BrandID,
                                       isDealerQuote: false,
                                       allowMultiSelect: false,
                                       QuoteOptionModeID: QuoteNomenclatureOptionModeID,
                                       LIMParams: lim,
                                       isResidentialView: false);

                // Add all the parameters for the call 
                newConfiguratorNoDomain.NewQuickProject(oConfigLIMParams);

                // This is skipped when setup or the copy throws. In that case the exception
                // propagates and nothing is returned.
                UpdateStateAfterConfigurator(newConfiguratorNoDomain, newConfigurator, false);
            }
            finally
            {
                // This runs on success and on every exception, including the one thrown for the
                // app-domain configurator.
                CleanupIfNeeded(newConfiguratorNoDomain, newConfigurator, appDomain_Throwaway);
            }
            // Reached only when no exception was thrown. The list is whatever the configurator
            // left on the params object.
            return oConfigLIMParams.LineItemMasterList;
        }

        /// <summary>
        /// Call this to put all the PK Vendor client information into the PK Vendors object that
        /// will be sent to the configurator
        /// </summary>
        /// <param name="activePKVendors"></param>
        /// <param name="pkVendorClientMapping"></param>
        /// <param name="clientID"></param>
        /// <param name="clientShipID"></param>
        /// <param name="appObject"></param>
        /// <param name="oDA"></param>
        /// <param name="programmingPoints"></param>
        /// <param name="oUser"></param>
        /// <param name="quote"></param>
        /// <param name="oAppliedPromotionsByPKVendorBackendName"></param>
        /// <param name="dtDiscountDate"></param>
        /// <param name="lineItemMaster"></param>
        /// <param name="oLIMBrand"></param>
        /// <param name="oConfigurator"></param>
        /// <param name="UseSeparateAppDomainInterface"></param>
        public static void SetupConfiguratorPKVendorClientInfo(PKVendorList activePKVendors, System.Collections.Generic.Dictionary<int, System.Guid> pkVendorClientMapping,
            Guid clientID, Guid clientShipID, ZALDETIA.ApplicationObject.clsApplicationObject appObject, ZALDETIA.IDataAccess.IDataAccess oDA,
            WeltaRia.ProgrammingPoints.AProgrammingPoints programmingPoints, ZALDETIA.User.clsUser oUser, TormeVex.Quotation.clsQuotation quote,
            System.Collections.Generic.Dictionary<string, TormeVex.AppliedPromotionList> oAppliedPromotionsByPKVendorBackendName,
            System.DateTime dtDiscountDate, TormeVex.Quotation.clsLineItemMaster lineItemMaster, TormeVex.Brands.CPBrand oLIMBrand, object oConfigurator,
            bool UseSeparateAppDomainInterface)
        {
            // Callers may pass null to have the active vendors read from the database; pass a list
            // to avoid that query.
            if (activePKVendors == null)
            {
                activePKVendors = oDA.GetActivePKVendors(true);
            }
            // With no active vendors, nothing is sent to the configurator and neither mapping is
            // loaded.
            if (activePKVendors.Count > 0)
            {
                // Loaded only when needed. A caller that already holds the mapping saves this
                // query.
                if (pkVendorClientMapping == null)
                {
                    pkVendorClientMapping = oDA.GetPKVendorClientIDs(clientID);
                }
                // This starts empty so the lookup below still works when there is no ship ID;
                // every vendor then gets Guid.Empty as its mapped ship ID.
                Dictionary<int, Guid> pkVendorClientShipMapping = new Dictionary<int, Guid>();
                if (clientShipID != Guid.Empty)
                {
                    pkVendorClientShipMapping = oDA.GetPKVendorClientShipIDs(clientShipID);
                }
                // Loop through the active PK Vendors and find the mapped account for each one
                foreach (PKVendor pkVendor in activePKVendors)
                {
                    // First get the vendor's account mapping for the nom client, if we have one
                    Guid mappedClientID = new Guid();
                    // TryGetValue sets the out value to Guid.Empty when the vendor has no mapping
                    // for this client.
                    pkVendorClientMapping.TryGetValue(pkVendor.ID, out mappedClientID);
                    Guid mappedClientShipID = new Guid();
                    pkVendorClientShipMapping.TryGetValue(pkVendor.ID, out mappedClientShipID);
                    AppliedPromotionList appliedPromotions = null;
                    // The promotions dictionary must not be null, because it is read without a
                    // check. A vendor with no entry gets null promotions.
                    oAppliedPromotionsByPKVendorBackendName.TryGetValue(pkVendor.BackendName, out appliedPromotions);
                    // Now retrieve the configurator information for the PK Vendor and client combination
                    ConfiguratorInfoByPKVendor configuratorInfo = null;
                    // A null result means the vendor has no data access or no mapped client. That
                    // vendor is skipped and gets no data.
                    configuratorInfo = GetConfiguratorInfoForPKVendor(clientID, clientShipID, appObject, oDA, programmingPoints, oUser, quote, dtDiscountDate,
                        lineItemMaster, oLIMBrand, pkVendor, mappedClientID, mappedClientShipID, appliedPromotions);
                    // Pass the PK Vendor and account information to the configurator
                    if (configuratorInfo != null)
                    {
                        // oConfigurator must be the interface type this flag selects, or the cast
                        // throws. The app-domain interface takes the serialized form, while the
                        // no-domain one takes the object itself.
                        if (UseSeparateAppDomainInterface)
                        {
                            ((IConfigurator)oConfigurator).SetPKVendorConfiguratorData(pkVendor.BackendName, configuratorInfo.GetSerialization());
                        }
                        else
                        {
                            ((IConfiguratorNoDomain)oConfigurator).SetPKVendorConfiguratorDataNoDomain(pkVendor.BackendName, configuratorInfo);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Call this to get all the configurator information for a mapped client and PK Vendor client combination (the client information resides
        /// in the PK Vendor database), then call the Configurator Programming Points to get the custom pricing information and custom behavior
        /// information for the client
        /// </summary>
        /// <param name="clientID"></param>
        /// <param name="clientShipID"></param>
        /// <param name="appObject"></param>
        /// <param name="dataAccess"></param>
        /// <param name="programmingPoints"></param>
        /// <param name="user"></param>
        /// <param name="quote"></param>
        /// <param name="discountDate"></param>
        /// <param name="lineItemMaster"></param>
        /// <param name="limBrand"></param>
        /// <param name="pkVendor"></param>
        /// <param name="mappedClientID"></param>
        /// <param name="mappedClientShipID"></param>
        /// <param name="appliedPromotions"></param>
        /// <returns></returns>
        public static ConfiguratorInfoByPKVendor GetConfiguratorInfoForPKVendor(Guid clientID, Guid clientShipID, clsApplicationObject appObject,
            ZALDETIA.IDataAccess.IDataAccess dataAccess, AProgrammingPoints programmingPoints,
            clsUser user, TormeVex.Quotation.clsQuotation quote, System.DateTime discountDate,
            TormeVex.Quotation.clsLineItemMaster lineItemMaster, TormeVex.Brands.CPBrand limBrand, PKVendor pkVendor,
            Guid mappedClientID, Guid mappedClientShipID, AppliedPromotionList appliedPromotions)
        {
            // This stays null, and null is returned, when the vendor has no data access or when
            // neither the database nor the programming point gives a mapped client.
            ConfiguratorInfoByPKVendor configuratorInfo = null;
            // Get the DataAccess Object for the PK Vendor
            ZALDETIA.IDataAccess.IDataAccess pkVendorDataAccess = dataAccess.GetPKVendorDataAccess(pkVendor);
            // First call the programming point because sometimes this can override the client ID
            CustomPKVendorClientMappingOutputParameters programmingPointOutputParams = new CustomPKVendorClientMappingOutputParameters();
            CustomPKVendorClientMappingInputParameters inputParameters = new CustomPKVendorClientMappingInputParameters(quote, appObject, pkVendor, clientID, clientShipID);
            // Without programming points, the output keeps its default values and only the
            // database mapping decides.
            if (programmingPoints != null)
            {
                programmingPointOutputParams = programmingPoints.UpdatePKVendorClientMapping(inputParameters);
            }
            if (pkVendorDataAccess != null)
            {
                // Check if we've got a mapped client ID for the PK Vendor (or the programming point returned a mapped client ID)
                if (mappedClientID != Guid.Empty || programmingPointOutputParams.MappedClientID != Guid.Empty)
                {
                    // Handle cases where we have a client ID and no ship ID right here instead of deeper in the logic
                    if (mappedClientShipID == Guid.Empty)
                    {
                        // The default ship address is looked up for the database-mapped client. If
                        // the programming point supplied a client, both IDs are replaced just
                        // below, even when the point returns no ship ID.
                        mappedClientShipID = pkVendorDataAccess.GetIDForDefaultShippingAddress(mappedClientID);
                    }

                    // Check if we need to use a different client ID from what has been returned from the database (i.e. the programming
                    // point return a different mapped client)
                    if (programmingPointOutputParams.MappedClientID != Guid.Empty)
                    {
                        // Use the client id returned from the programming point
                        mappedClientID = programmingPointOutputParams.MappedClientID;
                        // Set the ship id of the mapped client returned from the programming point
                        mappedClientShipID = programmingPointOutputParams.MappedShipID;
                    }

                    List<int> forcePrismPromotions = null;
                    // Forced promotions are sent only to the vendor that owns the line's brand.
                    // Every other vendor gets null.
                    if (limBrand != null && limBrand.PKVendorBackendName == pkVendor.BackendName)
                    {
                        // The reason we don't need to look at the OtherBrands is because we only preload on the line
                        // that is being edited/copied/repeated. Thus we don't now the new/edited line's brand ahead of time (because the user
                        // can pick any brand)
                        // We only pass it in if the line item master is for the PK Vendor that is getting the info
                        forcePrismPromotions = PreloadForcedPromotions(null, appObject, lineItemMaster);
                    }

                    // Pass the PK Vendor client id to the PK Vendor to get the configurator discounts
                    ClientInformationPassedToConfigurator configuratorClientInfo =
                        pkVendorDataAccess.GetClientInformationPassedToConfigurator(mappedClientID, mappedClientShipID, true, discountDate.Date,
                           false, forcePrismPromotions);
                    // Pass the result with the correct client ID back into the programming point
                    if (programmingPoints != null)
                    {
                        // The programming point's result replaces the vendor discounts outright;
                        // it is not merged with them.
                        GetCustomDiscountsParameters discountsParameters = new GetCustomDiscountsParameters(quote, appObject, user, configuratorClientInfo.Discounts, discountDate.Date);
                        configuratorClientInfo.Discounts = programmingPoints.GetCustomDiscounts(discountsParameters).Discounts;
                    }
                    // Need to set the client shipping info for complete options like split ducting
                    ClientInfo tempClientInfo = configuratorClientInfo.ClientInfo;
                    tempClientInfo.ShippingInfo = tempClientInfo.DatabaseShippingInfo;
                    // The vendor's own promotions and the quote's applied promotions are both
                    // carried to the configurator.
                    configuratorInfo = new ConfiguratorInfoByPKVendor(configuratorClientInfo.ClientInfo, configuratorClientInfo.Discounts, configuratorClientInfo.Promotions, appliedPromotions);
                }
            }
            return configuratorInfo;
        }

        /// <summary>
        /// Call this to get all the client information for the load information. If the client information is provided by an alternate source
        /// (like a quote), that client information replaces what is in the database
        /// </summary>
        /// <param name="clientInfoForConfigurator"></param>
        /// <param name="clientID"></param>
        /// <param name="clientShipID"></param>
        /// <param name="GetClientShippingInfo"></param>
        /// <param name="appObject"></param>
        /// <param name="oDA"></param>
        /// <param name="programmingPoints"></param>
        /// <param name="oUser"></param>
        /// <param name="quote"></param>
        /// <param name="oAppliedPromotionsByPKVendorBackendName"></param>
        /// <param name="dtDiscountDate"></param>
        /// <param name="lineItemMaster"></param>
        /// <param name="oLIMBrand"></param>
        /// <param name="oConfigurator"></param>
        /// <param name="UseSeparateAppDomainInterface"></param>
        public static void SetupConfiguratorClientInfo(ref ClientInformationPassedToConfigurator clientInfoForConfigurator, Guid clientID, Guid clientShipID,
            bool GetClientShippingInfo,
            clsApplicationObject appObject,
            ZALDETIA.IDataAccess.IDataAccess oDA, AProgrammingPoints programmingPoints, clsUser oUser, TormeVex.Quotation.clsQuotation quote,
            Dictionary<string, AppliedPromotionList> oAppliedPromotionsByPKVendorBackendName, DateTime dtDiscountDate,
            TormeVex.Quotation.clsLineItemMaster lineItemMaster, TormeVex.Brands.CPBrand oLIMBrand, object oConfigurator,
            bool UseSeparateAppDomainInterface)
        {
            // Client info the caller already holds is kept as is, and neither the database nor the
            // programming point is called. When it is null, it is loaded here and handed back
            // through the ref parameter.
            if (clientInfoForConfigurator == null)
            {
                // If we don't have a line yet, but we will have one, then we need to preload the custom promotions for all the potential PK Vendors that
                // have custom promotions
                List<int> forcePrismPromotionList;
                if (oLIMBrand != null && !String.IsNullOrEmpty(oLIMBrand.PKVendorBackendName))
                {
                    // If we are copying/editing/repeating a line, then the oLineItemMaster won't be null and it will
                    // have the Brand object for its brand that will always set to the desired brand for the new line
                    forcePrismPromotionList = PreloadForcedPromotions(quote, appObject, null);
                }
                else
                {
                    // If we are starting a new project, then we cannot assume the brand unless we have a line yet ...
                    forcePrismPromotionList = PreloadForcedPromotions(quote, appObject, lineItemMaster);
                }

                // Get the client information that will be passed to the configurator
                clientInfoForConfigurator = oDA.GetClientInformationPassedToConfigurator(clientID, clientShipID, GetClientShippingInfo, dtDiscountDate.Date,
                    true, forcePrismPromotionList);
                // Call the configurator programming point(s) to see if the client discounts need to be overridden
                if (programmingPoints != null)
                {
                    // The programming point's result replaces the loaded discounts outright.
                    GetCustomDiscountsParameters discountsParameters = new GetCustomDiscountsParameters(quote, appObject, oUser, clientInfoForConfigurator.Discounts, dtDiscountDate.Date);
                    clientInfoForConfigurator.Discounts = programmingPoints.GetCustomDiscounts(discountsParameters).Discounts;
                }
            }

            AppliedPromotionList appliedPromotions;
            // The promotions dictionary must not be null. Applied promotions for the base pricing
            // engine are stored under String.Empty; with no entry, null is passed on.
            oAppliedPromotionsByPKVendorBackendName.TryGetValue(String.Empty, out appliedPromotions);
            // Create a ConfiguratorInfoByPKVendor that has an empty PK Vendor backend name, so the configurator knows to use
            // the current pricing engine for this client
            ConfiguratorInfoByPKVendor configuratorInfo = new ConfiguratorInfoByPKVendor(null, null, null, appliedPromotions);
            // Call the interface of the base configurator to pass in the information
            if (UseSeparateAppDomainInterface)
            {
                ((IConfigurator)oConfigurator).SetPKVendorConfiguratorData(null, configuratorInfo.GetSerialization());
            }
            else
            {
                ((IConfiguratorNoDomain)oConfigurator).SetPKVendorConfiguratorDataNoDomain(null, configuratorInfo);
            }
        }

        /// <summary>
        /// This method overrides the shipping information, addditional discounts, contact name and contact id in the
        /// clientInfoForConfigurator object. It's used so that we can support the use case of passing in a quote to the configurator
        /// Note that if the oQuote object is null, this method essentially does nothing and can be removed from the calling code (the configurator
        /// normally sets all the discounts and pricing when we start a new or open project, when the quote is present, the configurator can overwrite
        /// pricing for a manually priced quote
        /// </summary>
        /// <param name="clientInfoForConfigurator"></param>
        /// <param name="oQuote"></param>
        public static void UpdateClientInfoForConfiguratorFromQuote(ClientInformationPassedToConfigurator clientInfoForConfigurator, CommonLibrary.Quotation.clsQuotation oQuote)
        {
            // With a null quote, the client info is left unchanged.
            if (oQuote != null)
            {
                // The quote's shipping info overwrites the client's without a null check. The
                // contact fields change only when the quote has client info.
                clientInfoForConfigurator.ClientInfo.ShippingInfo = oQuote.ShippingInfo;
                if (oQuote.clientinfo != null)
                {
                    clientInfoForConfigurator.ClientInfo.ContactName = oQuote.clientinfo.ShipName;
                    clientInfoForConfigurator.ClientInfo.ContactID = oQuote.clientinfo.IntegrationID;
                }
                // Quote discounts are appended to the client discounts, so Discounts must not be
                // null when the quote has any.
                UpdateClientDiscountInfoFromQuoteDiscounts(clientInfoForConfigurator, oQuote.AdditionalDiscounts);
            }
        }

        /// <summary>
        /// This makes the same changes as the public method, with the values passed in separately.
        /// All three fields are overwritten, even with null.
        /// </summary>
        private static void UpdateClientInfoForConfiguratorFromQuoteCallParadigm(ClientInformationPassedToConfigurator clientInfoForConfigurator,
            ClientShippingInfo oShippingInfo, string sContactName, string sContactID, TormeVex.NameValue.clsNamefValueList alAdditionalDiscounts)
        {
            ClientInfo tempClientInfo = clientInfoForConfigurator.ClientInfo;
            tempClientInfo.ShippingInfo = oShippingInfo;
            tempClientInfo.ContactName = sContactName;
            tempClientInfo.ContactID = sContactID;
            UpdateClientDiscountInfoFromQuoteDiscounts(clientInfoForConfigurator, alAdditionalDiscounts);
        }

        // Common method used by the two UpdateClientInfoForConfiguratorFromQuote methods above
        private static void UpdateClientDiscountInfoFromQuoteDiscounts(ClientInformationPassedToConfigurator clientInfoForConfigurator, TormeVex.NameValue.clsNamefValueList additionalDiscounts)
        {
            // Add the discounts provided in the quote to the client discounts
            if (additionalDiscounts != null && additionalDiscounts.Count > 0)
            {
                // Each call appends, so applying the same quote twice adds its discounts twice. A
                // null or empty list adds nothing.
                foreach (TormeVex.NameValue.clsNamefValue langFile in additionalDiscounts)
                {
                    clientInfoForConfigurator.Discounts.Add(new DiscountInfo(langFile, DiscountInfo.DiscountSourceEnum.Quote));
                }
            }
        }

    }
}
