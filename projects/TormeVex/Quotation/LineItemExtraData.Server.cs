/*
 * Adds to LineItemExtraData the text values the server fills: sizes, configuration descriptions, a
 * warehouse location, and ratings that mostly come in pairs.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class LineItemExtraData
    {
        /// <summary>
        /// Every member here is a string, so ratings such as UValue are kept as text, with no
        /// parsing or units.
        /// </summary>
        public string AirInfiltration1 { get; set; }
        public string AirInfiltration2 { get; set; }
        public string DPrating { get; set; }
        public string LongConfigDesc { get; set; }
        public string OverAllUnitSize { get; set; }
        public string RoHeight { get; set; }
        public string RoWidth { get; set; }
        public string ShortConfigDesc { get; set; }
        public string SolarHeatGain { get; set; }
        /// <summary>
        /// The second value of a pair; nothing here ties it to the first.
        /// </summary>
        public string SolarHeatGain2 { get; set; }
        public string UValue { get; set; }
        public string UValue2 { get; set; }
        public string VisibleLightTransmittance { get; set; }
        public string VisibleLightTransmittance2 { get; set; }
        public string WareHouseLocation { get; set; }
    }
}
