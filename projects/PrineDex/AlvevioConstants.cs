/*
 * Holds string constants: an XML element name, report option names with their report values, two
 * rollup values, a start and end marker pair, and a lead-time node name.
 */
namespace PrineDex
{
    public class AlvevioConstants
    {
        public const string THD_ADDITIONAL_EDI_DATA_XML_ELEMENT = "THDAddlEDIData";

        public const string REPORT_OPTION_BAY_BOW_LINE = "BayBowLinesOnly";
        public const string REPORT_OPTION_MULLED_CONFIGURATION_LINE = "MullingLinesOnly";
        public const string REPORT_OPTION_CHECKED_NODE_NAME = "Checked";
        public const string REPORT_VALUE_BAY_BOW_LINE = "baybowline";
        public const string REPORT_VALUE_MULLED_CONFIGURATION_LINE = "mulledconfigline";

        public const string REPORT_VALUE_ROLLUP_WITHOUT_PO = "RollupWithoutPO";
        public const string REPORT_VALUE_ROLLUP_WITH_PO = "RollupWithPO";
        /// <summary>
        /// These are public consts despite the m_ prefix. A const value is copied into each calling
        /// assembly at build time, so changing one means rebuilding those assemblies.
        /// </summary>
        public const string m_PROD_CODE_START = "^AWPRODCODE=";
        public const string m_PROD_CODE_END = "^AWPRODCODEEND";

        public const string LEAD_TIME_NODE_NAME = "LeadTime";
    }
}
