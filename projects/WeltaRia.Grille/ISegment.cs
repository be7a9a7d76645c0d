namespace WeltaRia
{
    /// <summary>A segment of a unit's outline: a line or an arc.</summary>
    public interface ISegment
    {
    }
}
