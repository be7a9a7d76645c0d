using WeltaRia.BusinessLogic;

namespace WeltaRia.Data
{
    public partial class WindowSetImages : IProductTreeImage
    {
        public ProductTreeImageType Type
        {
            get { return ProductTreeImageType.WindowSet; }
        }
    }
}
