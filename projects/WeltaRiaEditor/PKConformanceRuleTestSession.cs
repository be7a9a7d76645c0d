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
