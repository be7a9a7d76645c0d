namespace WeltaRia.DoorModels
{
    /// <summary>The level of a door model preset's question.</summary>
    public enum PresetQuestionLevels
    {
    }
}
