namespace TormeVex
{
    public class QuotingPreferences
    {
    }
}
