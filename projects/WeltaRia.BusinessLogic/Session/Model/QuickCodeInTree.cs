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
    }
}
