/*
 * Carries a quote header's order notes and six numbered configurable text values, all of them null
 * until set.
 */
using System;

namespace CydeTro
{
    public class clsQuoteHeaderData
    {
        public String Configurable21 { get; set; }
        public String Configurable29 { get; set; }
        public String Configurable31 { get; set; }
        public String Configurable39 { get; set; }
        public String Configurable41 { get; set; }
        public String Configurable44 { get; set; }
        
        public String OrderNotes { get; set; }

        public clsQuoteHeaderData()
        { }
    }
}
