using System;
using System.Drawing;

namespace TormeVex
{
    public static partial class UIHelper
    {
        /// <summary>
        /// The image drawn at MaxSize: a MaxSize square, or, keeping its aspect ratio, with its
        /// longer side MaxSize (ZALDETIA.SchedulerNET's vendor icon).
        /// </summary>
        public static Image ResizeImage(Image Source, int MaxSize, bool MaintainAspectRatio)
        {
            int width = MaxSize, height = MaxSize;
            if (MaintainAspectRatio)
            {
                double scale = (double)MaxSize / Math.Max(Source.Width, Source.Height);
                width = Math.Max(1, (int)Math.Round(Source.Width * scale));
                height = Math.Max(1, (int)Math.Round(Source.Height * scale));
            }
            Bitmap result = new Bitmap(width, height);
            using (Graphics graphics = Graphics.FromImage(result))
                graphics.DrawImage(Source, 0, 0, width, height);
            return result;
        }
    }
}
