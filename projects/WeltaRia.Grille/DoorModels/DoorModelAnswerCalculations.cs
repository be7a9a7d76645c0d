namespace WeltaRia.DoorModels
{
    /// <summary>How a door model preset's answer is calculated.</summary>
    public enum DoorModelAnswerCalculations
    {
        FixedValue,
        OffsetFromSize,
    }
}
