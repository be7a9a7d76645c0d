namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRule
    {
    }
}
