namespace WeltaRia
{
    /// <summary>The mull window groups of a window set.</summary>
    public class MullWindowGroups
    {
    }
}
