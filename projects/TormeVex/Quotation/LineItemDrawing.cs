/*
 * A plain data holder for a line item drawing: its section, name, primary flag, hash code with
 * check digit, and stored drawing bytes.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class LineItemDrawing
    {
        public int DrawingSection { get; set; }


        public string Name { get; set; }
        public bool Primary { get; set; }
        public string UnitDrawingHashCode { get; set; }
        public int UnitDrawingHashCheckDigit { get; set; }
        public byte[] SerializedDrawingPrimesNative { get; set; }
        public byte[] SpecialUnitDrawingNative { get; set; }
        public bool SpecialUnitDrawingSet { get; set; }
        public string Windows { get; set; }

    }
}
