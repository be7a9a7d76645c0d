namespace ZALDETIA.PartsConfigurator
{
    /// <summary>How a quoted part is sourced: a catalogue stock part, a non-stock part, or a custom part priced by its own cost.</summary>
    public enum PartType
    {
        Stock,
        NonStock,
        Custom,
    }
}
