using System;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the quoting client (ParadigmPlus) reads, from the same files as the others.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>What the system calls a retail quote (the Strings name it when no file does), and a quote template.</summary>
        public string SystemNameRetailQuoteSingular { get; private set; } = Strings.SystemNameRetailQuoteSingular;
        public string SystemNameTemplateSingular { get; private set; } = string.Empty;
        /// <summary>The name a new quote is given.</summary>
        public string DefaultQuoteName { get; private set; } = string.Empty;
        /// <summary>Whether a deleted line is kept, marked deleted (the copy-lines check box is shown), rather than removed.</summary>
        public bool DisplayCopyLinesCheckBox { get; private set; }
        /// <summary>Which attributes the attribute display shows.</summary>
        public bool UseAttributesPKFiltering { get; private set; }
        public bool ShowNonVisibleAnswersInAttributeDisplay { get; private set; }
        public bool IncludeAllConfiguratorsInAttributeDisplay { get; private set; }
        public bool HideParentAttributes { get; private set; }
        public bool HideAdditionalLinesInAttributeDisplay { get; private set; }
        public bool HideAccessoryAttributes { get; private set; }
        /// <summary>Whether the project tree has contract and pending folders (the server keeps which quotes have no manufacturer lines).</summary>
        public bool ShowContractAndPendingProjectTreeFolders { get; private set; }
        /// <summary>When prices independent of a vendor may change.</summary>
        public AllowVendorIndependentPricingChanges AllowVendorIndependentPricingChanges { get; private set; }
        /// <summary>Quote templates: whether they are used, and whether a new one starts active.</summary>
        public bool UseQuoteTemplates { get; private set; }
        public bool DefaultNewQuoteTemplatesToActive { get; private set; }
        /// <summary>How an alternate is made: the line update forced, or run within the alternate's changes.</summary>
        public bool ForcePKVersionUpdateOnAlternateCreation { get; private set; }
        public bool IntegrateUpdateLineItemsIntoAlternateOptionChanges { get; private set; }
        /// <summary>Whether the product knowledge sets a special order's price.</summary>
        public bool PKSetsSpecialOrderPrice { get; private set; }
        /// <summary>Whether a client's preferences are applied to its quotes.</summary>
        public bool UseClientPreferences { get; private set; }
        /// <summary>Whether a vendor's system may drive this client through its remoting host.</summary>
        public bool AllowUsageAsVendorSystem { get; private set; }
        /// <summary>The class of the customer's programming points in ProgrammingPointAssembly.</summary>
        public string ProgrammingPointClass { get; private set; } = string.Empty;

        private void ProcessClientSetting(string Name, string sValue, bool bValue)
        {
            switch (Name)
            {
                case "SystemNameRetailQuoteSingular": SystemNameRetailQuoteSingular = sValue; break;
                case "SystemNameTemplateSingular": SystemNameTemplateSingular = sValue; break;
                case "DefaultQuoteName": DefaultQuoteName = sValue; break;
                case "DisplayCopyLinesCheckBox": DisplayCopyLinesCheckBox = bValue; break;
                case "UseAttributesPKFiltering": UseAttributesPKFiltering = bValue; break;
                case "ShowNonVisibleAnswersInAttributeDisplay": ShowNonVisibleAnswersInAttributeDisplay = bValue; break;
                case "IncludeAllConfiguratorsInAttributeDisplay": IncludeAllConfiguratorsInAttributeDisplay = bValue; break;
                case "HideParentAttributes": HideParentAttributes = bValue; break;
                case "HideAdditionalLinesInAttributeDisplay": HideAdditionalLinesInAttributeDisplay = bValue; break;
                case "HideAccessoryAttributes": HideAccessoryAttributes = bValue; break;
                case "ShowContractAndPendingProjectTreeFolders": ShowContractAndPendingProjectTreeFolders = bValue; break;
                case "AllowVendorIndependentPricingChanges":
                    AllowVendorIndependentPricingChanges eAllow;
                    if (Enum.TryParse(sValue, out eAllow))
                    {
                        AllowVendorIndependentPricingChanges = eAllow;
                    }
                    break;
                case "UseQuoteTemplates": UseQuoteTemplates = bValue; break;
                case "DefaultNewQuoteTemplatesToActive": DefaultNewQuoteTemplatesToActive = bValue; break;
                case "ForcePKVersionUpdateOnAlternateCreation": ForcePKVersionUpdateOnAlternateCreation = bValue; break;
                case "IntegrateUpdateLineItemsIntoAlternateOptionChanges": IntegrateUpdateLineItemsIntoAlternateOptionChanges = bValue; break;
                case "PKSetsSpecialOrderPrice": PKSetsSpecialOrderPrice = bValue; break;
                case "UseClientPreferences": UseClientPreferences = bValue; break;
                case "AllowUsageAsVendorSystem": AllowUsageAsVendorSystem = bValue; break;
                case "ProgrammingPointClass": ProgrammingPointClass = sValue; break;
                case "GenerateLeadTimesLocally": GenerateLeadTimesLocally = bValue; break;
                default: ProcessContactsSetting(Name, sValue, bValue); break;
            }
        }
    }
}
