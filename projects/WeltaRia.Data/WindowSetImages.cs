using System.IO;

namespace WeltaRia.Data
{
    /// <summary>A window set of a tree node with its images.</summary>
    public partial class WindowSetImages
    {

        public MemoryStream Image { get; set; }

        public int BrandID { get; set; }

        public int WindowSetID { get; set; }

        public int Order { get; set; }

        public string InfoLinkIconURL { get; set; }

        public string InfoLinkToolTipMessage { get; set; }

        public string InfoLinkURL { get; set; }

        public string Name { get; set; }
    }
}
