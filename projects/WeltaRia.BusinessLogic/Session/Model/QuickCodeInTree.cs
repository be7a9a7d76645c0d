namespace WeltaRia.BusinessLogic
{
    /// <summary>A quick code placed in the product tree, offered as a product selection answer.</summary>
    public class QuickCodeInTree : IProductTreeImage
    {
        public QuickCodeInTree(QuickCode quickCode)
        {
            QuickCode = quickCode;
        }

        public QuickCode QuickCode { get; private set; }

        public ProductTreeImageType Type
        {
            get { return ProductTreeImageType.Quickcode; }
        }

        /// <summary>The quick code's picture is its product tree image under the images folder.</summary>
        public string ImageBasePath { get; set; }

        public string ImageRelativePath
        {
            get { return QuickCode.ProductTreeImageRelativePath; }
        }

        public System.IO.Stream ImageStream
        {
            get { return null; }
        }
    }
}
