/*
 * Data only: a pricing entry by crew size, with a rate and its TouchTimeRateType plus interval and
 * minimum-charge integers.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TouchTimePricing
    {
        public int CrewSize { get; set; }
        public TormeVex.TouchTimeRateType RateType { get; set; }
        public float Rate { get; set; }
        public int Interval { get; set; }
        public int MinChargeFactor { get; set; }
        public int MinChargeCutoff { get; set; }

    }
}
