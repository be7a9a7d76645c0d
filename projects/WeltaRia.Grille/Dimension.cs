// Stand-in for the quoting program's dimension model (not rebuilt): a named measure.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    [Serializable]
    public partial class Dimension : Question
    {


        public float Value { get; set; } = -1;

        public Guid DimensionID { get; set; }






        public MeasurementTypes MeasurementKind { get; set; }


        public int Order { get; set; }

        public bool ConvertUOM { get; set; }








        public bool ShowAlternateUOM { get; set; }






        /// <summary>Answers the dimension and records who answered it.</summary>
        public void SetCurrentAnswerAndAnsweredBy(Answer answer, AnsweredBy answeredBy)
        {
            CurrentAnswer = answer;
            if (answer != null)
            {
                Value = answer.FloatValue;
            }
            AnsweredBy = answeredBy;
        }

        public void SetValueAndAnsweredBy(float value, AnsweredBy answeredBy)
        {
            Value = value;
            AnsweredBy = answeredBy;
        }

        /// <summary>The preferred answer: the answer of the preferred name, else the preferred value; false when there is none.</summary>





        /// <summary>The dimensions every unit or window set may carry under a reserved name.</summary>
        public enum ReservedDimensionTypes
        {
            UnDetermined,
            FrameHead,
            FrameShortSide,
            FrameRadius,
            OverallFrameHead,
            OverallFrameShortSide,
            OverallFrameRadius,
            TipToTipFrameHead,
            TipToTipFrameShortSide,
            TipToTipFrameRadius,
            TipToTipStartX,
            TipToTipStartY,
            TipToTipWidth,
            TipToTipHeight
        }

        /// <summary>
        /// The names of the reserved dimensions as WeltaRia.PKLibrary's drawing updates write them back and WeltaRia.PKLibrary.NonCS names them: the words of
        /// the type ("Frame Short Side"), a head is its length ("Frame Head Length"), and tip to tip ones are "TipToTip Width".
        /// </summary>
        public static class ReservedDimensionNames
        {
            public static string ApplyReservedDimensionName(ReservedDimensionTypes DimensionType)
            {
                string name = System.Text.RegularExpressions.Regex.Replace(DimensionType.ToString(), "(?<=[a-z])(?=[A-Z])", " ").Replace("Tip To Tip Frame", "TipToTip").Replace("Tip To Tip", "TipToTip");
                return name.EndsWith(" Head") ? name + " Length" : name;
            }

            /// <summary>The reserved name for a unit of that shape.</summary>
            public static string ApplyReservedDimensionName(WindowTypes Shape, ReservedDimensionTypes DimensionType)
            {
                return ApplyReservedDimensionName(DimensionType);
            }

            /// <summary>The reserved name for a window set measured tip to tip that way.</summary>
            public static string ApplyReservedDimensionName(TipToTipTypes TipToTipType, ReservedDimensionTypes DimensionType)
            {
                return ApplyReservedDimensionName(DimensionType);
            }
        }
    }
}
