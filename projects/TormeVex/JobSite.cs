namespace TormeVex
{
    public class JobSite
    {
    }
}
