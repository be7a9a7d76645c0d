namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The parts configurator's part type as programming points see it.</summary>
    public enum PartConfiguratorPartType
    {
        Stock,
        NonStock,
        Custom,
    }
}
