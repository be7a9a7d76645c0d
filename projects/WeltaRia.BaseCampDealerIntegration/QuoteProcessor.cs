/*
 * Turns a quote fetched from a remote server into a standardized quote and stores that quote's
 * serialization. The constructor does all of the work. It reads option flags from the attributes
 * of the input XML's root element, copies client files into place, checks the login, groups and
 * application version, fetches the quote, checks access for on-demand runs and loads an optional
 * encrypted configuration. It then maps the header, payments, line item masters and nested line
 * items. Each failure that a return code reports jumps to one label that sets ReturnCode;
 * exceptions propagate out of the constructor. ProcessLineItems recurses through child lines and
 * fills a list of line IDs and an ID-to-output map, which the legacy-brand option step then reads.
 */
using System;
using System.Xml;
using System.Collections;
using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.Quotation;
using System.Xml.XPath;
using System.Collections.Generic;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using ZALDETIA.RemoteDataAccess;
using TormeVex.Security;
using ZALDETIA.Versioning;
using ZALDETIA.DealerIntegration.Framework;
using WeltaRia.LineItemOptions;
using System.Data;
using BrandSeldaVexVersionDatabaseInfo = WeltaRia.WebCommon.BrandParadigmPlusVersionDatabaseInfo;
using BrandSeldaVexVersionDatabaseInfoContext = WeltaRia.WebCommon.BrandParadigmPlusVersionDatabaseInfoContext;
using BrandedSeldaVexDatabaseInfo = WeltaRia.WebCommon.BrandedParadigmPlusDatabaseInfo;
using BrandedSeldaVexDatabaseInfoType = WeltaRia.WebCommon.BrandedParadigmPlusDatabaseInfoType;

namespace WeltaRia.BaseCampDealerIntegration
{
    public class QuoteProcessor : IApplicationStandardQuoteGeneration
    {
        /// <summary>
        /// The same name is used twice: GetFilesToCopy copies it from the client directory, and the
        /// constructor looks it up under the CurrentDirectory attribute before decrypting it.
        /// </summary>
        public const string BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME = "BaseCampDealerIntegrationConfiguration.xml.enc";
        /// <summary>
        /// Set once, on the last line of the constructor, by every path that does not throw. It
        /// holds Success only when the whole quote was mapped and serialized.
        /// </summary>
        public StandardQuoteGenerationReturnCode ReturnCode { get; private set; }
        /// <summary>
        /// Assigned only after every line item master has been mapped, so it stays null whenever
        /// ReturnCode is not Success.
        /// </summary>
        public string StandardQuoteSerialization { get; private set; }
        public string Error { get; private set; }

