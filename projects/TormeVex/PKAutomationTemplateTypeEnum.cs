namespace TormeVex
{
    public enum PKAutomationTemplateTypeEnum
    {
        PKTesting,

    }
}
