/*
 * Holds the client form's settings and fills them through ProcessNewClientSetting, which picks a
 * property by the setting's exact name and stores the raw text for strings, the caller's boolean
 * for flags, or a trimmed comma-split list for ClientsExtraDataFields. It follows
 * ProcessServerSetting in the chain, whose default hands unclaimed names to this method. Names
 * this method does not claim go to ProcessBidSheetSetting, which receives only the name and text,
 * so the boolean reading goes no further. Each case overwrites its property, so the last
 * occurrence of a name wins and settings never named keep their initializers.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// The settings the client form (formNewClient) reads (written from its callers), from the same files as the others, each by its
    /// own name; a list is comma separated.
    /// </summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The status a sales rep must have to be offered (empty offers all).</summary>
        public string ActiveSalesRepCode { get; private set; } = string.Empty;
        /// <summary>
        /// Every flag in this class starts false, so a file only needs to name the flags it turns
        /// on.
        /// </summary>
        public bool ClientBillNameNotRequired { get; private set; }
        /// <summary>
        /// ClientExtraFieldsButtonLabel and QuoteClientMarkupSetupChargeName start with built-in
        /// captions and the other strings start empty; an empty text in a file also replaces a
        /// built-in caption with an empty one.
        /// </summary>
        public string ClientExtraFieldsButtonLabel { get; private set; } = "Extra Fields";
        public bool ClientsCanHaveSubAccounts { get; private set; }
        /// <summary>The names of the client's extra fields; none hides their button.</summary>
        public List<string> ClientsExtraDataFields { get; private set; } = new List<string>();
        public bool ContractAdjustmentsEnabled { get; private set; }
        public bool CreditCardScannerEnabled { get; private set; }
        public bool DisplayCustomUpcharge { get; private set; }
        /// <summary>
        /// Set independently of DisplayCustomUpcharge; nothing here requires text when that flag is
        /// on.
        /// </summary>
        public string CustomUpchargeText { get; private set; } = string.Empty;
        /// <summary>A new client starts with these on.</summary>
        public bool DefaultNewClientAutoInvoiceOn { get; private set; }
        public bool DefaultNewClientAutoSendInvoice { get; private set; }
        public bool DefaultNewClientCreditHoldOn { get; private set; }
        public bool DisableCreditLimitFieldsInClientManagement { get; private set; }
        public bool EnablePriceBooks { get; private set; }
        public bool EnableQuoteVerificationQueue { get; private set; }
        public bool EnableShipmentCompletionReportSetup { get; private set; }
        /// <summary>A new client is saved only with a shipping address.</summary>
        public bool ForceShipAddressForNewClient { get; private set; }
        public bool LimitTaxCodesByCountyForManagement { get; private set; }
        public bool ManageUsersToTwoStepCompanies { get; private set; }
        public bool UseQuoteClientMarkupSetupCharge { get; private set; }
        /// <summary>
        /// Set independently of UseQuoteClientMarkupSetupCharge, so the name may be changed while
        /// the charge stays off.
        /// </summary>
        public string QuoteClientMarkupSetupChargeName { get; private set; } = "Setup Charge";
        public bool QuoteLevelInstallationUseYesNo { get; private set; }
        public bool ReleaseScreensSeparatelyEnabled { get; private set; }
        public bool RequireSalesTerritoryForClient { get; private set; }
        public bool ResourceScheduleModule { get; private set; }
        public bool ServiceOrderEnabled { get; private set; }
        public bool ShowDefaultSalesRepForClient { get; private set; }
        /// <summary>What the system calls the zip code; empty keeps the form's caption.</summary>
        public string SystemNameZipName { get; private set; } = string.Empty;
        public bool UseAutomatedClientIntegrationID { get; private set; }
        public bool UseBrandFilteringByClient { get; private set; }
        public bool UseClientPOValidation { get; private set; }
        public bool UseCreditCardAddressInfo { get; private set; }
        public bool UseCreditCardNameOnCard { get; private set; }
        public bool UseDealerClientType { get; private set; }
        public bool UseMultipleCurrencies { get; private set; }

        /// <summary>
        /// The switch on a string compares ordinally, so case must match: "enablepricebooks" is not
        /// claimed here and is passed on.
        /// </summary>
        private void ProcessNewClientSetting(string Name, string sValue, bool bValue)
        {
            switch (Name)
            {
                // Stored exactly as given, so any spaces around the code are kept.
                case "ActiveSalesRepCode": ActiveSalesRepCode = sValue; break;
                case "ClientBillNameNotRequired": ClientBillNameNotRequired = bValue; break;
                case "ClientExtraFieldsButtonLabel": ClientExtraFieldsButtonLabel = sValue; break;
                case "ClientsCanHaveSubAccounts": ClientsCanHaveSubAccounts = bValue; break;
                // "Color, Size,,Region" gives Color, Size and Region; a text of only commas gives
                // an empty list. A piece of only spaces survives the split and becomes an empty
                // name after trimming, and a null sValue throws here.
                case "ClientsExtraDataFields":
                    ClientsExtraDataFields = new List<string>(sValue.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)).ConvertAll(s => s.Trim());
                    break;
                case "ContractAdjustmentsEnabled": ContractAdjustmentsEnabled = bValue; break;
                case "CreditCardScannerEnabled": CreditCardScannerEnabled = bValue; break;
                case "DisplayCustomUpcharge": DisplayCustomUpcharge = bValue; break;
                case "CustomUpchargeText": CustomUpchargeText = sValue; break;
                case "DefaultNewClientAutoInvoiceOn": DefaultNewClientAutoInvoiceOn = bValue; break;
                case "DefaultNewClientAutoSendInvoice": DefaultNewClientAutoSendInvoice = bValue; break;
                case "DefaultNewClientCreditHoldOn": DefaultNewClientCreditHoldOn = bValue; break;
                case "DisableCreditLimitFieldsInClientManagement": DisableCreditLimitFieldsInClientManagement = bValue; break;
                case "EnablePriceBooks": EnablePriceBooks = bValue; break;
                case "EnableQuoteVerificationQueue": EnableQuoteVerificationQueue = bValue; break;
                case "EnableShipmentCompletionReportSetup": EnableShipmentCompletionReportSetup = bValue; break;
                case "ForceShipAddressForNewClient": ForceShipAddressForNewClient = bValue; break;
                case "LimitTaxCodesByCountyForManagement": LimitTaxCodesByCountyForManagement = bValue; break;
                case "ManageUsersToTwoStepCompanies": ManageUsersToTwoStepCompanies = bValue; break;
                case "UseQuoteClientMarkupSetupCharge": UseQuoteClientMarkupSetupCharge = bValue; break;
                case "QuoteClientMarkupSetupChargeName": QuoteClientMarkupSetupChargeName = sValue; break;
                case "QuoteLevelInstallationUseYesNo": QuoteLevelInstallationUseYesNo = bValue; break;
                case "ReleaseScreensSeparatelyEnabled": ReleaseScreensSeparatelyEnabled = bValue; break;
                case "RequireSalesTerritoryForClient": RequireSalesTerritoryForClient = bValue; break;
                case "ResourceScheduleModule": ResourceScheduleModule = bValue; break;
                case "ServiceOrderEnabled": ServiceOrderEnabled = bValue; break;
                case "ShowDefaultSalesRepForClient": ShowDefaultSalesRepForClient = bValue; break;
                case "SystemNameZipName": SystemNameZipName = sValue; break;
                case "UseAutomatedClientIntegrationID": UseAutomatedClientIntegrationID = bValue; break;
                case "UseBrandFilteringByClient": UseBrandFilteringByClient = bValue; break;
                case "UseClientPOValidation": UseClientPOValidation = bValue; break;
                case "UseCreditCardAddressInfo": UseCreditCardAddressInfo = bValue; break;
                case "UseCreditCardNameOnCard": UseCreditCardNameOnCard = bValue; break;
                case "UseDealerClientType": UseDealerClientType = bValue; break;
                case "UseMultipleCurrencies": UseMultipleCurrencies = bValue; break;
                // bValue is not passed on, so the bid sheet handler works from the text alone.
                default: ProcessBidSheetSetting(Name, sValue); break;
            }
        }
    }
}
