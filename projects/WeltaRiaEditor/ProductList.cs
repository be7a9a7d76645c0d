namespace WeltaRiaEditor.ProductLists
{
    /// <summary>A product list, as IEditorDataAccess loads and saves it.</summary>
    public class ProductList
    {
    }
}