        /// <summary>
        /// InputData must be well-formed XML whose root element attributes carry the options.
        /// UserName and Password go into the user object that the remote login check uses. Because
        /// all work happens here, callers read ReturnCode and StandardQuoteSerialization right
        /// after construction.
        /// </summary>
        internal QuoteProcessor(string InputData, string UserName, string Password)
        {
            // Filled by the remote stray-info call further down. It supplies the display names,
            // tax code figures, client extra fields and the customer list price flag that the
            // mapping steps read.
            BaseCampDealerIntegrationStrayInfoOutput oBaseCampDealerIntegrationStrayInfoOutput = null;

            // Starts as Success. Each failure branch overwrites it just before jumping to
            // _endingLabel, so the label only has to copy this value into ReturnCode.
            StandardQuoteGenerationReturnCode eReturnCode = StandardQuoteGenerationReturnCode.Success;
            bool bIncludeDrawingInfo = false;
            bool bIncludeLineItemExtraData = false;
            bool bIncludeLineItemOptions = false;
            bool bIncludeUnitConfiguration = false;
            bool bIncludeLineItemExtraDataFields = false;
            // Stays Guid.Empty when the root element has no UserID or QuoteID attribute. The
            // server calls below then receive the empty GUID.
            Guid guidUserID = Guid.Empty;
            Guid guidQuoteID = Guid.Empty;
            bool bForOnDemand = false;
            // When the attribute is missing this stays empty, and Path.Combine then yields the
            // bare config file name, which resolves against the process working directory.
            string strCurrentDirectory = string.Empty;

            XmlDocument oDoc = new XmlDocument();
            // LoadXml throws XmlException on malformed input, and that exception leaves the
            // constructor without reaching _endingLabel.
            oDoc.LoadXml(InputData);

            // Attribute names are matched case-sensitively, and unknown attributes are ignored.
            // bool.Parse accepts "true" or "false" in any case and throws FormatException
            // otherwise; new Guid throws on a badly formed value. For example,
            // IncludeDrawingInfo="True" sets the flag, while IncludeDrawingInfo="yes" throws
            // before any server call is made.
            foreach (XmlAttribute oAttribute in oDoc.DocumentElement.Attributes)
            {
                string val = oAttribute.Value;
                string name = oAttribute.Name;

                switch (name)
                {
                    case "IncludeDrawingInfo":
                        bIncludeDrawingInfo = bool.Parse(val);
                        break;
                    case "IncludeLineItemExtraData":
                        bIncludeLineItemExtraData = bool.Parse(val);
                        break;
                    case "IncludeUnitConfiguration":
                        bIncludeUnitConfiguration = bool.Parse(val);
                        break;
                    case "UserID":
                        guidUserID = new Guid(val);
                        break;
                    case "QuoteID":
                        guidQuoteID = new Guid(val);
                        break;
                    case "ForOnDemand":
                        bForOnDemand = bool.Parse(val);
                        break;
                    case "CurrentDirectory":
                        strCurrentDirectory = val;
                        break;
                    case "IncludeLineItemOptions":
                        bIncludeLineItemOptions = bool.Parse(val);
                        break;
                    case "IncludeLineItemExtraDataFields":
                        bIncludeLineItemExtraDataFields = bool.Parse(val);
                        break;
                }
            }

            // Files from the client directory are copied into the current directory before the
            // configuration and version files are read. File.Copy is called with overwrite, so
            // a file already present at the destination is replaced.
            foreach (string sCopy in GetFilesToCopy())
            {
                // GetFilesToCopy yields bare file names, so the same name is used for the source
                // in the client directory and the target in the current directory.
                string sClientPath = System.IO.Path.Combine(AssemblyResolver.ClientDirectory, sCopy);

                // Names that GetFilesToCopy always yields, such as the version files and the
                // config file, may not exist in the client directory. They are skipped silently.
                if (System.IO.File.Exists(sClientPath))
                {
                    System.IO.File.Copy(sClientPath, System.IO.Path.Combine(AssemblyResolver.CurrentDirectory, sCopy), true);
                }
            }

            // Provides the local database, the PO flag, the application name and the pricing
            // settings that later steps pass on to data access, pricing and the standard quote.
            clsApplicationConfiguration oApplicationConfiguration = new clsApplicationConfiguration(null);

            //  Local UnitConfiguration Setup
            clsLineItemMaster.UnitConfigurationDataAccess = new FENMERO.UnitConfigurationDataAccess.LocalUnitConfigurationDataAccess(
                new LocalUnitConfigurationDataAccessConfiguration(oApplicationConfiguration.LocalBrabeRenDatabase, oApplicationConfiguration.EnablePOFunctionality));

            //  Setup User Information
            clsUser oApplicationUser = new clsUser();
            // Later steps read UserID, Manufacturer and SecurityXML from this same instance after
            // the login check, so it must be the object handed to RemoteDataAccess.
            oApplicationUser.UserID = guidUserID;
            oApplicationUser.UserName = UserName;
            oApplicationUser.Password = Password;

            // Every server call in the constructor goes through this object, which holds both the
            // configuration and the user instance.
            ZALDETIA.RemoteDataAccess.RemoteDataAccess oRemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(oApplicationConfiguration, oApplicationUser);

            //	Validate the User Login
            if (oRemoteDataAccess.FillUserClass() != ReturnCodes.SUCCESSFUL)
            {
                // A failed login ends processing before any quote data is requested.
                eReturnCode = StandardQuoteGenerationReturnCode.InvalidUserCredentials;
                goto _endingLabel;
            }

            ///////////////////////////////////
            //  FILL IN USER SECURITY
            ///////////////////////////////////
            GroupList oGroupsList = new GroupList();

            //  Fill all the groups that the user belongs to
            if (oRemoteDataAccess.FillGroupsClass(ref oGroupsList, oApplicationUser.UserID, null) != ReturnCodes.SUCCESSFUL)
            {
                // A failure to fetch groups is reported with the same code as a bad login, so
                // callers cannot tell the two cases apart.
                eReturnCode = StandardQuoteGenerationReturnCode.InvalidUserCredentials;
                goto _endingLabel;
            }

            // Merge the group's security with the user's security
            XMLMerger oXMLMerger = new XMLMerger(oGroupsList[0].SecurityXML, oApplicationUser.SecurityXML);
            // Only the first group's security XML is merged. The merged result replaces the user's
            // SecurityXML before any ValidateSecurity call further down.
            oApplicationUser.SecurityXML = oXMLMerger.MergeXML();

            // Application versioning info
            FENMEROApplicationVersions oFENMEROApplicationVersions = oRemoteDataAccess.ApplicationVersions;
            
            // An empty server version list stops processing, because there would be nothing to
            // compare the local versions against.
            if (oFENMEROApplicationVersions.Count == 0)
            {
                eReturnCode = StandardQuoteGenerationReturnCode.ApplicationVersionsError;
                goto _endingLabel;
            }

            // The local versions are read from the directory given by the CurrentDirectory
            // attribute, which is not necessarily the directory the files were copied into.
            ApplicationVersioning.InitializeLocalVersioning(strCurrentDirectory);

            // Builds a two-entry list of the local application and custom versions, named to match
            // the server's entries, for CheckApplicationVersion to compare.
            FENMEROApplicationVersions oCurrentApplicationVersions = new FENMEROApplicationVersions();

            FENMEROApplicationVersion oFENMEROApplicationVersion = new FENMEROApplicationVersion();
            oFENMEROApplicationVersion.Name = "FENMERO_App.ver";
            oFENMEROApplicationVersion.Version = ApplicationVersioning.ApplicationVersion.ToString();

            oCurrentApplicationVersions.Add(oFENMEROApplicationVersion);

            oFENMEROApplicationVersion = new FENMEROApplicationVersion();
            oFENMEROApplicationVersion.Name = "FENMERO_CustomApp.ver";
            oFENMEROApplicationVersion.Version = ApplicationVersioning.ApplicationCustomVersion.ToString();

            oCurrentApplicationVersions.Add(oFENMEROApplicationVersion);

            System.Boolean bRequiresDownload = false;
            System.Boolean bRequiresClientInstall = false;
            System.Boolean bReInstall = false;

            // The call fills three flags, but only bReInstall changes the outcome below.
            FENMEROApplicationVersions.CheckApplicationVersion(
                oFENMEROApplicationVersions, oCurrentApplicationVersions, oApplicationUser.Manufacturer, ref bRequiresDownload, ref bRequiresClientInstall, ref bReInstall);

            if (bReInstall)
            {
                eReturnCode = StandardQuoteGenerationReturnCode.ApplicationUpdateNeeded;
                goto _endingLabel;
            }
            
            // Filled by reference from the server. The comparison serializations and the hash list
            // passed in are freshly created, empty instances.
            clsQuotation oQuote = null;
            string strLog = null;

            //  Get quote from server
            if (oRemoteDataAccess.GetQuoteFromServerUpdatesOnly(guidQuoteID, ref oQuote,
                    ref strLog, true, null,
                    new QuoteUnitDrawingComparison().GetSerialization(),
                    new QuoteUnitConfigurationComparison().GetSerialization(),
                    new AttachmentHashCodeList())
                != ReturnCodes.SUCCESSFUL)
            {
                // Covers any non-successful server answer, not only a quote that is missing.
                eReturnCode = StandardQuoteGenerationReturnCode.QuoteNotFoundOnServer;
                goto _endingLabel;
            }

            // Extra checks run only for an on-demand request by a non-manufacturer user on a quote
            // that another user owns. For example, with ForOnDemand true and a quote whose
            // PIT.gUserID differs from the caller's UserID, the caller must both see the quote's
            // client in their list and hold ImportAllQuotes. Otherwise the run stops.
            if (bForOnDemand && !oApplicationUser.Manufacturer && oQuote.PIT.gUserID != guidUserID)
            {
                Guid guidQuoteClientID = oQuote.ClientID;
                NameGUIDList oAvailableClients = null;

                if (oRemoteDataAccess.GetClientsForUser(guidUserID, false, false, ref oAvailableClients) != ReturnCodes.SUCCESSFUL)
                {
                    eReturnCode = StandardQuoteGenerationReturnCode.FailureToGetAvailableClients;
                    goto _endingLabel;
                }

                bool bFoundClient = false;

                // A linear search that stops at the first client whose ID equals the quote's
                // ClientID.
                foreach (NameGUID oNameGUID in oAvailableClients)
                {
                    if (oNameGUID.ID == guidQuoteClientID)
                    {
                        bFoundClient = true;
                        break;
                    }
                }

                if (!bFoundClient)
                {
                    eReturnCode = StandardQuoteGenerationReturnCode.UserMissingAccessToQuoteClient;
                    goto _endingLabel;
                }

                // Checked only after client access passes. A user with the client but without this
                // permission still gets UserMissingAccessToQuote.
                if (!oApplicationUser.ValidateSecurity("ImportAllQuotes"))
                {
                    eReturnCode = StandardQuoteGenerationReturnCode.UserMissingAccessToQuote;
                    goto _endingLabel;
                }
            }

            // The config file is optional. When it is absent, strConfig stays null and the
            // configuration object is built from null.
            string strConfigurationPath = System.IO.Path.Combine(strCurrentDirectory, BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME);
            string strConfig = null;

            if (System.IO.File.Exists(strConfigurationPath))
            {
                // Decrypt is given the file path and returns the decrypted text that
                // BaseCampDealerIntegrationConfiguration parses.
                Encryption oEncryptor = new Encryption("<encryption-key>");
                strConfig = oEncryptor.Decrypt(strConfigurationPath);
            }

            // Supplies the quote and line custom field lists, the extra data field names and the
            // LineItemOptionsConfiguration that switches option processing on.
            BaseCampDealerIntegrationConfiguration oConfiguration = new BaseCampDealerIntegrationConfiguration(strConfig, bIncludeLineItemOptions, bIncludeLineItemExtraDataFields);

            BaseCampDealerIntegrationStrayInfoInput oBaseCampDealerIntegrationStrayInfoInput = new BaseCampDealerIntegrationStrayInfoInput();
            oBaseCampDealerIntegrationStrayInfoInput.QuoteID = guidQuoteID;

            // Any non-successful answer here is reported as a communication error.
            if (oRemoteDataAccess.GetBaseCampDealerIntegrationStrayInfo(oBaseCampDealerIntegrationStrayInfoInput, ref oBaseCampDealerIntegrationStrayInfoOutput) != ReturnCodes.SUCCESSFUL)
            {
                eReturnCode = StandardQuoteGenerationReturnCode.FENMEROCommunicationError;
                goto _endingLabel;
            }

            // set import flag
            if (!bForOnDemand)
            {
                // Runs before pricing and mapping, so a later failure such as
                // BrandBackendInfoError still leaves the server-side flag changed.
                string strError = string.Empty;

                if (oRemoteDataAccess.UpdateQuoteDealerIntegrationFlag(oApplicationUser.UserID, guidQuoteID, 0, ref strError) != ReturnCodes.SUCCESSFUL)
                {
                    eReturnCode = StandardQuoteGenerationReturnCode.SetImportFlagError;
                    goto _endingLabel;
                }
            }

            // A non-null options configuration turns on option processing. The returned table
            // serves only as a template and is cloned once for each legacy line item master.
            bool bLineItemOptionsProcessingEnabled = oConfiguration.LineItemOptionsConfiguration != null;
            DataTable oLineItemOptionsDataTable = bLineItemOptionsProcessingEnabled ? LineItemOptions.LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext() : null;
            ClientTaxCode oClientTaxCode = null;

            // A tax code object is built only for a positive ClientTaxCodeID; otherwise null goes
            // into the pricing parameters.
            if (oQuote.ClientTaxCodeID > 0)
            {
                oClientTaxCode = new ClientTaxCode();
                oClientTaxCode.ID = oQuote.ClientTaxCodeID;
                oClientTaxCode.Name = oBaseCampDealerIntegrationStrayInfoOutput.TaxCodeName;
                oClientTaxCode.SurTaxRate = oBaseCampDealerIntegrationStrayInfoOutput.TaxCodeSurtaxRate;
                oClientTaxCode.SurTaxLimit = oBaseCampDealerIntegrationStrayInfoOutput.TaxCodeSurtaxLimit;
            }

            // The parameters combine quote, user, configuration, tax code and the customer list
            // price flag. The totals computed from them supply the three grand totals set below.
            QuotePricingParams oQuotePricingParams = clsApplicationObject.GetQuotePricingParams(
                oQuote, oApplicationUser, oApplicationConfiguration, oClientTaxCode, oBaseCampDealerIntegrationStrayInfoOutput.UseCustomerListPriceCodes);

            QuotePricingTotals oQuotePricingTotals = Pricing.GetQuoteTotals(oQuote, oQuotePricingParams);

            // Identifiers and quote fields come from the quote itself, while display names such as
            // client, currency, user, tax code and shipping come from the stray info.
            StandardQuote oStandardQuote = new StandardQuote();
            oStandardQuote.QuoteID = oQuote.QuotationID;
            oStandardQuote.UserID = oQuote.PIT.gUserID;
            oStandardQuote.ApplicationName = oApplicationConfiguration.ApplicationName;
            oStandardQuote.ClientID = oQuote.ClientID;
            oStandardQuote.ProjectID = oQuote.ProjectID;
            oStandardQuote.QuoteNumber = oQuote.UserQuoteNumber;
            oStandardQuote.QuoteHeaderXML = oQuote.QuoteHeader.QuoteHeaderXML;
            oStandardQuote.ContactXML = oQuote.clientinfo.GetSerialization();
            oStandardQuote.ProjectOwnerXML = oQuote.ProjectOwner.GetSerialization();
            oStandardQuote.ClientIntegrationID = oQuote.ClientIntegrationID;
            oStandardQuote.ClientName = oBaseCampDealerIntegrationStrayInfoOutput.ClientName;
            oStandardQuote.CurrencyName = oBaseCampDealerIntegrationStrayInfoOutput.CurrencyName;
            oStandardQuote.UserName = oBaseCampDealerIntegrationStrayInfoOutput.UserName;
            oStandardQuote.TaxCode = oBaseCampDealerIntegrationStrayInfoOutput.TaxCodeName;
            oStandardQuote.ShippingBranch = oBaseCampDealerIntegrationStrayInfoOutput.ShippingBranchName;
            oStandardQuote.ShippingMethod = oBaseCampDealerIntegrationStrayInfoOutput.ShippingMethodName;
            oStandardQuote.ShippingZone = oBaseCampDealerIntegrationStrayInfoOutput.ShippingZoneName;
            oStandardQuote.IntegrationID = oQuote.IntegrationID;
            oStandardQuote.PayTermsCode = oQuote.PayTermsCode;
            oStandardQuote.PONumber = oQuote.PONumber;
            oStandardQuote.DealerPONumber = oQuote.DealerPONumber;
            oStandardQuote.ProjectName = oQuote.ProjectName;
            oStandardQuote.QuoteName = oQuote.QuotationName;
            oStandardQuote.SalesRepCode = oQuote.SalesRepCode;
            oStandardQuote.CreationDate = oQuote.CreationDate;
            oStandardQuote.OrderDate = oQuote.OrderDate;
            oStandardQuote.ShipDate = oQuote.ShipDate;

            DateTime oDateRequested = oQuote.DateRequested;

            // A request date equal to DateTime.MinValue is replaced by the fixed date built on the
            // next line, so the serialized quote never carries MinValue here.
            if (oDateRequested == DateTime.MinValue)
            {
                oDateRequested = new DateTime(1900, 1, 1, 12, 0, 0, 0);
            }

            oStandardQuote.RequestDate = oDateRequested;

            oStandardQuote.LastServerUpdate = oQuote.LastServerUpdate;
            // Enum values such as Status are exported as their integer values.
            oStandardQuote.Status = Convert.ToInt32(oQuote.Status);
            oStandardQuote.TotalSalesTax = oQuote.TotalSalesTax;
            oStandardQuote.TotalFreightCharges = oQuote.TotalFreightCharges;
            oStandardQuote.DealerGrandTotal = oQuotePricingTotals.DealerGrandTotal;
            oStandardQuote.CustomerGrandTotal = oQuotePricingTotals.CustomerGrandTotal;
            oStandardQuote.TotalListPrice = oQuotePricingTotals.TotalListPrice;

            // Quote-level custom fields can draw on the quote notes XML, the quote extra fields,
            // the client extra fields from the stray info and the quote's tiny custom values.
            // Results go into QuoteCustomFields.
            ProcessCustomFields(oConfiguration.QuoteCustomFields, oQuote.Notes, oQuote.ExtraFields, oBaseCampDealerIntegrationStrayInfoOutput.ClientExtraFields, oQuote, oStandardQuote.QuoteCustomFields);

            // A null payment collection exports no payments.
            if (oQuote.QuotePayments != null)
            {
                foreach (QuotePayment oQuotePayment in oQuote.QuotePayments)
                {
                    StandardQuotePayment oStandardQuotePayment = new StandardQuotePayment();

                    float fAmount;

                    // The amount passes through ToString and float.TryParse under the current
                    // culture, for example 12.50 to "12.50" to 12.5f. When parsing fails, Amount
                    // is simply not assigned.
                    if (float.TryParse(oQuotePayment.Amount.ToString(), out fAmount))
                    {
                        oStandardQuotePayment.Amount = fAmount;
                    }

                    oStandardQuotePayment.Description = oQuotePayment.Description;
                    oStandardQuotePayment.IntegrationID = oQuotePayment.IntegrationID;
                    oStandardQuotePayment.Date = oQuotePayment.Date;
                    oStandardQuotePayment.PaymentType = Convert.ToInt32(oQuotePayment.PaymentType);
                    oStandardQuotePayment.PaymentStatus = Convert.ToInt32(oQuotePayment.PaymentStatus);
                    oStandardQuotePayment.VoidStatus = Convert.ToInt32(oQuotePayment.VoidStatus);
                    oStandardQuote.QuotePayments.Add(oStandardQuotePayment);
                }
            }

            // Shared by all line item masters and keyed by "brand,version". It stores the three
            // strings from RetrievePPDBBackendInfo so that masters with the same brand and version
            // skip a repeat lookup when they have no options to resolve.
            Dictionary<string, string[]> oPRODBVersionDetails = new Dictionary<string, string[]>();

            // Each master is mapped to one StandardLineItemMaster, which is appended at the end of
            // the loop body.
            foreach (clsLineItemMaster oLIM in oQuote.LineItemMasters)
            {
                StandardLineItemMaster oStandardLineItemMaster = new StandardLineItemMaster();
                oStandardLineItemMaster.LineItemMasterID = oLIM.LineItemMasterID;
                oStandardLineItemMaster.LineNumber = oLIM.Number;
                oStandardLineItemMaster.ItemID = oLIM.ItemID;
                // int.MinValue counts as not canceled and short-circuits before the conversion.
                // Any other nonzero value counts as canceled, so 1 gives true, 0 gives false and
                // int.MinValue gives false.
                oStandardLineItemMaster.Canceled = oLIM.CanceledValue != int.MinValue && Convert.ToBoolean(oLIM.CanceledValue);
                oStandardLineItemMaster.Deleted = oLIM.Deleted;
                oStandardLineItemMaster.Quantity = oLIM.Quantity;

                if (bIncludeDrawingInfo)
                {
                    oStandardLineItemMaster.SerializedDrawingPrimesNative = oLIM.SerializedDrawingPrimesNative;
                }

                // The unit configuration is exported when requested, and also whenever option
                // processing needs it.
                if (bIncludeUnitConfiguration || bLineItemOptionsProcessingEnabled)
                {
                    oStandardLineItemMaster.UnitConfigurationNative = oLIM.UnitConfigurationNative;
                }

                // Of the temporary outputs, dTempA and dTempB feed the regular dealer figures,
                // dTempD the regular customer price and dTempE the two-step price. The other
                // outputs are not used.
                QuotePricingTotals.CalculateTotalPricesForLIM(oLIM, out double dTotalListPrice, out double dTotalExtendedCustomerPrice,
                       out double dTotalExtendedDealerPrice, out double dTempA, out double dTempB,
                       out double dTempC, out double dTempD, out double dTempE, out bool blnHasExceptionPricing, oApplicationConfiguration.SpecialOrderBeforePricingSetDisplayTBD);

                // export the dealer total of the LineItemMaster if the user is 2step certified
                bool b2StepUser = false;
                bool bQuote2StepOrMargins = false;

                // Checked for each master because the permission is tied to that master's dealer
                // vendor. Either of the two rights makes the user a two-step user for this master.
                if (oApplicationUser.ValidateSecurity("TwoStepUser", oLIM.DealerVendor.VendorID) || oApplicationUser.ValidateSecurity("TwoStep", oLIM.DealerVendor.VendorID))
                {
                    b2StepUser = true;
                }

                // Two-step users get the two-step price (dTempE) and the full extended dealer
                // total. Other users get dTempB and dTempA. Unit prices are rounded to two places;
                // extended totals are not rounded.
                if (b2StepUser)
                {
                    oStandardLineItemMaster.TotalDealerPrice = Math.Round(dTempE, 2);
                    oStandardLineItemMaster.TotalExtendedDealerPrice = dTotalExtendedDealerPrice;
                }
                else
                {
                    oStandardLineItemMaster.TotalDealerPrice = Math.Round(dTempB, 2);
                    oStandardLineItemMaster.TotalExtendedDealerPrice = dTempA;
                }

                // Depends only on the quote, so the result is the same for every master. A
                // positive margin amount or percentage counts just like a TwoStep quote type.
                if (oQuote.QuoteType == QuoteTypes.TwoStep
                    || oQuote.TwoStepMarginAmtPreference > 0
                    || oQuote.TwoStepMarginPctPreference > 0)
                {
                    bQuote2StepOrMargins = true;
                }

                // Truth table: a two-step quote with a non-two-step user shows the customer the
                // two-step price dTempE. In every other combination the customer price is dTempD.
                if (bQuote2StepOrMargins && !b2StepUser)
                {
                    oStandardLineItemMaster.TotalCustomerPrice = Math.Round(dTempE, 2);
                }
                else
                {
                    // use the normal pricing calcs
                    oStandardLineItemMaster.TotalCustomerPrice = Math.Round(dTempD, 2);
                }

                oStandardLineItemMaster.TotalExtendedCustomerPrice = dTotalExtendedCustomerPrice;
                oStandardLineItemMaster.TotalListPrice = dTotalListPrice;

                // Both totals are passed by reference into ProcessLineItems, which adds only the
                // charges of top-level lines.
                decimal iInstallationChargeDealerTotal;
                iInstallationChargeDealerTotal = 0;

                decimal iInstallationChargeCustomerTotal;
                iInstallationChargeCustomerTotal = 0;

                // Filled during the line item walk. The ID list goes to option processing, and the
                // map lets option rows be attached to the matching output line items.
                List<Guid> oAllLineItems = new List<Guid>();
                Dictionary<Guid, StandardLineItem> oLineItemMapping = new Dictionary<Guid, StandardLineItem>();

                // IsFirstLevel is true only for this outer call. The recursive calls pass false,
                // so child lines never contribute installation charges.
                ProcessLineItems(oStandardLineItemMaster.LineItems, EnumerateLineItemsTopLevel(oLIM), bIncludeDrawingInfo,
                    bIncludeLineItemExtraData, oConfiguration, oApplicationConfiguration, oQuote, true, ref iInstallationChargeDealerTotal,
                    ref iInstallationChargeCustomerTotal, oAllLineItems, oLineItemMapping, b2StepUser, bQuote2StepOrMargins);

                // Math.Round on decimals rounds midpoints to even, so 10.125 becomes 10.12 and
                // 10.135 becomes 10.14.
                oStandardLineItemMaster.InstallationChargeDealerTotal = Math.Round(iInstallationChargeDealerTotal, 2);
                oStandardLineItemMaster.InstallationChargeCustomerTotal = Math.Round(iInstallationChargeCustomerTotal, 2);

                //Logic to denote which brands are from base camp vs legacy brands
                Guid LegacyConfiguratorGuid = new Guid("201891C3-47B7-4B32-926F-68FA57E4834F");
				// The brand ID is copied for every master; brand names are resolved only in the
				// legacy branch below.
				int iLIMBrand = oLIM.BrandID;
				oStandardLineItemMaster.BrandID = iLIMBrand;

                // These stay empty for masters whose configurator is not the legacy one.
                string strBrandBackendName = string.Empty;
                string strBrandDisplayName = string.Empty;

                // Only masters whose ConfiguratorID equals the fixed GUID above get option data
                // and brand names.
                if (oLIM.ConfiguratorID == LegacyConfiguratorGuid)
                {
                    // The same object is passed to option processing and to the backend lookup.
                    // Its DatabaseInfos count decides below whether the lookup runs and whether
                    // rows are rewritten.
                    BrandSeldaVexVersionDatabaseInfo oCleanUpDatabaseInfo = new BrandSeldaVexVersionDatabaseInfo(null, BrandSeldaVexVersionDatabaseInfoContext.Local);

                    DataTable oModifiedLineItemOptionsTable = null;

                    // Options are parsed only when an options configuration exists and the master
                    // has non-empty zipped unit configuration bytes.
                    if (oConfiguration.LineItemOptionsConfiguration != null && oLIM.UnitConfigurationNative != null && oLIM.UnitConfigurationNative.Length != 0)
                    {
                        string strLineItemUnitConfigurationXML = Zip.UnZipData(oLIM.UnitConfigurationNative);

                        if (!string.IsNullOrEmpty(strLineItemUnitConfigurationXML))
                        {
                            XmlDocument oLineItemUnitConfigurationXmlDocument = new XmlDocument();
                            // Throws XmlException if the unzipped text is not well-formed XML.
                            oLineItemUnitConfigurationXmlDocument.LoadXml(strLineItemUnitConfigurationXML);

                            if (oLineItemUnitConfigurationXmlDocument != null && oLineItemUnitConfigurationXmlDocument.DocumentElement != null)
                            {
                                // DataTable.Clone copies the columns and constraints but not the
                                // rows, so each legacy master starts with an empty table.
                                oModifiedLineItemOptionsTable = oLineItemOptionsDataTable.Clone();

                                // Fills the cloned table with option rows for the collected line
                                // IDs and records in oCleanUpDatabaseInfo the entries that need
                                // backend names.
                                LineItemOptions.LineItemOptions.ProcessLineItemOptions(
                                    oAllLineItems, oLineItemUnitConfigurationXmlDocument,
                                    oConfiguration.LineItemOptionsConfiguration, Convert.ToInt32(oQuote.Status),
                                    oCleanUpDatabaseInfo, oModifiedLineItemOptionsTable);
                            }
                        }
                    }

                    /*
                     *	Section to clean out "ghost" records from the database for 
                     *	PRODBs which are no longer available.
                     * */

                    bool blnLookupHasDatabase = oCleanUpDatabaseInfo.DatabaseInfos.Count > 0;
                    // For example, brand 12 with product knowledge version 4 gives the key "12,4".
                    string strKey = iLIMBrand.ToString() + "," + oLIM.ProductKnowledgeVer.ToString();
                    bool blnKeyIsMissing = false; // it is not missing from the dictionary

                    string[] strPRODBVersionDetails;

                    // A cache hit sets blnKeyIsMissing to false and returns the stored array.
                    blnKeyIsMissing = oPRODBVersionDetails.TryGetValue(strKey, out strPRODBVersionDetails) == false;

                    if (!blnKeyIsMissing)
                    {
                        //This creates a copy of the string values
                        strPRODBVersionDetails = new string[] { strPRODBVersionDetails[0], strPRODBVersionDetails[1], strPRODBVersionDetails[2] };
                    }

                    // The lookup runs when there are database entries to resolve, or when this
                    // brand and version are not cached yet and the brand is positive. For example,
                    // a second master with the same brand and version and no entries reuses the
                    // cached copy with no server call. Brand 0 with no entries skips the lookup
                    // entirely.
                    if (blnLookupHasDatabase || (blnKeyIsMissing && iLIMBrand > 0))
                    { // the current brand exists in the brands table
                        if (oRemoteDataAccess.RetrievePPDBBackendInfo(
                                oLIM.BrandID, oLIM.ProductKnowledgeVer, oCleanUpDatabaseInfo,
                                ref strPRODBVersionDetails)
                                != ReturnCodes.SUCCESSFUL)
                        {
                            // A failed lookup ends the whole export; masters already mapped are
                            // not serialized.
                            eReturnCode = StandardQuoteGenerationReturnCode.BrandBackendInfoError;
                            goto _endingLabel;
                        }

                        if (blnKeyIsMissing)
                        {
                            // Stores a copy, so later changes to the working array leave the cache
                            // unchanged.
                            oPRODBVersionDetails[strKey] = new string[] { strPRODBVersionDetails[0], strPRODBVersionDetails[1], strPRODBVersionDetails[2] };
                        }

                        // Row rewrites and cleanup happen only when option processing produced
                        // database entries.
                        if (blnLookupHasDatabase)
                        {
                            List<BrandedSeldaVexDatabaseInfo> oDatabaseInfosToRemove = new List<BrandedSeldaVexDatabaseInfo>();

                            foreach (BrandedSeldaVexDatabaseInfo oDatabaseInfo in oCleanUpDatabaseInfo.DatabaseInfosFlat)
                            {
                                // post questions without an answer output are removed
                                bool bSkipQandA = false;

                                // Post-answer, post-no and post-yes questions without an
                                // AnswerOutput are queued for removal instead of being rewritten.
                                if (oDatabaseInfo.InfoType == BrandedSeldaVexDatabaseInfoType.PostAnswerQuestion
                                    || oDatabaseInfo.InfoType == BrandedSeldaVexDatabaseInfoType.PostNoQuestion
                                    || oDatabaseInfo.InfoType == BrandedSeldaVexDatabaseInfoType.PostYesQuestion)
                                {   //  Quote questions that do not have a valid question/answer name after retrieving database names should be removed
                                    bSkipQandA = string.IsNullOrEmpty(oDatabaseInfo.AnswerOutput);
                                }

                                if (bSkipQandA)
                                {
                                    oDatabaseInfosToRemove.Add(oDatabaseInfo);
                                    continue;
                                }

                                // Question and post-question types overwrite Answer.
                                // Question-and-answer, prompt, mass price prompt, notation and
                                // exact dimension types set QuestionBackendName, and also
                                // AnswerBackendName when AnswerID is not empty.
                                // MassPriceAdjustment sets AnswerBackendName only for a positive
                                // IntID. Other types leave the rows unchanged.
                                foreach (DataRow oAffectedRow in oDatabaseInfo.AffectedDataRows)
                                {
                                    switch (oDatabaseInfo.InfoType)
                                    {
                                        case BrandedSeldaVexDatabaseInfoType.Question:
                                        case BrandedSeldaVexDatabaseInfoType.PostAnswerQuestion:
                                        case BrandedSeldaVexDatabaseInfoType.PostNoQuestion:
                                        case BrandedSeldaVexDatabaseInfoType.PostYesQuestion:
                                            oAffectedRow["Answer"] = oDatabaseInfo.AnswerOutput;
                                            break;
                                        case BrandedSeldaVexDatabaseInfoType.QuestionAndAnswer:
                                        case BrandedSeldaVexDatabaseInfoType.Prompt:
                                        case BrandedSeldaVexDatabaseInfoType.MassPricePrompt:
                                        case BrandedSeldaVexDatabaseInfoType.NotationQuestion:
                                        case BrandedSeldaVexDatabaseInfoType.ExactDimension:

                                            oAffectedRow["QuestionBackendName"] = oDatabaseInfo.QuestionOutput;

                                            if (oDatabaseInfo.AnswerID != Guid.Empty)
                                            {
                                                oAffectedRow["AnswerBackendName"] = oDatabaseInfo.AnswerOutput;
                                            }

                                            break;
                                        case BrandedSeldaVexDatabaseInfoType.MassPriceAdjustment:
                                            {
                                                if (oDatabaseInfo.IntID > 0)
                                                {
                                                    oAffectedRow["AnswerBackendName"] = oDatabaseInfo.AnswerOutput;
                                                }
                                            }
                                            break;
                                    }
                                }
                            }

                            // Removal waits until after the loop over DatabaseInfosFlat, because
                            // changing a collection while enumerating it throws
                            // InvalidOperationException.
                            foreach (BrandedSeldaVexDatabaseInfo oDatabaseInfo in oDatabaseInfosToRemove)
                            {
                                foreach (DataRow oAffectedRow in oDatabaseInfo.AffectedDataRows)
                                {
                                    oAffectedRow.Delete();
                                }

                                // The entry is removed from both the flat list and the main list.
                                oCleanUpDatabaseInfo.DatabaseInfosFlat.Remove(oDatabaseInfo);
                                oCleanUpDatabaseInfo.DatabaseInfos.Remove(oDatabaseInfo);
                            }

                            foreach (DataRow oDataRow in oModifiedLineItemOptionsTable.Rows)
                            {
                                // A row marked Deleted throws DeletedRowInaccessibleException when
                                // its fields are read, so removed rows are skipped here.
                                if (oDataRow.RowState == DataRowState.Deleted
                                        || oDataRow.RowState == DataRowState.Detached)
                                {
                                    continue;
                                }

                                // Rows whose lineItemID has no entry in the mapping are dropped
                                // without error.
                                Guid guidLineItemID = (Guid)oDataRow["lineItemID"];
                                StandardLineItem oStandardLineItem;

                                if (oLineItemMapping.TryGetValue(guidLineItemID, out oStandardLineItem))
                                {
                                    // DBNull defaults: grille bar and mull numbers become 0, the
                                    // sub-unit number becomes -1, visibility becomes null and
                                    // backend names become empty strings. For example, a row with
                                    // a null SubUnitNumber and Visible gives -1 and null.
                                    object oGLObject = oDataRow["GrilleBarNumber"];
                                    int iGrilleBarNumber = oGLObject == DBNull.Value ? 0 : Convert.ToInt32(oGLObject);
                                    oGLObject = oDataRow["SubUnitNumber"];
                                    int iSubUnitNumber = oGLObject == DBNull.Value ? -1 : Convert.ToInt32(oGLObject);
                                    oGLObject = oDataRow["MullNumber"];
                                    int iMullNumber = oGLObject == DBNull.Value ? 0 : Convert.ToInt32(oGLObject);
                                    oGLObject = oDataRow["Visible"];
                                    bool? blnVisibility = oGLObject == DBNull.Value ? null : (bool?) Convert.ToBoolean(oGLObject);
                                    oGLObject = oDataRow["QuestionBackendName"];
                                    string strQuestionBackendName = oGLObject == DBNull.Value ? string.Empty : oGLObject.ToString();
                                    oGLObject = oDataRow["AnswerBackendName"];
                                    string strAnswerBackendName = oGLObject == DBNull.Value ? string.Empty : oGLObject.ToString();

                                    // Window set, window, glass, question and answer are read
                                    // without a DBNull check, unlike the optional columns above.
                                    oStandardLineItem.LineItemOptions.Add(
                                        new LineItemOptionsDatum(
                                            Convert.ToInt32(oDataRow["WindowSetNumber"]),
                                            Convert.ToInt32(oDataRow["WindowNumber"]),
                                            Convert.ToInt32(oDataRow["glassNumber"]),
                                            oDataRow["question"].ToString(),
                                            oDataRow["answer"].ToString(),
                                            iGrilleBarNumber,
                                            iMullNumber,
                                            iSubUnitNumber,
                                            blnVisibility,
                                            strQuestionBackendName,
                                            strAnswerBackendName
                                        )
                                    );
                                }
                            }
                        }
                    }

                    // Brand 0 gets fixed names and needs no backend details. Other brands read the
                    // backend name at index 1 and the display name at index 2, replacing a null or
                    // empty value with "Unknown".
                    if (iLIMBrand == 0)
                    {
                        strBrandBackendName = "MainPK";
                        strBrandDisplayName = "Main PK";
                    }
                    else
                    {
                        strBrandBackendName = strPRODBVersionDetails[1];
                        strBrandDisplayName = strPRODBVersionDetails[2];

                        if (string.IsNullOrEmpty(strBrandBackendName))
                        {
                            strBrandBackendName = "Unknown";
                        }

                        if (string.IsNullOrEmpty(strBrandDisplayName))
                        {
                            strBrandDisplayName = "Unknown";
                        }
                    }
                }

                // Assigned for every master, so non-legacy masters export empty brand names.
                oStandardLineItemMaster.BrandBackendName = strBrandBackendName;
                oStandardLineItemMaster.BrandDisplayName = strBrandDisplayName;

                oStandardQuote.LineItemMasters.Add(oStandardLineItemMaster);
            }

            // Reached only after every master was mapped without a failure jump, so eReturnCode is
            // still Success here.
            StandardQuoteSerialization = oStandardQuote.GetSerialization();

        // Reached both by falling through on success and by every goto, so ReturnCode is always
        // assigned when no exception occurs.
        _endingLabel:

            ReturnCode = eReturnCode;
        }

