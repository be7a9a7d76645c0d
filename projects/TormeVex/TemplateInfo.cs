namespace TormeVex
{
    public class TemplateInfo
    {
    }
}
