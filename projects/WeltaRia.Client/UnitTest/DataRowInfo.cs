using TormeVex.PKConformanceRules;

namespace WeltaRia
{
    /// <summary>
    /// One test case of a unit-test run (RunUnitTestTemplate, written from its calls): the configuration a
    /// WindowSetData names, and, once RunUnitTestLogic has run it, its status and message.
    /// </summary>
    public class DataRowInfo
    {
        public string TestCaseName { get; set; }
        public bool IsQuickCode { get; set; }
        public string QuickCode { get; set; }
        public int WindowSetID { get; set; }
        public int NumberWide { get; set; }
        /// <summary>The unit's XML: a quick code's, or the configuration a failed window set left.</summary>
        public string UnitXML { get; set; }
        public RuleRunStatuses Status { get; set; }
        public string Message { get; set; }
    }
}
