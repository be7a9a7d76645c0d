// Part of the unit drawing renderer's stand-in (RenderDrawing.cs): the drawing as an image, which the PK test harness saves or copies.
using System;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls.RenderControl
{
    public static class RenderDrawingImage
    {
        /// <summary>
        /// The drawing on a white bitmap at the scale (pixels per unit of measure, uom units to the drawing's one): as large as
        /// the primes' limits, at least one pixel each way; the stand-in renderer draws on it as DrawOnMe does.
        /// </summary>
        public static Image DrawOnMe(this RenderDrawing renderer, bool fitToSize, bool antiAlias, double scale, double uom)
        {
            RectangleF limits = RectangleF.Empty;
            if (renderer.PrimeContainers != null)
                foreach (PrimeContainer container in renderer.PrimeContainers)
                    limits = limits.IsEmpty ? container.Limits : RectangleF.Union(limits, container.Limits);
            double factor = uom == 0 ? scale : scale / uom;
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
