namespace WeltaRia.BusinessLogic
{
    /// <summary>An image the product tree offers under a node: a window set or a quick code.</summary>
    public interface IProductTreeImage
    {
        ProductTreeImageType Type { get; }
    }
}
