namespace TormeVex
{
    public class SavePKTestSessionTestCaseInputParam
    {
    }
}
