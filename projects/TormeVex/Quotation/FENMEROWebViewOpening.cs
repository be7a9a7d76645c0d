/*
 * Describes a named opening on a photo, stored as four separately set corner points plus a width
 * and height with a measurement type, and a confirmed flag.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class FENMEROWebViewOpening
    {
        public int OpeningID { get; set; }
        public int PhotoID { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// Width and Height are decimals beside MeasurementType, while the corner coordinates are
        /// whole ints.
        /// </summary>
        public decimal Width { get; set; }
        public decimal Height { get; set; }
        public ManufacturerMeasurementTypes MeasurementType { get; set; }
        public WcpViewOpeningType OpeningType { get; set; }
        /// <summary>
        /// Each corner has its own X and Y, so the four points need not form an axis-aligned
        /// rectangle.
        /// </summary>
        public int UpperLeftX { get; set; }
        public int UpperLeftY { get; set; }
        public int UpperRightX { get; set; }
        public int UpperRightY { get; set; }
        public int LowerLeftX { get; set; }
        public int LowerLeftY { get; set; }
        public int LowerRightX { get; set; }
        public int LowerRightY { get; set; }
        public bool Confirmed { get; set; }



    }
}
