/*
 * The two kinds of automation template, PK testing and database conformance rules.
 */
namespace TormeVex
{
    public enum PKAutomationTemplateTypeEnum
    {
        PKTesting,
        DatabaseConformanceRules,

    }
}
