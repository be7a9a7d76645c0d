/*
 * Holds a signature's signer name, signing time, image width and height, and image data as a
 * string.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
    public class Signature
    {
        public string Name { get; set; }
        public DateTime SigningTime { get; set; }
        public double ImageWidth { get; set; }
        public double ImageHeight { get; set; }
        public string ImageData { get; set; }
    }
}
