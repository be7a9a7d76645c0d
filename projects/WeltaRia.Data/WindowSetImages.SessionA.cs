using WeltaRia.BusinessLogic;

namespace WeltaRia.Data
{
    public partial class WindowSetImages : IProductTreeImage
    {
        public ProductTreeImageType Type
        {
            get { return ProductTreeImageType.WindowSet; }
        }

        /// <summary>A window set's picture is its stored image, read from its start each time it is shown.</summary>
        public string ImageBasePath
        {
            get { return null; }
        }

        public string ImageRelativePath
        {
            get { return null; }
        }

        public System.IO.Stream ImageStream
        {
            get
            {
                if (Image != null)
                    Image.Position = 0;
                return Image;
            }
        }
    }
}
