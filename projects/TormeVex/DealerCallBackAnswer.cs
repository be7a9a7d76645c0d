namespace TormeVex
{
    public class DealerCallBackAnswer
    {
    }
}
