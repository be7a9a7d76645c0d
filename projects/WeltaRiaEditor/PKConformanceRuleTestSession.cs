using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>A run of the conformance rules against a PK database, as IEditorDataAccess hands it out.</summary>
    public class PKConformanceRuleTestSession
    {
        public int PKConformanceRuleTestSessionID { get; set; }
        public System.Guid UserID { get; set; }
        public int? BrandID { get; set; }
        public bool ForHotfixDatabase { get; set; }
        public System.DateTime CreationTime { get; set; }
        public int NumberOfRulesFailed { get; set; }

        /// <summary>The rules run in this session, which its report lists (PKTestAutomation, the editor's screens).</summary>
        public PKConformanceRuleList RuleResults { get; } = new PKConformanceRuleList();

        /// <summary>The session and its rule results as the XML the test report reads.</summary>
        public string GetSerialization()
        {
            var results = new System.Xml.Linq.XElement("RuleResults");
            foreach (PKConformanceRule rule in RuleResults)
            {
                results.Add(new System.Xml.Linq.XElement("PKConformanceRule",
                    new System.Xml.Linq.XElement("ID", rule.ID),
                    new System.Xml.Linq.XElement("Assembly", rule.Assembly),
                    new System.Xml.Linq.XElement("Class", rule.Class),
                    new System.Xml.Linq.XElement("RunStatus", rule.RunStatus),
                    new System.Xml.Linq.XElement("FailedRecordCount", rule.FailedRecordCount),
                    new System.Xml.Linq.XElement("RunOutputMessage", rule.RunOutputMessage)));
            }
            return new System.Xml.Linq.XElement("PKConformanceRuleTestSession",
                new System.Xml.Linq.XElement("PKConformanceRuleTestSessionID", PKConformanceRuleTestSessionID),
                new System.Xml.Linq.XElement("UserID", UserID),
                new System.Xml.Linq.XElement("BrandID", BrandID),
                new System.Xml.Linq.XElement("ForHotfixDatabase", ForHotfixDatabase),
                results).ToString();
        }

        /// <summary>The session from a row of the test session procedures, by column name.</summary>
        public void FillFromDataReader(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }
    }

    /// <summary>The test sessions IEditorDataAccess lists.</summary>
    public class PKConformanceRuleTestSessionList : List<PKConformanceRuleTestSession>
    {
    }
}
