/*
 * Links a dimension Guid and an answer Guid to an int RatioID.
 */
using TormeVex;
using System;

namespace WeltaRiaEditor
{
    public class WSDimensionAnswersToRatios
    {
        public Guid DimensionID { get; set; }
        public Guid AnswerID { get; set; }
        public int RatioID { get; set; }
    }
}
