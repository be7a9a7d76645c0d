/*
 * One door model preset as plain data: the question and group it answers by backend name, the
 * answer value, its level, sort order and size ranges.
 */
namespace WeltaRia.DoorModels
{
    /// <summary>A preset of a door model.</summary>
    public class DoorModelPreset
    {

        public DoorModelPresetRangeList SizeRanges { get; set; }

        public PresetQuestionLevels Level { get; set; }

        public string QuestionGroupBackendName { get; set; }

        public string[] SubUnitPath { get; set; }

        public int ID { get; set; }

        public int SortOrder { get; set; }

        public bool IsCommonQuestion { get; set; }

        public string QuestionBackendName { get; set; }

        public string AnswerValue { get; set; }
    }
}
