namespace TormeVex
{
    public class PKTestCaseResults
    {
    }
}
