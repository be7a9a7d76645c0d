using System;
using System.Data;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.PKConformanceRules;

namespace WeltaRia
{
    /// <summary>
    /// The unit-test tools' data access (WeltaRia.Client's FormQAMatrix and FormUnitTestTemplates): a brand's
    /// window sets and the unit-test templates, over the local brand database
    /// (UnitTestLocalDataAccess) or the ParadigmPlus SQL Server database (UnitTestRemoteDataAccess).
    /// </summary>
    public interface IUnitTestDataAccess
    {
        DBSchemaVersions DBSchemaVersion { get; }

        void Initialize(string DataBasePath);

        clsNameValueList GetWindowsetsInTreeOrder();

        DataTable GetAllUnitTestTemplates(bool IncludeInactive, bool filterByUsers, Guid userID);

        void SaveUnitTestTemplate(UnitTestOptions oOptions);

        void DeactivateUnitTestTemplate(int iUnitTestTemplateID);

        PKConformanceRuleList GetPKConformanceRulesForUnitTestTemplate(int unitTestTemplateID);
    }
}