        /// <summary>
        /// Yields nothing when LineItems is null. The foreach casts each element to clsLineItem,
        /// and the items are produced lazily while ProcessLineItems enumerates them.
        /// </summary>
        private static IEnumerable<clsLineItem> EnumerateLineItemsTopLevel(clsLineItemMaster LIM)
        {
            if (LIM.LineItems != null)
            {
                foreach (clsLineItem oLineItem in LIM.LineItems)
                {
                    yield return oLineItem;
                }
            }
        }

        /// <summary>
        /// Builds one AdditionalField for each configured field whose index and source are valid,
        /// named by field type plus index, such as "QuoteField3". The notes XML is parsed at most
        /// once per call, and only if a notes field is configured. Fields with an out-of-range
        /// index or an unreadable note are left out without error. The quote and the line item walk
        /// both use this method with their own field lists.
        /// </summary>
        private void ProcessCustomFields(List<BaseCampDealerIntegrationCustomField> Fields, string NotesRawXML, IList ExtraFields, string[] ClientExtraFields, clsQuotation Quote, AdditionalFieldList AdditionalFields)
        {
            XmlDocument oNotesXmlDocument = null;
            // Keeps a failed or empty notes parse from being retried for every notes field in the
            // list.
            bool bTriedNotes = false;

            foreach (BaseCampDealerIntegrationCustomField oCustomField in Fields)
            {
                BaseCampDealerIntegrationCustomFieldTypes eFieldType = oCustomField.FieldType;
                int iFieldIndex = oCustomField.Index;
                bool bFullyValid = false;
                XmlNode oXmlNode = null;
                string strValue = null;

                if (eFieldType == BaseCampDealerIntegrationCustomFieldTypes.QuoteNotes 
                    || eFieldType == BaseCampDealerIntegrationCustomFieldTypes.LineItemNotes)
                {
                    if(!bTriedNotes)
                    {
                        bTriedNotes = true;

                        if(!string.IsNullOrEmpty(NotesRawXML))
                        {
                            // A parse failure is swallowed and oNotesXmlDocument stays null, so
                            // every notes field in this call is skipped.
                            try
                            {
                                XmlDocument oTestNotesXmlDocument = new XmlDocument();
                                oTestNotesXmlDocument.LoadXml(NotesRawXML);
                                oNotesXmlDocument = oTestNotesXmlDocument;
                            }
                            catch
                            {

                            }
                        }
                    }

                    if(oNotesXmlDocument != null)
                    {
                        // The path is relative to the document, so the root element must be
                        // "notes". For example, index 2 selects notes/note2.
                        XmlNode oNoteElement = oNotesXmlDocument.SelectSingleNode("notes/note" + iFieldIndex.ToString());
                        
                        if(oNoteElement != null)
                        {
                            //  Get XmlNode value
                            foreach (XmlNode oChildNode in oNoteElement.ChildNodes)
                            {
                                // The loop does not break, so the last element child wins. For
                                // <note2><a/><b/></note2>, the exported node is b.
                                if (oChildNode.NodeType == XmlNodeType.Element)
                                {
                                    oXmlNode = oChildNode;
                                }
                            }

                            //  If there is no actual XML child element, 
                            //  check if there are any attributes.  If so,
                            //  treat it like a node so the attributes get
                            //  exported.  If no attributes exist, retrieve
                            //  text value.
                            if(oXmlNode == null)
                            {
                                if (oNoteElement.Attributes.Count > 0)
                                {
                                    oXmlNode = oNoteElement;
                                }
                                else
                                {
                                    strValue = oNoteElement.InnerText;
                                }
                            }

                            // Marked valid whenever the note element exists, even when its text is
                            // empty. A missing note element adds no field.
                            bFullyValid = true;
                        }
                    }
                }
                else
                {
                    //  LineItemField1 -> LineItemField12
                    switch (oCustomField.FieldType)
                    {
                        case BaseCampDealerIntegrationCustomFieldTypes.LineItemField:
                            {
                                // LineItemField indexes 1 to 12 map to zero-based positions, so
                                // index 3 reads ExtraFields[2]. A null entry is exported as an
                                // empty string.
                                bFullyValid = iFieldIndex >= 1 && iFieldIndex <= 12;

                                if (!bFullyValid)
                                {
                                    break;
                                }

                                strValue = (ExtraFields[iFieldIndex - 1] ?? string.Empty).ToString();

                                break;
                            }
                        case BaseCampDealerIntegrationCustomFieldTypes.QuoteField:
                            {
                                // QuoteField reads the same ExtraFields list, but only indexes 1
                                // to 10 are accepted.
                                bFullyValid = iFieldIndex >= 1 && iFieldIndex <= 10;

                                if (!bFullyValid)
                                {
                                    break;
                                }

                                strValue = (ExtraFields[iFieldIndex - 1] ?? string.Empty).ToString();

                                break;
                            }
                        case BaseCampDealerIntegrationCustomFieldTypes.ClientExtraField:
                            {
                                // Indexes 1 to 25 are accepted. Unlike the extra fields, a null
                                // entry stays null.
                                bFullyValid = iFieldIndex >= 1 && iFieldIndex <= 25;

                                if (!bFullyValid)
                                {
                                    break;
                                }

                                strValue = ClientExtraFields[iFieldIndex - 1];

                                break;
                            }
                        case BaseCampDealerIntegrationCustomFieldTypes.QuoteCustomTiny:
                            {
                                // Only indexes 1 to 6 match a tiny custom property; any other
                                // index leaves bFullyValid false.
                                bFullyValid = iFieldIndex >= 1 && iFieldIndex <= 6;

                                if (bFullyValid)
                                {
                                    switch (iFieldIndex)
                                    { //  Grim and grittier, but I'm not a fan of the static behavior of ToString() + Enum.Parse
                                        case 1:
                                            strValue = Quote.Custom1Tiny.ToString();
                                            break;
                                        case 2:
                                            strValue = Quote.Custom2Tiny.ToString();
                                            break;
                                        case 3:
                                            strValue = Quote.Custom3Tiny.ToString();
                                            break;
                                        case 4:
                                            strValue = Quote.Custom4Tiny.ToString();
                                            break;
                                        case 5:
                                            strValue = Quote.Custom5Tiny.ToString();
                                            break;
                                        case 6:
                                            strValue = Quote.Custom6Tiny.ToString();
                                            break;
                                    }
                                }

                                break;
                            }
                    }
                }

                // When a note node was chosen, strValue stays null and IsXML is true. Text-only
                // notes and other field types give IsXML false.
                if(bFullyValid)
                {
                    AdditionalField oNewAdditionalField = new AdditionalField();
                    // Enum ToString gives the member name, so LineItemField with index 5 becomes
                    // "LineItemField5".
                    oNewAdditionalField.FieldName = eFieldType.ToString() + iFieldIndex.ToString();
                    oNewAdditionalField.Value = strValue;
                    oNewAdditionalField.IsXML = oXmlNode != null;

                    oNewAdditionalField.Value = strValue;
                    oNewAdditionalField.XMLValue = oXmlNode;

                    AdditionalFields.Add(oNewAdditionalField);
                }
            }
        }

