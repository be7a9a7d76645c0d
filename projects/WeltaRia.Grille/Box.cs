/*
 * Holds a stained-glass box's part data; every field is a string, including the heartline and
 * width in inches.
 */
using System;

namespace WeltaRia
{
    /// <summary>A stained-glass box.</summary>
    public class Box
    {

        public string Description { get; set; }

        public string HeartlineInch { get; set; }

        public string Material { get; set; }

        public string PartName { get; set; }

        public string PartNumber { get; set; }

        public string Type { get; set; }

        public string WidthInch { get; set; }
    }
}
