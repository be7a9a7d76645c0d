using System;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>A picture from an image file, shown as a drawing of its own (a detail drawing's preview image).</summary>
    [Serializable]
    public class DrawImage : ADrawItems
    {
        public string ImagePath;
        /// <summary>Where the picture is placed and its size, when a drawing places it.</summary>
        public float X1;
        public float Y1;
        public float Width;
        public float Height;

        public DrawImage(string ImagePath)
        {
            this.ImagePath = ImagePath;
        }

        /// <summary>The picture fills its drawing, so it sets no bounds of its own.</summary>
        public override RectangleF GetThisPrimeBounds()
        {
            return RectangleF.Empty;
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Image; } }
    }
}
