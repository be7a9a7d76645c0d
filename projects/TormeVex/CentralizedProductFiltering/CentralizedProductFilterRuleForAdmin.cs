namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleForAdmin
    {
    }
}
