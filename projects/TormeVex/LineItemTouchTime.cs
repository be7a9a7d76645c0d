/*
 * Extends TouchTime with what a line item's labor entry needs: component, service, problem and
 * reason IDs, rate type, crew size and skill level. It also holds a quantity, a flag for
 * multiplying by the line quantity, a no-charge flag, the total time and a complete flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemTouchTime : TouchTime
    {
        public Guid LineItemID { get; set; }
        public int ComponentID { get; set; }
        public int ServiceID { get; set; }
        public int ProblemID { get; set; }
        public TouchTimeRateType RateType { get; set; }
        public int CrewSize { get; set; }
        public int SkillLevel { get; set; }
        public int ReasonCodeID { get; set; }
        public int Quantity { get; set; }
        public bool MultiplyByLineQty { get; set; }
        public bool NoCharge { get; set; }
        public int TotalTime { get; set; }
        public bool Complete { get; set; }


    }
}
