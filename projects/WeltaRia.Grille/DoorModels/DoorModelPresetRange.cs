/*
 * One size range of a door model preset as plain properties: the dimension it reads, its two
 * bounds, whether each bound is included, and how its answer is set.
 */
namespace WeltaRia.DoorModels
{
    /// <summary>A range of values a door model preset allows.</summary>
    public class DoorModelPresetRange
    {

        public DoorModelAnswerCalculations AnswerCalculation { get; set; }

        public DoorModelDimensions Dimension { get; set; }

        public string AnswerFixedValue { get; set; }

        public float LowerBound { get; set; }

        public float UpperBound { get; set; }

        public bool IncludeLowerBound { get; set; }

        public bool IncludeUpperBound { get; set; }

        public float AnswerOffset { get; set; }
    }
}
