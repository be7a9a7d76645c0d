namespace WeltaRia
{
    /// <summary>The range a window set may be stacked over (WeltaRia.WindowClassLibrary's Windowset.StackRange).</summary>
    public class Range
    {
    }

    /// <summary>How a window set is stacked on the unit below it.</summary>
    public enum StackingTypes
    {
        NotSet,
        OneWide,
        MatchLowerUnit,
        Custom,
        CustomAlignment,
        StackComplete,
    }

    public class GridPositionList : System.Collections.Generic.List<GridPosition>
    {
    }
}
