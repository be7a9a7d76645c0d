// Part of the unit drawing renderer's stand-in (RenderDrawing.cs): the drawing as an image, which the PK test harness saves or copies.
using System;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls.RenderControl
{
    public static class RenderDrawingImage
    {
        /// <summary>
        /// The drawing on a white bitmap at the scale (inches on the page to the foot, a foot being uom of the drawing's units:
        /// WeltaRia.PKTestHarness's quarter inch to the foot is 0.25 with 12 for inches, 304.8 for millimetres), at the bitmap's 96 dots an inch: as large as
        /// the primes' limits, at least one pixel each way; the stand-in renderer draws on it as DrawOnMe does.
        /// </summary>
        public static Image DrawOnMe(this RenderDrawing renderer, bool fitToSize, bool antiAlias, double scale, double uom)
        {
            RectangleF limits = RectangleF.Empty;
            if (renderer.PrimeContainers != null)
                foreach (PrimeContainer container in renderer.PrimeContainers)
                    limits = limits.IsEmpty ? container.Limits : RectangleF.Union(limits, container.Limits);
            double factor = (uom == 0 ? scale : scale / uom) * 96;
            int width = Math.Max(1, (int)Math.Ceiling(limits.Width * factor));
            int height = Math.Max(1, (int)Math.Ceiling(limits.Height * factor));
            Bitmap image = new Bitmap(width, height);
            using (Graphics graphics = Graphics.FromImage(image))
            {
                graphics.Clear(Color.White);
                renderer.DrawOnMe(graphics, width, height, fitToSize, antiAlias);
            }
            return image;
        }
    }
}
