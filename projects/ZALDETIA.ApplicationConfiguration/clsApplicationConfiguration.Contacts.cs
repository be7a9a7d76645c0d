/*
 * Holds the contact and Sold To settings as properties with private setters and fills them through
 * ProcessContactsSetting, which matches a setting's name exactly and stores its raw text, its
 * boolean reading, a comma-split list or a parsed ControlStateEnum. Names it does not claim are
 * passed on unchanged to ProcessCallConfiguratorSetting, so it is one link in a chain of handlers
 * that each take their own names. Each call overwrites its property, so a name given twice keeps
 * its last value, and a property never named keeps its initializer.
 */
using System;
using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the contact tabs (ZALDETIA.Contacts' ContactsControl) read, from the same files as the others.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>What the system calls the shipping address, a contact's integration ID and a project owner.</summary>
        public string SystemNameShipping { get; private set; } = "Shipping";
        /// <summary>
        /// These captions stand until a setting names them; the string cases assign sValue as it
        /// comes, so an empty value in a file replaces a caption with an empty string.
        /// </summary>
        public string SystemNameContactIntegrationID { get; private set; } = "Integration ID";
        public string SystemNameProjectOwnerSingular { get; private set; } = "Project Owner";
        /// <summary>Tab and field captions; empty keeps the designer's.</summary>
        public string ContactsShippingTabName { get; private set; } = string.Empty;
        public string ContactsBillingTabName { get; private set; } = string.Empty;
        public string JobInfoTabName { get; private set; } = string.Empty;
        public string ShippingLotName { get; private set; } = string.Empty;
        public bool EnablePostalCodeValidation { get; private set; }
        /// <summary>Job info and the shipping address come from the quote's project owner.</summary>
        public bool UseProjectOwnerJobInfo { get; private set; }
        public bool UseProjectOwnerShippingInfo { get; private set; }
        /// <summary>Contacts are kept on the server and belong to the user's clients.</summary>
        public bool UseServerContacts { get; private set; }
        /// <summary>
        /// AllowContactEdit, ShowJobInfoTab and ShowSoldToCommentsTab start true, so a file must
        /// name them with a false reading to turn them off; every other flag here starts false.
        /// </summary>
        public bool AllowContactEdit { get; private set; } = true;
        public bool DisableContactBillingEdit { get; private set; }
        public bool DisableIntegrationIDOffline { get; private set; }
        public bool PullContactShippingAddressByDefault { get; private set; }
        /// <summary>The Sold To tab: which tabs it shows, in which order (comma separated names), and its fields.</summary>
        public bool ShowJobInfoTab { get; private set; } = true;
        public bool ShowSoldToCommentsTab { get; private set; } = true;
        public bool HideSoldToBillingTab { get; private set; }
        /// <summary>
        /// Starts empty and is replaced as a whole each time its setting is read, never appended
        /// to.
        /// </summary>
        public List<string> SoldToAddressesTabOrder { get; private set; } = new List<string>();
        /// <summary>The brands (comma separated names) whose lines, once a quote has any, show its job site delivery (BrileLinControl's header).</summary>
        public List<string> DisplayJobSiteDeliveryByBrandWhenExistLineItems { get; private set; } = new List<string>();
        /// <summary>
        /// The five Sold To field states keep the enum's default value until a setting's text
        /// parses as a ControlStateEnum; text that fails to parse leaves the earlier state in
        /// place.
        /// </summary>
        public ControlStateEnum SoldToTabShowName { get; private set; }
        public ControlStateEnum SoldToTabShowPhone { get; private set; }
        public ControlStateEnum SoldToTabShowFax { get; private set; }
        public ControlStateEnum SoldToTabShowContactInfo { get; private set; }
        public ControlStateEnum SoldToTabShowIntegrationID { get; private set; }
        /// <summary>The install-at search plug-in: whether it is used, and its assembly and class.</summary>
        public bool CustomInstallAt { get; private set; }
        public string CustomerSearchAssembly { get; private set; } = string.Empty;
        public string CustomerSearchClass { get; private set; } = string.Empty;

        /// <summary>
        /// The caller supplies both readings of one value: flag names use bValue and every other
        /// name uses sValue.
        /// </summary>
        private void ProcessContactsSetting(string Name, string sValue, bool bValue)
        {
            ControlStateEnum eState;
            // Parsed once before the switch for every name, though only the five SoldToTabShow
            // cases use it; Enum.TryParse matches member names case-sensitively and also accepts a
            // numeric string.
            bool bIsState = Enum.TryParse(sValue, out eState);
            switch (Name)
            {
                case "SystemNameShipping": SystemNameShipping = sValue; break;
                case "SystemNameContactIntegrationID": SystemNameContactIntegrationID = sValue; break;
                case "SystemNameProjectOwnerSingular": SystemNameProjectOwnerSingular = sValue; break;
                case "ContactsShippingTabName": ContactsShippingTabName = sValue; break;
                case "ContactsBillingTabName": ContactsBillingTabName = sValue; break;
                case "JobInfoTabName": JobInfoTabName = sValue; break;
                case "ShippingLotName": ShippingLotName = sValue; break;
                case "EnablePostalCodeValidation": EnablePostalCodeValidation = bValue; break;
                case "UseProjectOwnerJobInfo": UseProjectOwnerJobInfo = bValue; break;
                case "UseProjectOwnerShippingInfo": UseProjectOwnerShippingInfo = bValue; break;
                case "UseServerContacts": UseServerContacts = bValue; break;
                case "AllowContactEdit": AllowContactEdit = bValue; break;
                case "DisableContactBillingEdit": DisableContactBillingEdit = bValue; break;
                case "DisableIntegrationIDOffline": DisableIntegrationIDOffline = bValue; break;
                case "PullContactShippingAddressByDefault": PullContactShippingAddressByDefault = bValue; break;
                case "ShowJobInfoTab": ShowJobInfoTab = bValue; break;
                case "ShowSoldToCommentsTab": ShowSoldToCommentsTab = bValue; break;
                case "HideSoldToBillingTab": HideSoldToBillingTab = bValue; break;
                // Splits on commas, drops empty pieces, then trims: "Address, Billing,,Comments "
                // gives Address, Billing and Comments. A piece of only spaces is not dropped by
                // the split and ends as an empty string after the trim, and a null sValue throws
                // here.
                case "SoldToAddressesTabOrder":
                    SoldToAddressesTabOrder = new List<string>(sValue.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                    SoldToAddressesTabOrder = SoldToAddressesTabOrder.ConvertAll(s => s.Trim());
                    break;
                case "DisplayJobSiteDeliveryByBrandWhenExistLineItems":
                    DisplayJobSiteDeliveryByBrandWhenExistLineItems = new List<string>(sValue.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)).ConvertAll(s => s.Trim());
                    break;
                case "SoldToTabShowName": if (bIsState) SoldToTabShowName = eState; break;
                case "SoldToTabShowPhone": if (bIsState) SoldToTabShowPhone = eState; break;
                case "SoldToTabShowFax": if (bIsState) SoldToTabShowFax = eState; break;
                case "SoldToTabShowContactInfo": if (bIsState) SoldToTabShowContactInfo = eState; break;
                case "SoldToTabShowIntegrationID": if (bIsState) SoldToTabShowIntegrationID = eState; break;
                case "CustomInstallAt": CustomInstallAt = bValue; break;
                case "CustomerSearchAssembly": CustomerSearchAssembly = sValue; break;
                case "CustomerSearchClass": CustomerSearchClass = sValue; break;
                // Every name not matched above continues down the chain with all three arguments.
                default: ProcessCallConfiguratorSetting(Name, sValue, bValue); break;
            }
        }
    }
}
