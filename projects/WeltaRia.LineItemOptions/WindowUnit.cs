using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>One window (or subunit) of the unit configuration, with its neighbours' numbers.</summary>
    public class WindowUnit
    {
        public int WindowNumber { get; set; }
        public int WindowSetNumber { get; set; }
        public int WindowSetID { get; set; }
        public Guid LineItemID { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public double StartX { get; set; }
        public string ProductType { get; set; }
        public string SeriesID { get; set; }
        public string WindowLocation { get; set; }
        public string ShortDescription { get; set; }
        public string Facing { get; set; }
        public string WindowType { get; set; }
        public string VisualIndicator { get; set; }
        public int NumberOfUnits { get; set; }
        public int SubUnitNumber { get; set; }
        public string SubUnitType { get; set; }
        public string SubUnitName { get; set; }
        public string WindowsetBackendName { get; set; }
        public string WindowsetDisplayName { get; set; }
        public int LeftWindow { get; set; }
        public int RightWindow { get; set; }
        public int TopWindow { get; set; }
        public int BottomWindow { get; set; }
    }
}
