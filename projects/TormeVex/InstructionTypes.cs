namespace TormeVex
{
    /// <summary>How a BOM instruction's value is read.</summary>
    public enum InstructionTypes
    {
        None,
        General,
        CutLength,
        InsideRadius,
        OutsideRadius,
        ConvertBarLengthToRadius,
        ConvertRadiusIDToLength
    }
}
