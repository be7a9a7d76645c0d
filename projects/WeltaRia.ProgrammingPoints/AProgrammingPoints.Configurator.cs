using System.Collections.Generic;
using TormeVex;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The hooks WeltaRia.Client's configurator raises; by default each lets the configurator's own work go on.</summary>
    public abstract partial class AProgrammingPoints
    {
        /// <summary>The brands the parts configurator may offer; by default (null) no restriction of the customer's.</summary>
        public virtual List<int> GetAllowedBrandsForPartConfigurator(GetAllowedBrandsForPartConfiguratorParameters parameters) { return null; }
        public virtual bool RunCustomLogicForConfiguratorUpdateLineItemMasterForCopy(ConfiguratorUpdateLineItemMasterForCopySettings settings) { return true; }
        public virtual bool RunCustomLogicForConfiguratorUpdateProductKnowledge(ConfiguratorUpdateProductKnowledgeSettings settings) { return true; }
        public virtual TranslatorReturnCodes RunCustomLogicForConfiguratorTranslateLineItemDescription(ConfiguratorTranslateLineItemDescriptionSettings settings) { return TranslatorReturnCodes.Success; }
        /// <summary>Whether the customer's special order form replaces the built-in one; by default it does not.</summary>
        public virtual bool UseSpecialOrderFormOverride(SpecialOrderFormOverrideParameters parameters) { return false; }
        public virtual void SpecialOrderFormOverride(SpecialOrderFormOverrideParameters parameters) { }
    }
}
