using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>A picture from an image file, shown as a drawing of its own (a detail drawing's preview image).</summary>
    public class DrawImage : ADrawItems
    {
        public string ImagePath;

        public DrawImage(string ImagePath)
        {
            this.ImagePath = ImagePath;
        }

        /// <summary>The picture fills its drawing, so it sets no bounds of its own.</summary>
        public override RectangleF GetThisPrimeBounds()
        {
            return RectangleF.Empty;
        }
    }
}
