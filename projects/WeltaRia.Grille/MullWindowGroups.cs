namespace WeltaRia
{
    /// <summary>A group of mulled units the PK libraries read (a mull window group).</summary>
    public class MullWindowGroups : AMullWindowGroup
    {
    }
}
