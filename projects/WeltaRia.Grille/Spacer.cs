/*
 * Plain settable strings describing one stained-glass spacer; every field, thickness and width
 * included, is text and stays null until set.
 */
using System;

namespace WeltaRia
{
    /// <summary>A stained-glass spacer: its part, thickness and sizes.</summary>
    public class Spacer
    {

        public string ChannelType { get; set; }

        public string Description { get; set; }

        public string Heartline { get; set; }

        public string PartName { get; set; }

        public string PartNumber { get; set; }

        public string Thickness { get; set; }

        public string Type { get; set; }

        public string WidthInch { get; set; }
    }
}
