namespace WeltaRia.BusinessLogic
{
    /// <summary>An image the product tree offers under a node: a window set or a quick code.</summary>
    public interface IProductTreeImage
    {
        ProductTreeImageType Type { get; }

        /// <summary>Its picture: the file at ImageRelativePath under ImageBasePath, else ImageStream (ProductTreeAndImagesControl's image load).</summary>
        string ImageBasePath { get; }
        string ImageRelativePath { get; }
        System.IO.Stream ImageStream { get; }
    }
}
