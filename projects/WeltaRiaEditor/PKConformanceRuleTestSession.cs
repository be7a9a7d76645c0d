using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>A run of the conformance rules against a PK database, as IEditorDataAccess hands it out.</summary>
    public class PKConformanceRuleTestSession
    {
    }

    /// <summary>The test sessions IEditorDataAccess lists.</summary>
    public class PKConformanceRuleTestSessionList : List<PKConformanceRuleTestSession>
    {
    }
}
