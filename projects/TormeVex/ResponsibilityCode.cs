namespace TormeVex
{
    public class ResponsibilityCode
    {
    }
}
