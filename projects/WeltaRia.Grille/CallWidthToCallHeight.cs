using System;

namespace WeltaRia
{
    /// <summary>A call width of a unit with its call heights.</summary>
    public class CallWidthToCallHeight
    {

        public System.Guid HeightAnswerID { get; set; }

        public System.Guid WidthAnswerID { get; set; }

        public bool MeetsEgress { get; set; }
    }
}
