namespace TormeVex
{
    public class PKTestCaseModError
    {
    }
}