        /// <summary>
        /// Walks the lines depth-first. For each line it maps custom fields, prices, drawing data
        /// and extra data, and for top-level lines also installation charges, then recurses into
        /// the children. A line is appended to SourceLineList after its children are processed, so
        /// sibling order is kept. AllLineItems receives parents before children.
        /// </summary>
        private void ProcessLineItems(StandardLineItemList SourceLineList, IEnumerable<clsLineItem> Lines, bool IncludeDrawingInfo, bool IncludeLineItemExtraData, BaseCampDealerIntegrationConfiguration Configuration, clsApplicationConfiguration AppConfig, clsQuotation Quote, bool IsFirstLevel, ref decimal InstallationChargeDealerTotal, ref decimal InstallationChargeCustomerTotal, List<Guid> AllLineItems, Dictionary<Guid, StandardLineItem> LineItemMapping, bool twoStepUser, bool twoStepQuote)
        {
            ////////////////////////////////////////
            //  LINE ITEMS
            ////////////////////////////////////////

            foreach (clsLineItem oLineItem in Lines)
            {
                StandardLineItem oStandardLineItem = new StandardLineItem();

                // Line-level custom fields use the line's own notes and extra fields; no client
                // fields or quote are passed.
                ProcessCustomFields(Configuration.LineItemCustomFields, oLineItem.LINotes, oLineItem.ExtraFields, null, null, oStandardLineItem.LineItemCustomFields);

                Guid guidLineItemID = oLineItem.LineItemID;
                // Registered before recursion, so the map covers every level. A duplicate
                // LineItemID keeps the last line seen.
                LineItemMapping[guidLineItemID] = oStandardLineItem;

                oStandardLineItem.LineItemID = oLineItem.LineItemID;
                oStandardLineItem.LineNumber = oLineItem.Number;
                oStandardLineItem.LineItemOrder = oLineItem.LineItemOrder;
                oStandardLineItem.SeqID = oLineItem.SeqID;
                oStandardLineItem.ConfiguratorType = Convert.ToInt32(oLineItem.ConfiguratorType);
                oStandardLineItem.Description = oLineItem.Description;
                oStandardLineItem.IntegrationID = oLineItem.IntegrationID;
                oStandardLineItem.Room = oLineItem.Room;
                oStandardLineItem.ProductCode = oLineItem.ProductCode;
                oStandardLineItem.Canceled = Convert.ToBoolean(oLineItem.Canceled);
                oStandardLineItem.Deleted = oLineItem.Deleted;
                oStandardLineItem.SpecialOrderUnit = oLineItem.SpecialOrderUnit;
                oStandardLineItem.DateInvoiced = oLineItem.DateInvoiced;
                oStandardLineItem.DateShipped = oLineItem.DateShipped;
                oStandardLineItem.ShipDate = oLineItem.ShipDate;
                oStandardLineItem.Quantity = oLineItem.Quantity;

                // if the user is 2step; we want more information
                if (twoStepUser)
                {
                    // Uses the same rule as the master totals: two-step users get the two-step
                    // unit and extended prices as the dealer price.
                    oStandardLineItem.DealerPrice = oLineItem.TwoStepPrice;
                    oStandardLineItem.DealerExtendedPrice = oLineItem.TwoStepExtendedPrice;
                }
                else
                {
                    oStandardLineItem.DealerPrice = oLineItem.DealerPrice;
                    oStandardLineItem.DealerExtendedPrice = oLineItem.DealerExtendedPrice;
                }

                oStandardLineItem.DealerQuotePrice = oLineItem.DealerQuotePrice;

                if (twoStepQuote && !twoStepUser)
                {
                    // The customer sees two-step prices only when the quote is two-step or has
                    // margins and the user is not a two-step user.
                    oStandardLineItem.CustomerPrice = oLineItem.TwoStepPrice;
                    oStandardLineItem.CustomerExtendedPrice = oLineItem.TwoStepExtendedPrice;
                }
                else // pass the normal amounts
                {
                    oStandardLineItem.CustomerPrice = oLineItem.CustomerPrice;
                    oStandardLineItem.CustomerExtendedPrice = oLineItem.CustomerExtendedPrice;
                }

                oStandardLineItem.CustomerListPrice = oLineItem.CustomerListPrice;
                oStandardLineItem.CustomerDiscountableAmount = oLineItem.CustomerDiscountableAmount;
                oStandardLineItem.ManufacturerPrice = oLineItem.ManufacturerPrice;
                oStandardLineItem.ManufacturerExtendedPrice = oLineItem.ManufacturerExtendedPrice;
                oStandardLineItem.ManufacturerCost = oLineItem.ManufacturerCost;
                oStandardLineItem.ManufacturerExtendedCost = oLineItem.ManufacturerExtendedCost;
                oStandardLineItem.ListPrice = oLineItem.ListPrice;
                oStandardLineItem.OriginalDealerPrice = oLineItem.OriginalDealerPrice;
                oStandardLineItem.OriginalListPrice = oLineItem.OriginalListPrice;
                oStandardLineItem.OriginalManufacturerPrice = oLineItem.OriginalManufacturerPrice;
                oStandardLineItem.MarkupPct = oLineItem.MarkupPct;
                oStandardLineItem.MarkupAmt = oLineItem.MarkupAmt;
                oStandardLineItem.DealerHandling = oLineItem.DealerHandling;
                oStandardLineItem.DealerMisc = oLineItem.DealerMisc;
                oStandardLineItem.FreightCharge = oLineItem.FreightCharge;
                oStandardLineItem.Tax1 = oLineItem.Tax1;
                oStandardLineItem.Tax2 = oLineItem.Tax2;
                oStandardLineItem.Tax3 = oLineItem.Tax3;
                oStandardLineItem.Tax4 = oLineItem.Tax4;
                oStandardLineItem.ManufacturerFreight = oLineItem.ManufacturerFreight;

                if (IncludeDrawingInfo)
                {
                    oStandardLineItem.SerializedDrawingPrimesNative = oLineItem.SerializedDrawingPrimesNative;
                }

                // Extra data is exported when requested or when extra data field names are
                // configured. It is parsed only in the second case.
                bool bLineItemExtraDataFieldsConfigured = Configuration.LineItemExtraDataFields.Count > 0;

                if (IncludeLineItemExtraData || bLineItemExtraDataFieldsConfigured)
                {
                    oStandardLineItem.ExtraDataNative = oLineItem.ExtraDataNative;

                    if (bLineItemExtraDataFieldsConfigured && oStandardLineItem.ExtraDataNative != null)
                    {
                        XmlDocument oXmlDocument = new XmlDocument();
                        bool bFullyValid = true;

                        try
                        {
                            // The parse reads ExtraDataXML from the output item just filled from
                            // ExtraDataNative. A parse failure skips field extraction, but the
                            // native data is still exported.
                            oXmlDocument.LoadXml(oStandardLineItem.ExtraDataXML);
                        }
                        catch
                        {
                            bFullyValid = false;
                        }

                        if (bFullyValid)
                        {
                            // Expects an extrafields element under the root, whose CDATA sections
                            // hold a second XML document of clsnamevalue entries.
                            XmlNode oExtraFieldsXmlNode = oXmlDocument.DocumentElement.SelectSingleNode("extrafields");

                            if (oExtraFieldsXmlNode != null
                                    && oExtraFieldsXmlNode.NodeType == XmlNodeType.Element)
                            {
                                foreach (XmlNode oChildNode in oExtraFieldsXmlNode.ChildNodes)
                                {
                                    // The first CDATA that parses ends the loop through the break
                                    // below. Once one fails to parse, bFullyValid stays false, so
                                    // no later CDATA is processed.
                                    if (oChildNode.NodeType == XmlNodeType.CDATA)
                                    {
                                        XmlCDataSection oCDataSection = (XmlCDataSection)oChildNode;
                                        XmlDocument oPrimeCWExtraFieldsXmlDocument = new XmlDocument();

                                        try
                                        {
                                            oPrimeCWExtraFieldsXmlDocument.LoadXml(oCDataSection.Value);
                                        }
                                        catch
                                        {
                                            bFullyValid = false;
                                        }

                                        if (bFullyValid)
                                        {
                                            foreach (XmlNode oPrimeCWExtraFieldElementXmlNode in oPrimeCWExtraFieldsXmlDocument.DocumentElement.SelectNodes("clsnamevalue"))
                                            {
                                                bool bIsMatch = false;
                                                string strName = string.Empty;
                                                string strValue = string.Empty;

                                                // The name element must be the first child node. For
                                                // <clsnamevalue><name Value="Color"/><value
                                                // Value="Red"/></clsnamevalue> with Color
                                                // configured, the export is Color=Red. If value came
                                                // first, bIsMatch would still be false and the entry
                                                // would be skipped.
                                                foreach (XmlNode oClsNameValueComponent in oPrimeCWExtraFieldElementXmlNode.ChildNodes)
                                                {
                                                    if(oClsNameValueComponent.NodeType == XmlNodeType.Element)
                                                    {
                                                        switch(oClsNameValueComponent.Name)
                                                        {
                                                            case "name":
                                                                strName = oClsNameValueComponent.Attributes["Value"].Value;
                                                                bIsMatch = Configuration.LineItemExtraDataFields.Contains(strName);
                                                                break;
                                                            case "value":
                                                                strValue = oClsNameValueComponent.Attributes["Value"].Value;
                                                                break;
                                                        }
                                                    }

                                                    if(!bIsMatch)
                                                    {
                                                        break;
                                                    }
                                                }

                                                // Only names found in LineItemExtraDataFields
                                                // produce an entry, holding the value read after the
                                                // name.
                                                if (bIsMatch)
                                                {
                                                    AdditionalField oNewAdditionalField = new AdditionalField();
                                                    oNewAdditionalField.FieldName = strName;
                                                    oNewAdditionalField.Value = strValue;
                                                    oStandardLineItem.LineItemExtraDataFields.Add(oNewAdditionalField);
                                                }
                                            }

                                            //break out of the for loop
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                if (IsFirstLevel)
                {
                    // Charges apply only to top-level lines, and only when line-level installation
                    // is enabled and the line has at least one charge.
                    if (AppConfig.UseLineLevelInstallation && oLineItem.InstallationCharges != null && oLineItem.InstallationCharges.Count > 0)
                    {
                        // Pricing is computed before DealerTotal and CustomerTotal are read, so
                        // the running totals include this line's charges.
                        oLineItem.InstallationCharges.ComputePricing(oLineItem, false, Quote.MarkupType, false, UserContexts.Dealer);

                        // The unrounded totals are added here; the caller rounds the master totals
                        // once, after all lines.
                        InstallationChargeDealerTotal += oLineItem.InstallationCharges.DealerTotal;
                        InstallationChargeCustomerTotal += oLineItem.InstallationCharges.CustomerTotal;

                        foreach (Charge oCharge in oLineItem.InstallationCharges)
                        {
                            StandardInstallationCharge oStandardInstallationCharge = new StandardInstallationCharge();

                            oStandardInstallationCharge.Name = oCharge.ChargeName;
                            // Each exported charge figure is rounded to two places on its own, so
                            // the charge figures may not add up exactly to the rounded master
                            // totals.
                            oStandardInstallationCharge.TotalDealerPrice = Math.Round(oCharge.TotalDealerPrice, 2);
                            oStandardInstallationCharge.DealerExtendedPrice = Math.Round(oCharge.DealerExtendedPrice, 2);
                            oStandardInstallationCharge.TotalCustomerPrice = Math.Round(oCharge.TotalCustomerPrice, 2);
                            oStandardInstallationCharge.CustomerExtendedPrice = Math.Round(oCharge.CustomerExtendedPrice, 2);
                            oStandardInstallationCharge.CustomerChargeType = Convert.ToInt32(oCharge.CustomerChargeType);
                            oStandardInstallationCharge.DealerTaxSelection = Convert.ToInt32(oCharge.DealerTaxSelection);

                            oStandardLineItem.InstallationCharges.Add(oStandardInstallationCharge);
                        }
                    }
                }

                // Added after the line's own mapping and before its children, so the list is in
                // pre-order.
                AllLineItems.Add(oLineItem.LineItemID);

                //  Recurse into child line items
                ProcessLineItems(
                    oStandardLineItem.ChildLineItems, oLineItem.LineItems, IncludeDrawingInfo, IncludeLineItemExtraData, Configuration, AppConfig, Quote, false,
                    ref InstallationChargeDealerTotal, ref InstallationChargeCustomerTotal, AllLineItems, LineItemMapping, twoStepUser, twoStepQuote
                );

                // Appended only after the whole child subtree has been mapped.
                SourceLineList.Add(oStandardLineItem);
            } // end of foreach (clsLineItem oLineItem in oLIM.LineItems)
        }
    
        /// <summary>
        /// Yields names only; the caller checks that each file exists. Encrypted configs come
        /// first, then plain configs from the top level of the client directory, then the two
        /// version files and the integration config, which are yielded whether or not they exist.
        /// GetFiles runs only when enumeration starts, and throws if the client directory is
        /// missing.
        /// </summary>
        private IEnumerable<string> GetFilesToCopy()
        {
            System.IO.DirectoryInfo oDirectoryInfo = new System.IO.DirectoryInfo(AssemblyResolver.ClientDirectory);

            foreach (System.IO.FileInfo oFileInfo in oDirectoryInfo.GetFiles("*.config.enc"))
            {
                yield return oFileInfo.Name;
            }

            foreach (System.IO.FileInfo oFileInfo in oDirectoryInfo.GetFiles("*.config"))
            {
                yield return oFileInfo.Name;
            }

            yield return "FENMERO_App.ver";

            yield return "FENMERO_CustomApp.ver";

            yield return BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME;
        }
    }
}
