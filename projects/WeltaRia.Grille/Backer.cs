/*
 * Holds a stained-glass backer's part data, its thickness included, as text, so callers parse any
 * number themselves.
 */
using System;

namespace WeltaRia
{
    /// <summary>A stained-glass backer.</summary>
    public class Backer
    {

        public string Description { get; set; }

        public string PartName { get; set; }

        public string PartNumber { get; set; }

        public string Thickness { get; set; }

        public string Type { get; set; }
    }
}
