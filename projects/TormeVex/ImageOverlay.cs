using System.Collections.Generic;
using System;
namespace TormeVex
{
    /// <summary>An overlay image shown on a product tree node from its start to its end time.</summary>
    public class ImageOverlay : IImageOverlay
    {
        public string ImageFileName { get; }
        public DateTime StartDateTime { get; }
        public DateTime EndDateTime { get; }

        public ImageOverlay(string imageFileName, DateTime startDateTime, DateTime endDateTime)
        {
            ImageFileName = imageFileName;
            StartDateTime = startDateTime;
            EndDateTime = endDateTime;
        }

        /// <summary>Valid when it names an image and does not end before it starts.</summary>
        public bool IsValid()
        {
            return !string.IsNullOrEmpty(ImageFileName) && EndDateTime >= StartDateTime;
        }
    }
}
