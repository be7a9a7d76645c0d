namespace WeltaRiaEditor
{
    /// <summary>The marketing text of a product tree node, as IEditorDataAccess reads and saves it.</summary>
    public class ProductTreeMarketingText
    {
    }
}
