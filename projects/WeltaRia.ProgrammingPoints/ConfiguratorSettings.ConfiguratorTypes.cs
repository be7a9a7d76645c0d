using System;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>What the configurator hands the hook it raises before updating a line's PK (WeltaRia.Client's UpdateProductKnowledge).</summary>
    public class ConfiguratorUpdateProductKnowledgeSettings : BaseLineItemMasterProgrammingPointParams
    {
        public ConfiguratorUpdateProductKnowledgeSettings(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster)
            : base(appObject, quote, lineItemMaster) { }

        public Guid ClientID { get; set; }
        public IntPtr ParentWindowHandle { get; set; }
        public bool KeepCustomerPrices { get; set; }
        public bool KeepPrices { get; set; }
        /// <summary>The changes the hook made (XML), passed back when it ends the update.</summary>
        public string Changes { get; set; }
    }

    /// <summary>What the configurator hands the hook it raises before a line is updated for a copy.</summary>
    public class ConfiguratorUpdateLineItemMasterForCopySettings : BaseLineItemMasterProgrammingPointParams
    {
        public ConfiguratorUpdateLineItemMasterForCopySettings(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster)
            : base(appObject, quote, lineItemMaster) { }

        public string ErrorMessage { get; set; }
        public bool KeepCustomerPrices { get; set; }
        public bool KeepPrices { get; set; }
        public bool UseThreadedDialog { get; set; }
        public IntPtr ParentWindowHandle { get; set; }
    }

    /// <summary>What the configurator hands the hook it raises before a line's description is translated.</summary>
    public class ConfiguratorTranslateLineItemDescriptionSettings : BaseLineItemMasterProgrammingPointParams
    {
        public ConfiguratorTranslateLineItemDescriptionSettings(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster)
            : base(appObject, quote, lineItemMaster) { }

        public System.Globalization.CultureInfo TranslationCulture { get; set; }
        public string ErrorMessage { get; set; }
        public IntPtr ParentWindowHandle { get; set; }
        public Guid ClientID { get; set; }
    }

    /// <summary>What the configurator hands the hooks that may replace its special order form.</summary>
    public class SpecialOrderFormOverrideParameters : BaseLineItemMasterProgrammingPointParams
    {
        public SpecialOrderFormOverrideParameters(clsLineItemMaster lineItemMaster, bool allowCustomSpecialOrderDrawings,
            bool setSpecialOrderCommentsOnLineItemChildLines, clsApplicationObject appObject, clsQuotation quote,
            clsApplicationConfiguration appConfig)
            : base(appObject, quote, lineItemMaster)
        {
            AllowCustomSpecialOrderDrawings = allowCustomSpecialOrderDrawings;
            SetSpecialOrderCommentsOnLineItemChildLines = setSpecialOrderCommentsOnLineItemChildLines;
            AppConfig = appConfig;
        }

        public bool AllowCustomSpecialOrderDrawings { get; set; }
        public bool SetSpecialOrderCommentsOnLineItemChildLines { get; set; }
        public clsApplicationConfiguration AppConfig { get; set; }
    }
}
