/*
 * One price modifier of a test: its ID, name, value, visibility, order and line item number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestPriceMod
    {
        public int PriceModID { get; set; }
        public string ModName { get; set; }
        public double ModValue { get; set; }
        public bool ModVisible { get; set; }
        public int ModOrder { get; set; }
        public int LineItemNumber { get; set; }

    }
}
