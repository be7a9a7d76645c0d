namespace TormeVex
{
    public enum PKAutomationTemplateTypeEnum
    {
    }
}
