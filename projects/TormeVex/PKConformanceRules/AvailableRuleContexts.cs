/*
 * The eight named rule contexts, numbered zero to seven in the order declared.
 */
namespace TormeVex.PKConformanceRules
{
    public enum AvailableRuleContexts
    {
        PKTest,
        PKDatabaseRules,
        PKTestRules,
        UnitTestRules,
        PKEditorPKTests,
        PKEditorUnitTests,
        PartsLibrary,
        Production,

    }
}
