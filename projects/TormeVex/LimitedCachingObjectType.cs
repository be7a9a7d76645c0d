namespace TormeVex
{
    /// <summary>The kinds of object the window and door PK cache counts hits and misses for.</summary>
    public enum LimitedCachingObjectType
    {
    }
}
