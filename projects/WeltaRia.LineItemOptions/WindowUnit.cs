/*
 * A mutable data record for one window or subunit, holding its set, size, descriptive texts and
 * neighbour numbers, with no logic of its own.
 */
using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>One window (or subunit) of the unit configuration, with its neighbours' numbers (a text its node lacks is empty, as the window data rows read it).</summary>
    public class WindowUnit
    {
        public int WindowNumber { get; set; }
        public int WindowSetNumber { get; set; }
        public int WindowSetID { get; set; }
        public Guid LineItemID { get; set; }
        /// <summary>
        /// Width, Height and StartX are doubles; no unit or range is enforced here.
        /// </summary>
        public double Width { get; set; }
        public double Height { get; set; }
        public double StartX { get; set; }
        public string ProductType { get; set; } = string.Empty;
        public string SeriesID { get; set; } = string.Empty;
        public string WindowLocation { get; set; } = string.Empty;
        public string ShortDescription { get; set; } = string.Empty;
        public string Facing { get; set; } = string.Empty;
        public string WindowType { get; set; } = string.Empty;
        /// <summary>
        /// This text and the two windowset names start as null, unlike the other texts, which start
        /// empty.
        /// </summary>
        public string VisualIndicator { get; set; }
        public int NumberOfUnits { get; set; }
        public int SubUnitNumber { get; set; }
        public string SubUnitType { get; set; } = string.Empty;
        public string SubUnitName { get; set; } = string.Empty;
        public string WindowsetBackendName { get; set; }
        public string WindowsetDisplayName { get; set; }
        /// <summary>
        /// Neighbour numbers, like the other ints, read 0 until assigned.
        /// </summary>
        public int LeftWindow { get; set; }
        public int RightWindow { get; set; }
        public int TopWindow { get; set; }
        public int BottomWindow { get; set; }
    }
}
