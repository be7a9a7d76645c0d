namespace TormeVex
{
    public class ProductTreeOverlayImageRuleEntity
    {
    }
}
