namespace TormeVex.Scheduling
{
    /// <summary>A named instruction of an assembly or part (e.g. "CutLength" = "36.5").</summary>
    public class Instruction
    {
        public string Name { get; set; } = string.Empty;

        public string Value { get; set; } = string.Empty;
    }
}
