using TormeVex.Quotation;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// What a subconfigurator (a mulled or selected unit configured on its own) saves of the main
    /// configurator, so that closing it puts the main session back.
    /// </summary>
    public class SubsessionContextInformation
    {
        public ConfigurationSessionContexts MainConfiguratorContext { get; set; }
        public ConfigurationSessionContexts OriginalContext { get; set; }
        public clsLineItemMaster NextLIM { get; set; }
        public ProductTreeInfo MainConfiguratorFullProductTree { get; set; }
        /// <summary>The products offered for the unit being stacked or mulled.</summary>
        public ProductTreeInfo ProductTreeForStackingOrMulling { get; set; }
        /// <summary>The wrapped window set the subconfigurator works on, or -1.</summary>
        public int WrappingIndex { get; set; } = -1;
    }
}
